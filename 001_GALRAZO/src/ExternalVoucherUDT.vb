''' <summary>
''' The voucher calls an outside program (an add-on such as an importer) makes beside MasterConfig's
''' master saves: the bill sundry master read back, and the regeneration run after an inventory
''' voucher is saved.
''' </summary>
Public Class ExternalVoucherUDT
    Inherits MasterConfig

    ''' <summary>
    ''' Loads a bill sundry from Master1, in the columns SetBillSundryMaster saves it to. An unknown
    ''' code gives an empty sundry.
    ''' </summary>
    Public Function LoadBSundryMaster(ByVal Master_Code As Long) As udtMasterBillSundry
        Dim rs As ADODB.Recordset
        Dim BS As New udtMasterBillSundry
        BS.MasterCode = Master_Code
        rs = AccountingVoucherUDT.RunParamQuery("SELECT * FROM Master1 WHERE Code = ?", New Object() {Master_Code})
        While Not rs.EOF
            BS.Name = rs.Fields("Name").Value
            BS.AliasName = rs.Fields("Alias").Value
            BS.PrintName = rs.Fields("PrintName").Value
            BS.Type = rs.Fields("V1").Value
            BS.Nature = rs.Fields("V2").Value
            BS.BSFedAs = rs.Fields("V3").Value
            BS.BSPercentAppliedOn = rs.Fields("V4").Value
            BS.BSCalculatedOn = rs.Fields("V5").Value
            BS.DefaultValue = rs.Fields("V6").Value
            BS.PrvBSNo = rs.Fields("V7").Value
            BS.BSCalAccount = rs.Fields("V8").Value
            BS.SaleAccHeadPost = rs.Fields("V9").Value
            BS.PurAccHeadPost = rs.Fields("V10").Value
            BS.SalePartyHeadPost = rs.Fields("V11").Value
            BS.PurPartyHeadPost = rs.Fields("V12").Value
            BS.SubTotalHeading = rs.Fields("T1").Value
            BS.ConsolidateBSAmt = rs.Fields("B1").Value <> 0
            BS.SaleAffectAccounting = rs.Fields("B2").Value <> 0
            BS.SaleSpcAccHere = rs.Fields("B3").Value <> 0
            BS.SaleAdjustInAmt = rs.Fields("B4").Value <> 0
            BS.SaleSpcPartyHere = rs.Fields("B5").Value <> 0
            BS.SaleAdjustPartyAmt = rs.Fields("B6").Value <> 0
            BS.PurAffectAccounting = rs.Fields("B7").Value <> 0
            BS.PurSpcAccHere = rs.Fields("B8").Value <> 0
            BS.PurAdjustInAmt = rs.Fields("B9").Value <> 0
            BS.PurSpcPartyHere = rs.Fields("B10").Value <> 0
            BS.PurAdjustPartyAmt = rs.Fields("B11").Value <> 0
            BS.AffectGoodsInSale = rs.Fields("B12").Value <> 0
            BS.AffectGoodsInPurchase = rs.Fields("B13").Value <> 0
            BS.AffectGoodsInMatIssue = rs.Fields("B14").Value <> 0
            BS.AffectGoodsInMatReceipt = rs.Fields("B15").Value <> 0
            BS.AffectGoodsInStkTransfer = rs.Fields("B16").Value <> 0
            rs.MoveNext()
        End While
        Return BS
    End Function

    ''' <summary>
    ''' Regenerates a saved inventory voucher: the item tax from the items' tax categories where the
    ''' sale/purchase type's prices include tax (TaxInclu) or the voucher is a job work issue, whose
    ''' GST summary takes the rates it writes (ReCalulateItemTax takes the tax out of price times
    ''' quantity; other lines keep the tax they were saved with, as their postings do), the
    ''' items' cost over the bill sundries, the GST summary of a job work issue (mode 3, "Issued for
    ''' Job Work") and its approval status from MasterService.LoadMasterVchApproval. A voucher that
    ''' awaits approval (a status other than 0, none needed, and 6, approved) has its detail rows
    ''' posted (PostApprovalStatus 1) only where unapproved vouchers may be posted, else 0; tran1.V40
    ''' takes the same flag, which tran1 keeps in place of PostApprovalStatus. The ledger balances
    ''' follow the recomputed costs.
    ''' </summary>
    Public Sub AfterSaveRegenerate(ByVal Vchcode As Long, ByVal VchType As Long, ByRef VchHead As InventryVoucherUDT.TranSaleVchHeaderDetails)
        Dim C_Regen As New InventryVchRegenrate
        Dim STypes As MasterConfig.udtMasterSalePurchaseType
        Dim VchSer As ConfigurationInfo.udtVoucherSeriesConfig
        Dim CompInfo As CompanyInfo.udtCompanyInfo
        Dim Approval As MasterService.udtMasterVchApproval
        Dim PostStatus As Integer

        STypes = C_Regen.LoadSaleTypeMaster(VchHead.SalePurType, 0)
        If STypes.TaxInclu Or VchHead.MatIssRecType = 3 Then C_Regen.ReCalulateItemTax(Vchcode, VchHead.SeriesCode)
        VchSer = AppGlobals.Configuration.LoadVoucherSeriesConfig(VchHead.SeriesCode)
        C_Regen.CalculateItemCosting_Tran2(Vchcode, STypes, VchSer, "", 0, VchType)
        If VchHead.MatIssRecType = 3 Then
            CompInfo = AppGlobals.Company.LoadCompanyInfo("")
            C_Regen.RegenrateGSTSummary_IssueForJobWork(Vchcode, VchHead.udtBillingDetail.StateName, "", CompInfo.State)
        End If
        Approval = AppGlobals.MasterData.LoadMasterVchApproval(VchType, 2, VchHead.UserName, VchHead.SeriesCode)
        If Approval.MasterApprovalStatus <> 0 And Approval.MasterApprovalStatus <> 6 And Not Approval.PostUnApprovedVch Then PostStatus = 0 Else PostStatus = 1
        AccountingVoucherUDT.RunParamQuery("UPDATE Tran1 SET ApprovalStatus = ?, V40 = ? WHERE VchCode = ?", New Object() {Approval.MasterApprovalStatus, PostStatus, Vchcode})
        C_Regen.VchPostApprovalStatus(Vchcode, PostStatus)
        AppGlobals.BalanceRecalculator.UpdateLedgers(AppGlobals.BalanceRecalculator.LedgerMasters(Vchcode))
    End Sub

End Class
