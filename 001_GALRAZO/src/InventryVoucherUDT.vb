Imports ADODB

''' <summary>
''' Voucher type codes as the voucher classes name them. Each stands for the code of the same
''' voucher in GlobalConstant; the service, excise and challan kinds are the sale, sale return and
''' material issue vouchers of this program.
''' </summary>
Public Enum ECVochTypes
    Sales = SALE
    SalesReturn = SALE_RETURN
    DeliveryNote = MATERIAL_ISSUE
    SalesChallan = MATERIAL_ISSUE
    ServiceSale = SALE
    SalesReturnService = SALE_RETURN
    ExciseSaleQty = SALE
    JobWorkChallan = JOB_WORK_TRANSFER
End Enum

''' <summary>
''' Sale/purchase type TaxType. GST is charged item-wise (STPTTaxationType_MultiTaxItemWise).
''' </summary>
Public Enum ECTaxType
    GSTTax = STPTTaxationType_MultiTaxItemWise
End Enum

''' <summary>
''' Tax category BasisAppOn: the amount the basis threshold is compared with, as the masters store
''' it (16 basic price, 17 basic after trade discount, 18 calculable amount).
''' </summary>
Public Enum TaxAppOn
    Basic = 16
    BasicTDisc = 17
    CalAbleamt = 18
End Enum

''' <summary>
''' Tax category BasisCondition, as the masters store it (19 equal or less, 20 greater or equal).
''' </summary>
Public Enum ECTaxCondition
    EqualLess = 19
    GreaterEqual = 20
End Enum

''' <summary>
''' Inventory voucher as callers hand it in, and SaveInvVoucher, which writes it into the voucher
''' tables: tran1 (header), tran2 (TranType 1 item lines, 2 bill sundries, 0 ledger postings),
''' MasterBinItem (stock per bin), ItemParameterDetails (its parameter lines), GSTSummary, MasterOpening (party reference), BillSettlement,
''' VchTransport and VchItemRef (item references of orders, challans and quotations; a sale's gate
''' pass references in VchItemRef_GatePass).
''' </summary>
Public Class InventryVoucherUDT

    ''' <summary>
    ''' The rec type of a sale's gate pass references, which a gate pass out adjusts: the gate pass
    ''' statement and MasterService.RistrictRefModify read them in VchItemRef_GatePass under it.
    ''' </summary>
    Public Const GatePassRecType As Integer = 14

    Public Structure udtVchItemMCBinRefDetails
        Dim SrNo As Integer
        Dim GridSrNo As Integer
        Dim MCCode As Long
        Dim TargetBin As Long
        Dim Bin As Long
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim Amount As Double
        Dim Discount As Double
        Dim NetAmt As Double
        Dim udtItmParameterRef() As NewMasterService.udtItmParameterDetails
    End Structure

    ''' <summary>
    ''' One item line. Quantities and amounts carry the sign the caller gives; the bin references
    ''' and their parameter lines carry the stock sign (negative out, positive in).
    ''' </summary>
    Public Structure TranSaleVchBodyDetails
        Dim SrNo As Integer
        Dim ItemCode As Long
        Dim ItemName As String
        Dim VchType As Long
        Dim VchDate As Date
        Dim VchDualDate As Date
        Dim Vchno As String
        Dim MatCentCode As Long
        Dim MatCentName As String
        Dim PartyCode As Long
        Dim MainUnit As Long
        Dim AltUnit As Long
        Dim SubUnit As Long
        Dim ConFAU As Double
        Dim ConFTypeAU As Long
        Dim ConFSU As Double
        Dim ConFTypeSU As Long
        Dim PerUnitSelection As Long
        Dim PerUnitSelectionName As String
        Dim GrdTag_UnitName As Long
        Dim MainQty As Double
        Dim AltQty As Double
        Dim SubQty As Double
        Dim MainQtyPlusFreeQty As Double
        Dim AltQtyPlusFreeQty As Double
        Dim SubQtyPlusFreeQty As Double
        Dim BillMainQty As Double
        Dim BillAltQty As Double
        Dim BillSubQty As Double
        Dim ListPrice As Double
        Dim ListPriceMU As Double
        Dim ListPriceAU As Double
        Dim ListPriceSU As Double
        Dim ListPriceAllUnit As Double
        Dim RatePerUnit As Double
        Dim Price As Double
        Dim NetPriceMU As Double
        Dim NetPriceAU As Double
        Dim NetPriceSU As Double
        Dim NetPriceAllUnit As Double
        Dim Amount As Double
        Dim TotalDiscount As Double
        Dim AmtBeforeTax As Double
        Dim ItemCostPriceBSundryAdjustment As Double
        Dim NetAmt As Double
        Dim NetAmt_MultiCurr As Double
        Dim TaxAmt As Double
        Dim IGSTPer As Double
        Dim CGSTPer As Double
        Dim SGSTPer As Double
        Dim GSTIGST As Double
        Dim GSTCGST As Double
        Dim GSTSGST As Double
        Dim GSTIGST_AMT As Double
        Dim GSTCGST_AMT As Double
        Dim GSTSGST_AMT As Double
        Dim IGSTAmt As Double
        Dim CGSTAmt As Double
        Dim SGSTAmt As Double
        Dim IGSTAmt_MultiCurr As Double
        Dim CGSTAmt_MultiCurr As Double
        Dim SGSTAmt_MultiCurr As Double
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim udtVchItemMCBinRef() As udtVchItemMCBinRefDetails
    End Structure

    ''' <summary>
    ''' One bill sundry. Amount is unsigned; BSType 0 adds it to the bill and 1 takes it off.
    ''' </summary>
    Public Structure TranSaleVchBSDetails
        Dim SrNo As Integer
        Dim BSCode As Long
        Dim BSundryName As String
        Dim BSType As Long
        Dim BSPerRs As Long
        Dim Percentage As Double
        Dim Calculate As String
        Dim Amount As Double
        Dim V1 As Double
        Dim V2 As Double
        Dim BS_MultiCurrency As Double
        Dim BS_CurrCode As Long
        Dim BS_CurrRate As Double
        Dim AccountPost As Long
        Dim AccountPartyPost As Long
        Dim BS_NonAffectiveNature As Long
    End Structure

    Public Structure udtBillingDetails
        Dim TypeDealer As Long
        Dim GSTReportBasis As Long
        Dim PartyName As String
        Dim Add1 As String
        Dim Add2 As String
        Dim Add3 As String
        Dim Add4 As String
        Dim StateName As Long
        Dim MobileNo As String
        Dim EmailName As String
        Dim ITPan As String
        Dim GSTTin As String
        Dim AadharNo As String
    End Structure

    Public Structure udtVchPurchaseGstDetails
        Dim PurchaseBillNo As String
        Dim Dated As Date
    End Structure

    Public Structure TranSaleVchHeaderDetails
        Dim SeriesCode As Long
        Dim VchType As Long
        Dim VchDate As Date
        Dim VchDualDate As Date
        Dim VchCode As Long
        Dim AutoVchNo As Long
        Dim Vchno As String
        Dim ExternalVchId As String
        Dim Party As Long
        Dim PartyName As String
        Dim MatCent As Long
        Dim MatCentName As String
        Dim SalePurType As Long
        Dim VchNetAmt As Double
        Dim Narr1 As String
        Dim Narr2 As String
        Dim OFld() As String
        Dim Currency As Long
        Dim CurrencyFact As Double
        Dim CurrencySymbol As Long
        Dim CurrencyCode As Long
        Dim CurrencyRate As Double
        Dim VchWiseMC As Boolean
        Dim JobCardProcess As Long
        ' A production's bill of material, its quantity and unit.
        Dim BOMCode As Long
        Dim BOMQty As Double
        Dim BomUnitCode As Long
        Dim ITCEligility As String
        Dim Rectype As Long
        Dim RectypeAdjustID As Long
        Dim MatIssRecType As Long
        Dim NepaliDate As String
        Dim NepaliFY As String
        Dim UserName As String
        Dim CreationTime As String
        Dim CreationDate As Date
        Dim PrintingTime As String
        Dim PrintingDate As Date
        Dim PreparationTime As String
        Dim PreparationDate As Date
        Dim ApprovedBy As String
        Dim AuditBy As String
        Dim EnableBillingDetail As Boolean
        Dim udtBillingDetail As udtBillingDetails
        Dim udtTranport As AccountingVoucherUDT.udtTransportDetails
        Dim udtVchPurchaseGst As udtVchPurchaseGstDetails
        Dim GridInfo() As TranSaleVchBodyDetails
        Dim GridInfoConsumed() As TranSaleVchBodyDetails
        Dim GridInfoWorkOrder() As TranSaleVchBodyDetails
        Dim GridBSInfo() As TranSaleVchBSDetails
        Dim GridAccInfo() As AccountingVoucherUDT.TranBodyDetails
    End Structure

    ''' <summary>
    ''' Writes the voucher and returns its VchCode. A VchCode above zero replaces that voucher, unless
    ''' MasterService.RistrictRefModify refuses it (thrown with its message); zero takes the next
    ''' free code. Item lines with no item are left out; consumed lines (stock journal) are stored
    ''' from SrNo 1001. Sale, purchase and their returns also post to the
    ''' ledgers (party, the sale/purchase type's accounts and the bill sundries' accounts) and open
    ''' a reference for the party, due after its credit days; a replaced voucher keeps its
    ''' reference. A stock transfer brings its items in at their centre (GridInfo)
    ''' from the centre of its consumed lines, and keeps the centre they go to in tran1.V1. The
    ''' ledger balances follow (RecalculateBalance.UpdateLedgers). FormID, ModifyVch, RegenerateVch
    ''' (the caller regenerates through ExternalVoucherUDT.AfterSaveRegenerate), CurrentFinYear and
    ''' FromExe change nothing here. A voucher without a currency carries the company's.
    ''' </summary>
    Public Function SaveInvVoucher(ByVal VchHead As TranSaleVchHeaderDetails, ByVal VchType As Long, Optional ByVal myProgress As System.IProgress(Of Integer) = Nothing, Optional ByVal VchCode As Long = 0, Optional ByVal FormID As String = "", Optional ByRef BooksFrom_Roman As Date = Nothing, Optional ByVal ModifyVch As Boolean = False, Optional ByVal RegenerateVch As Boolean = False, Optional ByRef CurrentFinYear As Date = Nothing, Optional ByVal FromExe As Boolean = False) As Long
        Dim C_AccVch As New AccountingVoucherUDT
        Dim C_Regen As New InventryVchRegenrate
        Dim Head As AccountingVoucherUDT.TranHeaderDetails
        Dim STPT As NewMasterService.udtMasterSalePurchaseType
        Dim Lines As New List(Of TranSaleVchBodyDetails)
        Dim PostList As New List(Of KeyValuePair(Of Long, Double))
        Dim Side As Double
        Dim ItemTotal As Double, BSTotal As Double, BSAmt As Double
        Dim i As Integer, j As Integer
        Dim RefusedMsg As String
        Dim Touched As New Dictionary(Of Long, Date)
        Dim Salesmen(5) As Double
        Dim CreditDays As Double, RefCode As Long
        Dim rs As Recordset

        If Not myProgress Is Nothing Then myProgress.Report(10)
        VchHead.VchType = VchType
        If VchHead.CurrencyCode = 0 Then VchHead.CurrencyCode = AccountingVoucherUDT.CompanyCurrency()
        If VchCode > 0 Then
            ' A voucher whose references another voucher has adjusted stays as it is.
            RefusedMsg = AppGlobals.MasterData.RistrictRefModify(VchCode)
            If RefusedMsg <> "" Then Throw New InvalidOperationException(RefusedMsg)
            ' The bill keeps its reference, which receipts may already have adjusted.
            rs = AccountingVoucherUDT.RunParamQuery("SELECT RefCode FROM MasterOpening WHERE VchCode = ? AND Method = 'New Ref.'", New Object() {VchCode})
            If Not rs.EOF Then RefCode = RecalculateBalance.Num(rs.Fields(0).Value)
            AppGlobals.BalanceRecalculator.LedgerMasters(VchCode, Touched)
            For Each Tbl As String In New String() {"Tran1", "Tran2", "MasterBinItem", "ItemParameterDetails", "MasterOpening", "GSTSummary", "GSTSummaryOtherVch", "BillSettlement", "VchTransport", "VchItemRef", "VchItemRef_GatePass"}
                AccountingVoucherUDT.RunParamQuery("DELETE FROM " & Tbl & " WHERE VchCode = ?", New Object() {VchCode})
            Next
        Else
            VchCode = C_AccVch.TranMaxCode()
        End If
        VchHead.VchCode = VchCode
        If VchHead.VchDualDate = Nothing Then VchHead.VchDualDate = VchHead.VchDate

        ' Item lines first, consumed lines after them from SrNo 1001.
        If Not VchHead.GridInfo Is Nothing Then
            For i = 0 To VchHead.GridInfo.Length - 1
                If VchHead.GridInfo(i).ItemCode > 0 Then Lines.Add(VchHead.GridInfo(i))
            Next
        End If
        If Not VchHead.GridInfoConsumed Is Nothing Then
            j = 0
            For i = 0 To VchHead.GridInfoConsumed.Length - 1
                If VchHead.GridInfoConsumed(i).ItemCode > 0 Then
                    j = j + 1
                    VchHead.GridInfoConsumed(i).SrNo = 1000 + j
                    Lines.Add(VchHead.GridInfoConsumed(i))
                End If
            Next
        End If

        ' Sale and purchase return credit the sale/purchase account, purchase and sale return debit
        ' it. Other vouchers move stock only.
        Side = 0
        If VchType = SALE Or VchType = PURCHASE_RETURN Then Side = 1
        If VchType = PURCHASE Or VchType = SALE_RETURN Then Side = -1
        If VchHead.SalePurType > 0 Then STPT = C_Regen.LoadSaleTypeMaster(VchHead.SalePurType, 0)

        ItemTotal = 0
        For Each Line As TranSaleVchBodyDetails In Lines
            If Line.SrNo < 1000 Then ItemTotal = ItemTotal + Math.Abs(Line.NetAmt)
        Next
        BSTotal = 0
        If Not VchHead.GridBSInfo Is Nothing Then
            For i = 0 To VchHead.GridBSInfo.Length - 1
                If VchHead.GridBSInfo(i).BSCode > 0 Then
                    If VchHead.GridBSInfo(i).BSType = 1 Then BSTotal = BSTotal - VchHead.GridBSInfo(i).Amount Else BSTotal = BSTotal + VchHead.GridBSInfo(i).Amount
                End If
            Next
        End If
        VchHead.VchNetAmt = ItemTotal + BSTotal

        ' Header into tran1 through the accounting voucher's own save, then the inventory columns and
        ' V40, the voucher posted (1, as its detail rows' PostApprovalStatus, until the regeneration
        ' gives the approval's).
        Head.VchCode = VchCode
        Head.SeriesCode = VchHead.SeriesCode
        Head.VchType = VchType
        Head.VchDate = VchHead.VchDate
        Head.PDCDate = VchHead.VchDate
        Head.AutoVchNo = VchHead.AutoVchNo
        Head.Vchno = VchHead.Vchno
        Head.Narr1 = VchHead.Narr1
        Head.Narr2 = VchHead.Narr2
        Head.Amount = VchHead.VchNetAmt
        Head.V1 = VchHead.Party
        If VchType = STOCK_TRANSFER And Lines.Count > 0 Then Head.V1 = Lines(0).MatCentCode
        Head.V2 = VchHead.MatCent
        Head.V3 = VchHead.SalePurType
        Head.CurrencyCode = VchHead.CurrencyCode
        Head.CurrencyRate = VchHead.CurrencyRate
        Head.NepaliDate = VchHead.NepaliDate
        Head.NepaliFY = VchHead.NepaliFY
        Head.ExternalVchId = VchHead.ExternalVchId
        Head.UserName = VchHead.UserName
        Head.CreationTime = VchHead.CreationTime
        Head.CreationDate = VchHead.CreationDate
        Head.PrintingTime = VchHead.PrintingTime
        Head.PrintingDate = VchHead.PrintingDate
        Head.ApprovedBy = VchHead.ApprovedBy
        Head.AuditBy = VchHead.AuditBy
        If Head.CreationTime = Nothing Then Head.CreationTime = Now
        If Head.PrintingTime = Nothing Then Head.PrintingTime = Now
        If Head.CreationDate = Nothing Then Head.CreationDate = Now
        If Head.PrintingDate = Nothing Then Head.PrintingDate = Now
        C_AccVch.SaveRegenrateTransaction(Head, VchType, VchHead.UserName, BooksFrom_Roman, CurrentFinYear)
        AccountingVoucherUDT.RunParamQuery("UPDATE Tran1 SET V40 = 1, StkUpdateDated = ?, MatIssRecType = ?, RecType = ?, AdjRecType = ?, PurcBillNo = ?, PurcBillDate = ?, [Currency] = ?, CurrencyFact = ?, CurrencySymbol = ? WHERE VchCode = ?",
                   New Object() {AccountingVoucherUDT.ParamDate(VchHead.VchDualDate), VchHead.MatIssRecType, VchHead.Rectype, VchHead.RectypeAdjustID, "" & VchHead.udtVchPurchaseGst.PurchaseBillNo, AccountingVoucherUDT.ParamDate(IIf(VchHead.udtVchPurchaseGst.Dated = Nothing, VchHead.VchDate, VchHead.udtVchPurchaseGst.Dated)), VchHead.Currency, VchHead.CurrencyFact, VchHead.CurrencySymbol, VchCode})
        If Not myProgress Is Nothing Then myProgress.Report(30)
        ' The bill of material in V35 to V37, where the production reports read it.
        AccountingVoucherUDT.RunParamQuery("UPDATE Tran1 SET V35 = ?, V36 = ?, V37 = ? WHERE VchCode = ?", New Object() {VchHead.BOMCode, VchHead.BOMQty, VchHead.BomUnitCode, VchCode})

        ' The party's salesmen (its master's V38, V41, V44) and their commission (V40, V43, V46),
        ' and its credit days (V3 on purchases, V4 on sales, as LoadAccMaster reads them).
        rs = AccountingVoucherUDT.RunParamQuery("SELECT V38, V41, V44, V40, V43, V46, V3, V4 FROM Master1 WHERE Code = ?", New Object() {VchHead.Party})
        For i = 0 To 5
            If Not rs.EOF Then Salesmen(i) = RecalculateBalance.Num(rs.Fields(i).Value)
        Next
        If Not rs.EOF Then CreditDays = RecalculateBalance.Num(rs.Fields(IIf(VchType = PURCHASE Or VchType = PURCHASE_RETURN, 6, 7)).Value)
        For Each Line As TranSaleVchBodyDetails In Lines
            SaveItemLine(VchHead, Line, STPT, Salesmen)
            If Line.SrNo < 1000 Then SaveItemRef(VchHead, Line)
            If Side <> 0 And Line.SrNo < 1000 Then
                PostList.Add(New KeyValuePair(Of Long, Double)(STPT.GoodsAcc, Side * (Math.Abs(Line.NetAmt) - Math.Abs(Line.IGSTAmt) - Math.Abs(Line.CGSTAmt) - Math.Abs(Line.SGSTAmt))))
                PostList.Add(New KeyValuePair(Of Long, Double)(STPT.TaxAccIGST, Side * Math.Abs(Line.IGSTAmt)))
                PostList.Add(New KeyValuePair(Of Long, Double)(STPT.TaxAccCGST, Side * Math.Abs(Line.CGSTAmt)))
                PostList.Add(New KeyValuePair(Of Long, Double)(STPT.TaxAccSGST, Side * Math.Abs(Line.SGSTAmt)))
            End If
        Next
        If Not myProgress Is Nothing Then myProgress.Report(50)

        If Not VchHead.GridBSInfo Is Nothing Then
            For i = 0 To VchHead.GridBSInfo.Length - 1
                With VchHead.GridBSInfo(i)
                    If .BSCode > 0 Then
                        If .BSType = 1 Then BSAmt = -.Amount Else BSAmt = .Amount
                        AccountingVoucherUDT.SaveRow("Tran2", New Object() {"SeriesCode", VchHead.SeriesCode, "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "VchType", VchType, "VchCode", VchCode, "TranType", 2, "SrNo", .SrNo, "VchNo", "" & VchHead.Vchno,
                                "Mastercode1", .BSCode, "Mastercode2", .AccountPost, "V1", .V1, "V2", .V2, "V3", BSAmt, "V7", .Percentage, "V13", Val(.Calculate), "V26", .BS_NonAffectiveNature,
                                "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
                        If Side <> 0 Then PostList.Add(New KeyValuePair(Of Long, Double)(.AccountPost, Side * BSAmt))
                    End If
                End With
            Next
        End If

        ' Ledger postings (credit positive in v3 and v8, the debit in v1 and v6, the credit in v2
        ' and v7); the party takes the other side.
        If Side <> 0 Then
            PostList.Insert(0, New KeyValuePair(Of Long, Double)(VchHead.Party, -Side * VchHead.VchNetAmt))
            j = 0
            For Each Post As KeyValuePair(Of Long, Double) In PostList
                If Post.Key > 0 And Post.Value <> 0 Then
                    j = j + 1
                    AccountingVoucherUDT.SaveRow("Tran2", New Object() {"SeriesCode", VchHead.SeriesCode, "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "VchType", VchType, "VchCode", VchCode, "TranType", 0, "SrNo", j, "VchNo", "" & VchHead.Vchno,
                            "Mastercode1", Post.Key, "Mastercode2", IIf(Post.Key = VchHead.Party, 0, VchHead.Party), "Narration1", "" & VchHead.Narr1, "V3", Post.Value, "V8", Post.Value,
                            "V1", Math.Max(-Post.Value, 0), "V2", Math.Max(Post.Value, 0), "V6", Math.Max(-Post.Value, 0), "V7", Math.Max(Post.Value, 0),
                            "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
                End If
            Next
            ' The bill stays open against the party as a new reference (debit positive), due after
            ' the party's credit days.
            If RefCode = 0 Then RefCode = C_AccVch.GetMax_RefCode()
            AccountingVoucherUDT.SaveRow("MasterOpening", New Object() {"MasterCode", VchHead.Party, "Method", "New Ref.", "MasterType", 2, "VchCode", VchCode, "RefCode", RefCode, "VchType", VchType, "SrNo", 1,
                    "Refno", Trim("" & VchHead.Vchno), "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "DebitAmt", IIf(Side > 0, VchHead.VchNetAmt, 0), "CreditAmount", IIf(Side < 0, VchHead.VchNetAmt, 0),
                    "Amount", Side * VchHead.VchNetAmt, "DC", IIf(Side > 0, 1, 2), "DueDate", AccountingVoucherUDT.ParamDate(VchHead.VchDate.AddDays(CreditDays)), "OrginalBillAmt", VchHead.VchNetAmt, "DefCurrAmt", VchHead.VchNetAmt,
                    "CurrCode", VchHead.CurrencyCode, "CurrRate", VchHead.CurrencyRate, "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
        End If

        If VchHead.EnableBillingDetail Then
            With VchHead.udtBillingDetail
                AccountingVoucherUDT.SaveRow("BillSettlement", New Object() {"VchCode", VchCode, "GSTReport", .GSTReportBasis, "DealerType", .TypeDealer, "PartyName", "" & .PartyName, "Add1", "" & .Add1, "Add2", "" & .Add2, "Add3", "" & .Add3, "Add4", "" & .Add4,
                        "StateName", .StateName, "MobileNo", "" & .MobileNo, "EmailID", "" & .EmailName, "ITPAN", "" & .ITPan, "GSTTIN", "" & .GSTTin, "AadharNo", "" & .AadharNo})
            End With
        End If
        If VchHead.udtTranport.EnableTransport Then
            With VchHead.udtTranport
                AccountingVoucherUDT.SaveRow("VchTransport", New Object() {"VchCode", VchCode, "VchType", VchType, "VchNo", "" & VchHead.Vchno, "Transport", "" & .TransportName, "TransportID", "" & .TransportID, "GRNo", "" & .GrNo,
                        "Station", "" & .Transportstation, "Dated", AccountingVoucherUDT.ParamDate(.Dated), "Vechile", "" & .Vechile, "PinNo", "" & .PinNo, "EwayRequire", .EwayRequire, "EwayInvRequire", .EwayInvRequire,
                        "ModeTransport", "" & .ModeTransport, "DisInKm", .DisInKM, "EWayBillNo", "" & .EWayBillNo, "EWayBillDate", AccountingVoucherUDT.ParamDate(.EWayBillDate), "EInvAckNo", "" & .EInvAckNo,
                        "EInvAckDate", AccountingVoucherUDT.ParamDate(.EInvAckDate), "EInvIRN", "" & .EInvIRN, "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
            End With
        End If

        ' Marks whether the voucher's lines count in stock (v65), from the voucher type and mode.
        C_Regen.isStockSetting(VchType, VchCode, VchHead.MatIssRecType, VchHead.SeriesCode)
        AppGlobals.BalanceRecalculator.UpdateLedgers(AppGlobals.BalanceRecalculator.LedgerMasters(VchCode, Touched))
        C_AccVch.SaveAfterVchcode = VchCode
        If Not myProgress Is Nothing Then myProgress.Report(100)
        Return VchCode
    End Function

    ''' <summary>
    ''' The item references of one line (VchItemRef), as the pending order, challan and quotation
    ''' statements read them. A voucher saved under a rec type (an order, a challan, a quotation:
    ''' Const_Management.GetVchRectypeID) raises a reference for the line (Method 1, RefNo its
    ''' number, its quantities and amount). One adjusted against a rec type (RectypeAdjustID) takes
    ''' the line's quantity out of the party's references of that type for the item still pending,
    ''' the oldest first (Method 2, negative, under the reference's RefCode and RefNo, RecType and
    ''' AdjRecType the type adjusted). References of the gate pass rec type (a sale's, which a gate
    ''' pass out adjusts) stand in VchItemRef_GatePass.
    ''' </summary>
    Private Sub SaveItemRef(ByRef VchHead As TranSaleVchHeaderDetails, ByVal Line As TranSaleVchBodyDetails)
        Dim Qty As Double = Math.Abs(Line.MainQty), Part As Double
        Dim k As Integer = 0
        Dim rs As Recordset
        If VchHead.Rectype <> 0 Then
            rs = AccountingVoucherUDT.RunParamQuery("SELECT MAX(RefCode) FROM " & RefTable(VchHead.Rectype), New Object() {})
            ItemRefRow(VchHead, Line, RecalculateBalance.Num(rs.Fields(0).Value) + 1, VchHead.Rectype, VchHead.RectypeAdjustID, 1, 1, "" & VchHead.Vchno, 1)
        End If
        If VchHead.RectypeAdjustID = 0 Or Qty = 0 Then Exit Sub
        rs = AccountingVoucherUDT.RunParamQuery("SELECT RefCode, SUM(MainQty), MAX(IIF(Method = 1, RefNo, '')) FROM " & RefTable(VchHead.RectypeAdjustID) & " WHERE RecType = ? AND PartyCode = ? AND ItemCode = ? GROUP BY RefCode HAVING SUM(MainQty) > 0 ORDER BY MIN(Dated), RefCode",
                                                New Object() {VchHead.RectypeAdjustID, VchHead.Party, Line.ItemCode})
        While Not rs.EOF And Qty > 0
            Part = Math.Min(Qty, rs.Fields(1).Value)
            k = k + 1
            ItemRefRow(VchHead, Line, rs.Fields(0).Value, VchHead.RectypeAdjustID, VchHead.RectypeAdjustID, 2, k, "" & rs.Fields(2).Value, -Part / Math.Abs(Line.MainQty))
            Qty = Qty - Part
            rs.MoveNext()
        End While
    End Sub

    ''' <summary>The table of the item references of a rec type.</summary>
    Private Shared Function RefTable(ByVal RecType As Long) As String
        Return IIf(RecType = GatePassRecType, "VchItemRef_GatePass", "VchItemRef")
    End Function

    ''' <summary>
    ''' One item reference row of a line (in RecType's table), Share of its quantities and amount
    ''' (below zero out of a reference), with the bin and parameters of its first bin line.
    ''' </summary>
    Private Sub ItemRefRow(ByRef VchHead As TranSaleVchHeaderDetails, ByVal Line As TranSaleVchBodyDetails, ByVal RefCode As Long, ByVal RecType As Long, ByVal AdjRecType As Long,
                           ByVal Method As Integer, ByVal SrNo As Integer, ByVal RefNo As String, ByVal Share As Double)
        Dim Bin As New udtVchItemMCBinRefDetails, P As New NewMasterService.udtItmParameterDetails
        If Line.udtVchItemMCBinRef IsNot Nothing Then Bin = Line.udtVchItemMCBinRef(0)
        If Bin.udtItmParameterRef IsNot Nothing Then P = Bin.udtItmParameterRef(0)
        AccountingVoucherUDT.SaveRow(RefTable(RecType), New Object() {"RefCode", RefCode, "RecType", RecType, "AdjRecType", AdjRecType, "ItemSrNo", Line.SrNo, "Method", Method, "VchCode", VchHead.VchCode,
                "VchNo", "" & VchHead.Vchno, "VchType", VchHead.VchType, "PartyCode", VchHead.Party, "ItemCode", Line.ItemCode, "MCCode", Line.MatCentCode, "BinCode", Bin.Bin, "SrNo", SrNo,
                "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "DueDate", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "RefNo", RefNo,
                "MainQty", Share * Math.Abs(Line.MainQty), "AltQty", Share * Math.Abs(Line.AltQty), "SubQty", Share * Math.Abs(Line.SubQty), "Amount", Share * Math.Abs(Line.Amount),
                "Para1", "" & P.Para1, "Para2", "" & P.Para2, "Para3", "" & P.Para3, "Para4", "" & P.Para4, "Para5", "" & P.Para5, "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
    End Sub

    ''' <summary>
    ''' One item line into tran2 (TranType 1), its bin references into MasterBinItem, their parameter
    ''' lines into ItemParameterDetails (Srno counted through the line) and its tax into the GST summary (GSTSummary for sale, purchase and returns, GSTSummaryOtherVch otherwise).
    ''' v145 to v147 hold the line's stock quantities, summed over its bins; the quantities (v1, v5,
    ''' v8) and the stock value (v19) carry the same sign (out negative), as the stock balance
    ''' functions, the stock reports and the print sum them; the amounts (v3, v11...) keep the
    ''' caller's. The line also carries the party (v80 and v150), the party's salesmen (v84 to v86), their
    ''' commission rate (v90 to v92) and its amount on the line's amount before tax (v93 to v95);
    ''' its GST summary the item's HSN code, tax category and zero tax type and the bill it stands on (the supplier's, where given),
    ''' its amounts in GSTSummary signed as the GST and VAT reports read them: a sale
    ''' and a purchase return below zero, a purchase and a sale return above.
    ''' </summary>
    Private Sub SaveItemLine(ByRef VchHead As TranSaleVchHeaderDetails, ByVal Line As TranSaleVchBodyDetails, ByRef STPT As NewMasterService.udtMasterSalePurchaseType, ByVal Salesmen() As Double)
        Dim StkMain As Double, StkAlt As Double, StkSub As Double
        Dim TaxRate As Double, Sgn As Double
        Dim OrgNo As String, OrgDate As Date
        Dim GSTSgn As Double = IIf(VchHead.VchType = SALE Or VchHead.VchType = PURCHASE_RETURN, -1, 1)
        Dim k As Integer, n As Integer

        StkMain = 0 : StkAlt = 0 : StkSub = 0
        If Not Line.udtVchItemMCBinRef Is Nothing Then
            For k = 0 To Line.udtVchItemMCBinRef.Length - 1
                With Line.udtVchItemMCBinRef(k)
                    If .MCCode = 0 Then .MCCode = Line.MatCentCode
                    StkMain = StkMain + .MainQty
                    StkAlt = StkAlt + .AltQty
                    StkSub = StkSub + .SubQty
                    AccountingVoucherUDT.SaveRow("MasterBinItem", New Object() {"VchCode", VchHead.VchCode, "VchType", VchHead.VchType, "VchNo", "" & VchHead.Vchno, "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "MasterCode", Line.ItemCode,
                            "MCSrNo", Line.SrNo, "SrNo", k + 1, "MasterCode1", .MCCode, "MasterCode2", .Bin, "TargetBin", .TargetBin, "V1", .MainQty, "V2", .AltQty, "V3", .SubQty, "V4", .Discount, "V5", .NetAmt, "V6", .Amount,
                            "Rectype", VchHead.Rectype, "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
                    If Not .udtItmParameterRef Is Nothing Then
                        For Each P As NewMasterService.udtItmParameterDetails In .udtItmParameterRef
                            n = n + 1
                            AccountingVoucherUDT.SaveRow("ItemParameterDetails", New Object() {"VchCode", VchHead.VchCode, "VchType", VchHead.VchType, "RecType", VchHead.Rectype, "AdjRecType", VchHead.RectypeAdjustID, "VchNo", "" & VchHead.Vchno,
                                    "VchDate", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "ItemCode", Line.ItemCode, "MasterCode1", .MCCode, "MasterCode2", P.MasterCode2, "BinCode", .Bin,
                                    "ItemSrno", Line.SrNo, "Srno", n, "MainQty", P.MainQty, "MainPrice", P.MainPrice, "AltQty", P.AltQty, "AltPrice", P.AltPrice, "SubQty", P.SubQty, "SubPrice", P.SubPrice,
                                    "MRP", P.MRP, "SalePrice1", P.SalePrice1, "SalePrice2", P.SalePrice2, "SalePrice3", P.SalePrice3, "Narration", "" & P.Narration, "Para1", "" & P.Para1, "Para2", "" & P.Para2,
                                    "Para3", "" & P.Para3, "Para4", "" & P.Para4, "Para5", "" & P.Para5, "ListPrice", P.ListPrice, "Discount", P.Discount, "Markup", P.Markup, "Amount", P.Amount, "BCN", "" & P.BCN,
                                    "AutoBCN", P.AutoBCN, "LotNo", "" & P.LotNo, "Supplier", P.SupplierName, "V1", P.V1, "V2", P.V2, "V3", P.V3, "V4", P.V4, "V5", P.V5, "BatchNo", "" & P.BatchNo,
                                    "ExpDated", AccountingVoucherUDT.ParamDate(P.ExpiryDate), "MfgDated", AccountingVoucherUDT.ParamDate(P.ManuFacDate), "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
                        Next
                    End If
                End With
            Next
        End If
        Sgn = IIf(StkMain < 0, -1, 1)

        AccountingVoucherUDT.SaveRow("Tran2", New Object() {"SeriesCode", VchHead.SeriesCode, "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "StkUpdateDated", AccountingVoucherUDT.ParamDate(VchHead.VchDualDate), "VchType", VchHead.VchType, "VchCode", VchHead.VchCode, "TranType", 1,
                "SrNo", Line.SrNo, "VchNo", "" & VchHead.Vchno, "Mastercode1", Line.ItemCode, "Mastercode2", Line.MatCentCode,
                "V1", Sgn * Math.Abs(Line.MainQty), "V2", Line.ListPriceMU, "V3", Line.AmtBeforeTax, "V4", Line.MainUnit, "V5", Sgn * Math.Abs(Line.AltQty), "V6", Line.ListPriceAU, "V7", Line.AltUnit, "V8", Sgn * Math.Abs(Line.SubQty), "V9", Line.ListPriceSU, "V10", Line.SubUnit,
                "V11", Line.Amount, "V12", Line.IGSTPer, "V13", Line.CGSTPer, "V14", Line.SGSTPer, "V15", Line.IGSTAmt, "V16", Line.CGSTAmt, "V17", Line.SGSTAmt, "V19", Sgn * Math.Abs(Line.Amount),
                "V21", Line.NetPriceAllUnit, "V22", Line.TotalDiscount, "V43", Line.Price, "V45", Line.AmtBeforeTax, "V46", Line.IGSTPer, "V47", Line.CGSTPer, "V48", Line.SGSTPer,
                "V49", Line.IGSTAmt, "V50", Line.CGSTAmt, "V51", Line.SGSTAmt, "V73", Line.ListPrice, "V80", VchHead.Party, "V81", VchHead.SalePurType, "V150", VchHead.Party, "V84", Salesmen(0), "V85", Salesmen(1), "V86", Salesmen(2),
                "V90", Salesmen(3), "V91", Salesmen(4), "V92", Salesmen(5), "V93", Math.Round(Math.Abs(Line.AmtBeforeTax) * Salesmen(3) / 100, 2),
                "V94", Math.Round(Math.Abs(Line.AmtBeforeTax) * Salesmen(4) / 100, 2), "V95", Math.Round(Math.Abs(Line.AmtBeforeTax) * Salesmen(5) / 100, 2), "V105", Line.IGSTAmt + Line.CGSTAmt + Line.SGSTAmt, "V106", Line.Amount,
                "V129", Line.IGSTPer, "V130", Line.CGSTPer, "V131", Line.SGSTPer, "V138", Line.IGSTAmt, "V139", Line.CGSTAmt, "V140", Line.SGSTAmt, "V141", Line.PerUnitSelection,
                "V145", StkMain, "V146", StkAlt, "V147", StkSub, "V151", Line.ItemCostPriceBSundryAdjustment,
                "MatIssRecType", VchHead.MatIssRecType, "RecType", VchHead.Rectype, "AdjRecType", VchHead.RectypeAdjustID, "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})

        If Line.SrNo > 1000 Then Exit Sub
        TaxRate = Line.IGSTPer
        If TaxRate = 0 Then TaxRate = Line.CGSTPer + Line.SGSTPer
        OrgNo = VchHead.udtVchPurchaseGst.PurchaseBillNo : OrgDate = VchHead.udtVchPurchaseGst.Dated
        If Trim("" & OrgNo) = "" Then OrgNo = VchHead.Vchno : OrgDate = VchHead.VchDate
        ' The item's HSN code, its tax category and that category's zero tax type (V5), as the VAT reports read them.
        Dim Itm As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT T5, V40, (SELECT V5 FROM Master1 AS C WHERE C.Code = Master1.V40) FROM Master1 WHERE Code = ?", New Object() {Line.ItemCode})
        AccountingVoucherUDT.SaveRow(IIf(VchHead.VchType = SALE Or VchHead.VchType = PURCHASE Or VchHead.VchType = SALE_RETURN Or VchHead.VchType = PURCHASE_RETURN, "GSTSummary", "GSTSummaryOtherVch"),
                New Object() {"VchCode", VchHead.VchCode, "Dated", AccountingVoucherUDT.ParamDate(VchHead.VchDate), "SeriesCode", VchHead.SeriesCode, "VchType", VchHead.VchType, "RecType", VchHead.Rectype, "SrNo", Line.SrNo, "VchNo", "" & VchHead.Vchno,
                "ItemCode", Line.ItemCode, "HSNCode", "" & Itm.Fields(0).Value, "TaxCat", Val("" & Itm.Fields(1).Value), "ZeroTaxType", Val("" & Itm.Fields(2).Value),
                "OrgVchNo", "" & OrgNo, "OrgVchDate", AccountingVoucherUDT.ParamDate(OrgDate), "STPTCode", VchHead.SalePurType,
                "ItmMainQty", Line.MainQty, "ItmAltQty", Line.AltQty, "ItmSubQty", Line.SubQty, "PartyCode", VchHead.Party,
                "PartyState", VchHead.udtBillingDetail.StateName, "LocalInterstate", STPT.Region, "GSTRepBasis", VchHead.udtBillingDetail.GSTReportBasis, "TypeOfDealear", VchHead.udtBillingDetail.TypeDealer,
                "ActualAmt", GSTSgn * Math.Abs(Line.NetAmt), "TaxAmt", GSTSgn * Math.Abs(Line.AmtBeforeTax), "TaxRate", TaxRate, "IGSTPer", Line.IGSTPer, "CGSTPer", Line.CGSTPer, "SGSTPer", Line.SGSTPer,
                "IGSTAmt", GSTSgn * Math.Abs(Line.IGSTAmt), "CGSTAmt", GSTSgn * Math.Abs(Line.CGSTAmt), "SGSTAmt", GSTSgn * Math.Abs(Line.SGSTAmt), "NepaliDate", "" & VchHead.NepaliDate, "NepaliFY", "" & VchHead.NepaliFY})
    End Sub

End Class
