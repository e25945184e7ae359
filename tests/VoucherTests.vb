Imports GALRAZO

''' <summary>
''' Vouchers saved through AccountingVoucherUDT.SetAccvchDetails and InventryVoucherUDT.SaveInvVoucher
''' on a company with masters (MastersFixture). NewCompanyWithVouchers gives the report tests a
''' company with a few vouchers of each kind.
''' </summary>
Public Module VoucherFixture
    Public ReadOnly JunDate As Date = #6/15/2024#

    ''' <summary>
    ''' MastersFixture's company plus: account group General Ledgers with Sales, Purchase, Cash,
    ''' Bank, CGST, SGST, IGST and Packing; bill sundries CGST Tax, SGST Tax and Packing Charges
    ''' posting to those accounts; sale type
    ''' GST Sale and purchase type GST Purchase (GST, local, posting to Sales/Purchase and the tax
    ''' accounts); material centre Shop.
    ''' </summary>
    Public Function NewCompanyWithVoucherMasters() As MastersFixture.MastersCompany
        Dim Co As MastersFixture.MastersCompany = MastersFixture.NewCompanyWithMasters()
        Dim C As MasterConfig = Co.Config
        ' Opened again as the program opens a company, which also opens the item loader's connection.
        Assert.True(AppGlobals.Company.ActiveDatase(Co.CompanyConn, Co.YearConn, "Acc_Model"))
        Dim Grp As New MasterConfig.udtMasterAccGrp
        Grp.Name = "General Ledgers" : Grp.PrimaryGrp = True
        Save(Co, Grp.Name, C.SetAccountGrpMaster(Grp, "Admin"))
        For Each Name As String In {"Sales", "Purchase", "Cash", "Bank", "CGST", "SGST", "IGST", "Packing"}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = Name : Acc.PrintName = Name : Acc.UnderGrp = Co.Code("General Ledgers")
            Save(Co, Name, C.SetAccountMaster(Acc, "Admin"))
        Next
        For Each Name As String In {"CGST", "SGST", "Packing"}
            Dim BS As New MasterConfig.udtMasterBillSundry
            BS.Name = Name & If(Name = "Packing", " Charges", " Tax") : BS.PrintName = Name : BS.Type = 0 : BS.SubTotalHeading = "Total"
            BS.SaleSpcAccHere = True : BS.SaleAccHeadPost = Co.Code(Name) : BS.PurSpcAccHere = True : BS.PurAccHeadPost = Co.Code(Name)
            Save(Co, BS.Name, C.SetBillSundryMaster(BS, "Admin"))
        Next
        For Each T As Object() In {New Object() {"GST Sale", "Sales", True}, New Object() {"GST Purchase", "Purchase", False}}
            Dim ST As New MasterConfig.udtMasterSalePurchaseType
            ST.Name = T(0) : ST.AccInfo = 1 : ST.GoodsAcc = Co.Code(T(1)) : ST.TaxType = ECTaxType.GSTTax : ST.Region = STPTTypesRegion_Local
            ST.TypeTrans = STPTTypeTrans_Others : ST.CGST = 6 : ST.SGST = 6 : ST.IGST = 12
            ST.TaxAccCGST = Co.Code("CGST") : ST.TaxAccSGST = Co.Code("SGST") : ST.TaxAccIGST = Co.Code("IGST")
            If T(2) Then Save(Co, ST.Name, C.SetSaleTypeMaster(ST, "Admin")) Else Save(Co, ST.Name, C.SetPurchaseTypeMaster(ST, "Admin"))
        Next
        Dim MC As New MasterConfig.udtMasterMC
        MC.Name = "Shop" : MC.PrintName = MC.Name : MC.Group = Co.Code("Stores")
        Save(Co, MC.Name, C.SetMCMaster(MC, "Admin"))
        Return Co
    End Function

    ''' <summary>
    ''' NewCompanyWithVoucherMasters plus, in June 2024: a purchase and a sale (with Packing
    ''' Charges), a sales return, a purchase return, a delivery note, a material receipt, a
    ''' stock transfer to Shop, a stock journal, a sales and a purchase order; a receipt settling part
    ''' of the sale bill, a payment, a journal, a contra, a debit and a credit note. Co.Code holds
    ''' each voucher's code under its number.
    ''' </summary>
    Public Function NewCompanyWithVouchers() As MastersFixture.MastersCompany
        Dim Co As MastersFixture.MastersCompany = NewCompanyWithVoucherMasters()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        Dim Ram As Long = Co.Code("Ram Traders"), Shyam As Long = Co.Code("Shyam and Sons")
        Dim Items As Object() = {New Object() {Shirt, 20.0, 450.0}, New Object() {Trouser, 10.0, 800.0}}

        Co.Code("P/1") = SaveInv(Co, PURCHASE, "P/1", JunDate, Shyam, Co.Code("GST Purchase"), Items, {New Object() {Co.Code("Packing Charges"), 200.0}})
        Co.Code("S/1") = SaveInv(Co, SALE, "S/1", JunDate.AddDays(1), Ram, Co.Code("GST Sale"), {New Object() {Shirt, 5.0, 600.0}, New Object() {Trouser, 2.0, 1000.0}},
                                 {New Object() {Co.Code("Packing Charges"), 100.0}})
        Co.Code("SR/1") = SaveInv(Co, SALE_RETURN, "SR/1", JunDate.AddDays(2), Ram, Co.Code("GST Sale"), {New Object() {Shirt, 1.0, 600.0}}, Nothing)
        Co.Code("PR/1") = SaveInv(Co, PURCHASE_RETURN, "PR/1", JunDate.AddDays(2), Shyam, Co.Code("GST Purchase"), {New Object() {Trouser, 1.0, 800.0}}, Nothing)
        Co.Code("DN/1") = SaveInv(Co, MATERIAL_ISSUE, "DN/1", JunDate.AddDays(3), Ram, 0, {New Object() {Shirt, 2.0, 600.0}, New Object() {Trouser, 1.0, 1000.0}}, Nothing)
        Co.Code("MR/1") = SaveInv(Co, MATERIAL_RECEIPT, "MR/1", JunDate.AddDays(3), Shyam, 0, {New Object() {Shirt, 3.0, 450.0}, New Object() {Trouser, 3.0, 800.0}}, Nothing)
        Co.Code("ST/1") = SaveInv(Co, STOCK_TRANSFER, "ST/1", JunDate.AddDays(4), 0, 0, {New Object() {Shirt, 4.0, 450.0}, New Object() {Trouser, 2.0, 800.0}}, Nothing, Co.Code("Shop"))
        Co.Code("SJ/1") = SaveInv(Co, STOCK_JOURNAL, "SJ/1", JunDate.AddDays(4), 0, 0, {New Object() {Shirt, 1.0, 1600.0}}, Nothing, 0, {New Object() {Trouser, 2.0, 800.0}})
        Co.Code("SO/1") = SaveInv(Co, SALE_ORDER, "SO/1", JunDate.AddDays(5), Ram, Co.Code("GST Sale"), Items, Nothing)
        Co.Code("PO/1") = SaveInv(Co, PURCHASE_ORDER, "PO/1", JunDate.AddDays(5), Shyam, Co.Code("GST Purchase"), Items, Nothing)

        Co.Code("R/1") = SaveAcc(Co, RECEIPT, "R/1", JunDate.AddDays(6), {New Object() {Co.Code("Cash"), -4000.0}, New Object() {Ram, 4000.0}}, {NewBill(Ram, "Adj. Ref.", "S/1", 2, 4000.0)})
        Co.Code("PY/1") = SaveAcc(Co, PAYMENT, "PY/1", JunDate.AddDays(6), {New Object() {Shyam, -5000.0}, New Object() {Co.Code("Bank"), 5000.0}}, Nothing)
        Co.Code("J/1") = SaveAcc(Co, JOURNAL, "J/1", JunDate.AddDays(7), {New Object() {Co.Code("Purchase"), -300.0}, New Object() {Co.Code("Cash"), 200.0}, New Object() {Co.Code("Bank"), 100.0}}, Nothing)
        Co.Code("C/1") = SaveAcc(Co, CONTRA, "C/1", JunDate.AddDays(7), {New Object() {Co.Code("Bank"), -1000.0}, New Object() {Co.Code("Cash"), 1000.0}}, Nothing)
        Co.Code("DR/1") = SaveAcc(Co, DR_NOTE, "DR/1", JunDate.AddDays(8), {New Object() {Shyam, -250.0}, New Object() {Co.Code("Purchase"), 250.0}}, Nothing)
        Co.Code("CR/1") = SaveAcc(Co, CR_NOTE, "CR/1", JunDate.AddDays(8), {New Object() {Co.Code("Sales"), -150.0}, New Object() {Ram, 150.0}}, Nothing)
        Return Co
    End Function

    ''' <summary>
    ''' Saves an accounting voucher. Each line is {account, amount}: negative debits, positive
    ''' credits; a third item is the day the bank cleared the line. Returns its code.
    ''' </summary>
    Public Function SaveAcc(ByVal Co As MastersFixture.MastersCompany, ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Lines As Object(), ByVal Bills As AccountingVoucherUDT.udtMasterOpn(), Optional ByVal VchCode As Long = 0, Optional ByVal TDS As AccountingVoucherUDT.udtAccTDS() = Nothing, Optional ByVal TCS As AccountingVoucherUDT.udtAccTCS() = Nothing, Optional ByVal SeriesCode As Long = 0) As Long
        Dim V As New AccountingVoucherUDT.udtAccountingVch
        V.SeriesCode = SeriesCode : V.Vchcode = VchCode : V.VchType = VchType : V.VchNo = VchNo : V.VchDate = Dated : V.PDCDate = Dated
        V.Narr1 = "Voucher " & VchNo : V.GstNature = "Not Applicable" : V.CurrencyRate = 1
        ReDim V.UdtTranBodyDetails(Lines.Length - 1)
        For I As Integer = 0 To Lines.Length - 1
            With V.UdtTranBodyDetails(I)
                .SrNo = I + 1 : .VchType = VchType : .VchDate = Dated : .VchNo = VchNo : .Mastercode1 = Lines(I)(0) : .Amount = Lines(I)(1)
                If .Amount < 0 Then .DebitAmt = -.Amount Else .CreditAmt = .Amount : V.VchAmt += .Amount
                If Lines(I).Length > 2 Then .ClrVch = True : .ClrDate = Lines(I)(2)
            End With
        Next
        V.PartyCode = V.UdtTranBodyDetails(0).Mastercode1
        V.udtAccTDSDetails = TDS : V.udtAccTCSDetails = TCS
        ' A bill without a date is dated the voucher's day, as the importer dates it.
        If Bills IsNot Nothing Then
            For I As Integer = 0 To Bills.Length - 1
                If Bills(I).Dated = Nothing Then Bills(I).Dated = Dated
            Next
        End If
        V.udtMasterOpnDetails = Bills
        Return New AccountingVoucherUDT().SetAccvchDetails(V, VchType, "Admin", #4/1/2024#, Date.MinValue)
    End Function

    ''' <summary>A bill of an accounting voucher; Amount is debit positive, on voucher line AccountRow; SaveAcc dates it.</summary>
    Public Function NewBill(ByVal Account As Long, ByVal Method As String, ByVal RefNo As String, ByVal AccountRow As Integer, ByVal CreditAmt As Double) As AccountingVoucherUDT.udtMasterOpn
        Dim B As New AccountingVoucherUDT.udtMasterOpn
        B.SrNo = 1 : B.MasterCode = Account : B.Method = Method : B.RefNo = RefNo : B.AccountRow = AccountRow
        B.CreditAmt = CreditAmt : B.Amount = -CreditAmt : B.DC_Nature = 2 : B.OrgnalBillAmt = CreditAmt
        Return B
    End Function

    ''' <summary>
    ''' Builds an inventory voucher in Main Store: Items are {item, qty, price}, charged CGST and SGST
    ''' at the item's tax category, costed at their amount; BillSundries are {sundry, amount};
    ''' Consumed (stock journal) are {item, qty, price}, taken out of Main Store. A TargetMC brings
    ''' the items in there and takes them out of Main Store (stock transfer).
    ''' </summary>
    Public Function NewInvVoucher(ByVal Co As MastersFixture.MastersCompany, ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal SalePurType As Long,
                                  ByVal Items As Object(), ByVal BillSundries As Object(), Optional ByVal TargetMC As Long = 0, Optional ByVal Consumed As Object() = Nothing) As InventryVoucherUDT.TranSaleVchHeaderDetails
        Dim H As New InventryVoucherUDT.TranSaleVchHeaderDetails
        Dim Outward As Boolean = VchType = SALE Or VchType = PURCHASE_RETURN Or VchType = MATERIAL_ISSUE
        H.VchType = VchType : H.Vchno = VchNo : H.VchDate = Dated : H.Party = Party : H.SalePurType = SalePurType
        H.MatCent = Co.Code("Main Store") : H.Narr1 = "Voucher " & VchNo : H.CurrencyRate = 1 : H.UserName = "Admin"
        H.EnableBillingDetail = Party > 0
        H.udtBillingDetail.PartyName = "Billing " & VchNo : H.udtBillingDetail.GSTReportBasis = 1
        H.udtTranport.EnableTransport = True : H.udtTranport.TransportName = "Speed Cargo" : H.udtTranport.GrNo = "GR-" & VchNo : H.udtTranport.Dated = Dated
        H.GridInfo = Lines(Co, Items, Dated, If(Outward, -1, 1), If(TargetMC > 0, TargetMC, H.MatCent))
        If TargetMC > 0 Then Consumed = Items
        If Consumed IsNot Nothing Then H.GridInfoConsumed = Lines(Co, Consumed, Dated, -1, H.MatCent)
        If BillSundries IsNot Nothing Then
            ReDim H.GridBSInfo(BillSundries.Length - 1)
            For I As Integer = 0 To BillSundries.Length - 1
                Dim BS As MasterConfig.udtMasterBillSundry = New ExternalVoucherUDT().LoadBSundryMaster(BillSundries(I)(0))
                With H.GridBSInfo(I)
                    .SrNo = I + 1 : .BSCode = BillSundries(I)(0) : .BSundryName = BS.Name : .Amount = BillSundries(I)(1) : .V1 = .Amount
                    .BSType = BS.Type : .BS_NonAffectiveNature = 1
                    If VchType = SALE Or VchType = SALE_RETURN Then .AccountPost = BS.SaleAccHeadPost Else .AccountPost = BS.PurAccHeadPost
                End With
            Next
        End If
        Return H
    End Function

    Private Function Lines(ByVal Co As MastersFixture.MastersCompany, ByVal Items As Object(), ByVal Dated As Date, ByVal StockSign As Integer, ByVal MC As Long) As InventryVoucherUDT.TranSaleVchBodyDetails()
        Dim Grid(Items.Length - 1) As InventryVoucherUDT.TranSaleVchBodyDetails
        For I As Integer = 0 To Items.Length - 1
            Dim Tax As MasterConfig.udtMasterTaxCategory = Co.Config.LoadTaxCategory(CLng(MastersFixture.ReadValue("SELECT V40 FROM Master1 WHERE Code = " & Items(I)(0))), Dated)
            With Grid(I)
                .SrNo = I + 1 : .ItemCode = Items(I)(0) : .MatCentCode = MC : .MainUnit = Co.Code("Pcs") : .PerUnitSelection = .MainUnit
                .MainQty = Items(I)(1) : .BillMainQty = .MainQty : .MainQtyPlusFreeQty = .MainQty
                .ListPrice = Items(I)(2) : .ListPriceMU = .ListPrice : .Price = .ListPrice : .NetPriceAllUnit = .Price
                .Amount = .MainQty * .Price : .AmtBeforeTax = .Amount : .ItemCostPriceBSundryAdjustment = .Amount
                .CGSTPer = Tax.TaxCGST : .SGSTPer = Tax.TaxSGST
                .CGSTAmt = Math.Round(.Amount * .CGSTPer / 100, 2) : .SGSTAmt = Math.Round(.Amount * .SGSTPer / 100, 2)
                .NetAmt = .AmtBeforeTax + .CGSTAmt + .SGSTAmt
                ReDim .udtVchItemMCBinRef(0)
                .udtVchItemMCBinRef(0).SrNo = 1 : .udtVchItemMCBinRef(0).GridSrNo = I + 1 : .udtVchItemMCBinRef(0).MCCode = MC
                .udtVchItemMCBinRef(0).MainQty = StockSign * .MainQty : .udtVchItemMCBinRef(0).Amount = .udtVchItemMCBinRef(0).MainQty * .Price
            End With
        Next
        Return Grid
    End Function

    Public Function SaveInv(ByVal Co As MastersFixture.MastersCompany, ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal SalePurType As Long,
                            ByVal Items As Object(), ByVal BillSundries As Object(), Optional ByVal TargetMC As Long = 0, Optional ByVal Consumed As Object() = Nothing) As Long
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = NewInvVoucher(Co, VchType, VchNo, Dated, Party, SalePurType, Items, BillSundries, TargetMC, Consumed)
        Return New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Function

    Private Sub Save(ByVal Co As MastersFixture.MastersCompany, ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    ''' <summary>An account's ledger movement: the sum of v8 over its tran2 postings (credit positive).</summary>
    Public Function Movement(ByVal Account As Long) As Double
        Return Val("" & MastersFixture.ReadValue("SELECT SUM(v8) FROM Tran2 WHERE TranType = 0 AND Mastercode1 = " & Account))
    End Function

    ''' <summary>An item's stock in a material centre, over the vouchers whose lines count in stock.</summary>
    Public Function Stock(ByVal Item As Long, ByVal MC As Long) As Double
        Return Val("" & MastersFixture.ReadValue("SELECT SUM(V1) FROM MasterBinItem WHERE MasterCode = " & Item & " AND MasterCode1 = " & MC &
                                                " AND VchCode IN (SELECT VchCode FROM Tran2 WHERE TranType = 1 AND V65 <> 0)"))
    End Function
End Module

Public Class VoucherTests
    Implements IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVoucherMasters()
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner
    Private Reporting As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
        Co.Config.DeActivateAddOn()
    End Sub

    Private Function Count(ByVal Sql As String) As Long
        Return CLng(MastersFixture.ReadValue("SELECT COUNT(*) FROM " & Sql))
    End Function

    ''' <summary>
    ''' Runs report Proc of class Cls as a report window does (see ReportRunner). The first run puts
    ''' in the company record the reports read (books from 1-Apr-2024, Rs. with two decimals,
    ''' English dates), which the company screen outside this project writes, as the report
    ''' fixtures do; dates show as the users see them (en-IN) and ageing goes by the slabs a report
    ''' window sets (0-10, 11-20, 21-30 days and over).
    ''' </summary>
    Private Function Report(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        If Not Reporting Then
            DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
            AppGlobals.LoadCompanySettings()
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
            AppGlobals.NoOfSlab = 3
            AppGlobals.StartSlab1 = 0 : AppGlobals.EndSlab1 = 10
            AppGlobals.StartSlab2 = 11 : AppGlobals.EndSlab2 = 20
            AppGlobals.StartSlab3 = 21 : AppGlobals.EndSlab3 = 30
            Reporting = True
        End If
        Return Runner.Run(Cls, Proc, Filters)
    End Function

    <Fact>
    Public Sub ReceiptWithThreeLinesPostsEachLineToItsLedger()
        Dim Cash As Long = Co.Code("Cash"), Ram As Long = Co.Code("Ram Traders"), Shyam As Long = Co.Code("Shyam and Sons")
        Dim Code As Long = VoucherFixture.SaveAcc(Co, RECEIPT, "R/7", VoucherFixture.JunDate,
                                                  {New Object() {Cash, -1000.0}, New Object() {Ram, 600.0}, New Object() {Shyam, 400.0}}, Nothing)

        Assert.Equal(-1000.0, VoucherFixture.Movement(Cash))
        Assert.Equal(600.0, VoucherFixture.Movement(Ram))
        Assert.Equal(400.0, VoucherFixture.Movement(Shyam))
        ' V40 1: posted, as the ledger reports read it (approval off).
        Dim Rs As ADODB.Recordset = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT VchType, VchNo, Amount, V1, V40 FROM Tran1 WHERE VchCode = " & Code, 1)
        Assert.Equal(CDbl(RECEIPT), CDbl(Rs.Fields("VchType").Value))
        Assert.Equal("R/7", Rs.Fields("VchNo").Value)
        Assert.Equal(1000.0, CDbl(Rs.Fields("Amount").Value))
        Assert.Equal(CDbl(Cash), CDbl(Rs.Fields("V1").Value))
        Assert.Equal(1.0, CDbl(Rs.Fields("V40").Value))
        Assert.Equal(3L, Count("Tran2 WHERE TranType = 0 AND VchCode = " & Code))
        ' As the PDC register reads them: the debit in v1 and the credit in v2; the monthly summary
        ' sums v6 and v7 the same way.
        Rs = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT v1 AS deb, v2 AS cre, v6, v7 FROM Tran2 WHERE VchCode = " & Code & " ORDER BY SrNo", 1)
        Assert.Equal({1000.0, 0.0, 1000.0, 0.0}, {CDbl(Rs.Fields("deb").Value), CDbl(Rs.Fields("cre").Value), CDbl(Rs.Fields("v6").Value), CDbl(Rs.Fields("v7").Value)})
        Rs.MoveNext()
        Assert.Equal({0.0, 600.0, 0.0, 600.0}, {CDbl(Rs.Fields("deb").Value), CDbl(Rs.Fields("cre").Value), CDbl(Rs.Fields("v6").Value), CDbl(Rs.Fields("v7").Value)})
    End Sub

    <Fact>
    Public Sub ABankLineClearedInTheVoucherIsReconciledInTheLedgerAndLeftOutOfTheStatement()
        Dim Bank As Long = Co.Code("Bank")
        ' Payment PY/8 of 700 to Shyam and Sons, which the bank cleared on 20-Jun; receipt R/8 of
        ' 1200 from Ram Traders, not cleared yet.
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/8", #6/10/2024#, {New Object() {Co.Code("Shyam and Sons"), -700.0}, New Object() {Bank, 700.0, #6/20/2024#}}, Nothing)
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/8", #6/12/2024#, {New Object() {Bank, -1200.0}, New Object() {Co.Code("Ram Traders"), 1200.0}}, Nothing)

        ' The bank ledger with its Reconcile and Remark columns.
        Dim List As Windows.Forms.ListView = Report("AccRepModule", "OnePartyAccountLedger", 2, "Bank", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)", 15, "Y")
        Assert.Equal({"10-06-2024||PY/8|Shyam and Sons| |700.00|700.00 Cr.|Yes|", "12-06-2024||R/8|Ram Traders|1,200.00| |500.00 Dr.|No|"}, Rows(List))
        ' The statement agrees: the ledger's 500 Dr less the 1200 deposited and not cleared is the
        ' bank's 700 Cr, and no issue is left uncleared.
        List = Report("AccRepModule", "LoadReconciliationStatement", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("Bank Balance as per ledger as on 30-06-2024|500.00 Dr", Row(List, 0))
        Assert.Equal("Cheque Deposit From 01-06-2024 To 30-06-2024 but not cleared |1,200.00", Row(List, 3))
        Assert.Equal("Cheque Issue From 01-06-2024 To 30-06-2024 but not cleared |0.00", Row(List, 7))
        Assert.Equal("Actual Bank Balance as on 30-06-2024|700.00 Cr", Row(List, 10))
    End Sub

    <Fact>
    Public Sub ChequesClearedAfterThePeriodEndAreLeftUncleared()
        Dim Bank As Long = Co.Code("Bank"), Shyam As Long = Co.Code("Shyam and Sons")
        ' Payments to Shyam and Sons before June: PY/6 of 300 on 25-May, which the bank cleared
        ' on 10-Jun, and PY/7 of 200 on 28-May, not cleared yet.
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/6", #5/25/2024#, {New Object() {Shyam, -300.0}, New Object() {Bank, 300.0, #6/10/2024#}}, Nothing)
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/7", #5/28/2024#, {New Object() {Shyam, -200.0}, New Object() {Bank, 200.0}}, Nothing)
        ' At the end of June only PY/7 is still to be cleared.
        Dim List As Windows.Forms.ListView = Report("AccRepModule", "LoadReconciliationStatement", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("Cheque Issue Before 01-06-2024  but not cleared |200.00", Row(List, 8))

        ' An opening cheque of 400 issued to Shyam and Sons on 10-Jun, which the bank cleared on
        ' 5-Jul (the bank reconciliation screen keeps these): uncleared at the end of June.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BankRCOpn (SrNo, MasterCode1, MasterCode2, V1, Type, Narration, Vchno, EntryDate, ClearDate, InstType, InstNo, Status) VALUES (1, ?, ?, 400, 1, 'Cheque issued', 'OB/2', ?, ?, '3', '000124', -1)",
            New Object() {Bank, Shyam, #6/10/2024#, #7/5/2024#})
        List = Report("AccRepModule", "LoadReconciliationStatement__Old1", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("Cheque Issue From 01-06-2024 To 30-06-2024 but not cleared |400.00", Row(List, 6))
        List = Report("AccRepModule", "LoadBankUnclearEntries", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 4, "Y", 6, "Uncleared Entries")
        Assert.Equal({"10-06-2024|Opn|OB/2|Shyam and Sons||400.00|05-07-2024||Cheque issued"}, Rows(List))
    End Sub

    <Fact>
    Public Sub AJournalWithoutLinesIsListedInTheJournalRegisterUnderItsNarration()
        ' Journal J/1 of 300 from Cash to Purchase on 10-Jun, and J/2 on 12-Jun kept without lines
        ' (as a cancelled voucher is).
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/1", #6/10/2024#, {New Object() {Co.Code("Purchase"), -300.0}, New Object() {Co.Code("Cash"), 300.0}}, Nothing)
        Dim V As New AccountingVoucherUDT.udtAccountingVch
        V.VchType = JOURNAL : V.VchNo = "J/2" : V.VchDate = #6/12/2024# : V.Narr1 = "Voucher J/2" : V.GstNature = "Not Applicable" : V.CurrencyRate = 1
        Call New AccountingVoucherUDT().SetAccvchDetails(V, JOURNAL, "Admin", #4/1/2024#, Date.MinValue)

        ' With narrations, each voucher's narrations follow its lines.
        Dim List As Windows.Forms.ListView = Report("AccRepModule", "loadJournalReg", 0, "--All Series--", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 5, "All", 7, "Y")
        Assert.Equal({"10-06-2024|J/1|Purchase|300.00||", "||Cash||300.00|", "||Voucher J/1|||", "|||||",
                      "12-06-2024|J/2|||0.00|", "||Voucher J/2|||", "|||||"}, Rows(List))
        ' Neither voucher is of the GST nature asked for.
        Assert.Equal(0, Report("AccRepModule", "loadJournalReg", 0, "--All Series--", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 5, "Registered").Items.Count)
    End Sub

    <Fact>
    Public Sub AJournalWithTDSDetailsIsListedByTheTDSReports()
        Dim Category As New MasterConfig.udtMasterGeneral
        Category.Name = "Contractors" : Category.PrintName = Category.Name : Category.MasterType = 201
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Category, "Admin"))
        Dim Contractors As Long = Co.Config.AfterSaveMasterCode
        Dim Payable As New MasterConfig.udtMasterAcc
        Payable.Name = "TDS Payable" : Payable.PrintName = Payable.Name : Payable.UnderGrp = Co.Code("General Ledgers")
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Payable, "Admin"))
        Dim TdsPayable As Long = Co.Config.AfterSaveMasterCode
        ' Journal J/5: 10000 of work by Shyam and Sons, 2% of it (200) kept back as TDS; saved
        ' again under its code, as the voucher window saves a change.
        Dim Tds As New AccountingVoucherUDT.udtAccTDS
        Tds.Method = 1 : Tds.RefNo = "T/5" : Tds.RefCode = 1 : Tds.SrNo = 1 : Tds.MasterCode1 = Co.Code("Shyam and Sons") : Tds.Mastercode2 = Contractors
        Tds.EntryDate = #7/10/2024# : Tds.DateOfCr = #7/10/2024# : Tds.VchAmt = 10000 : Tds.TDSRate = 2 : Tds.TDSAmt = 200 : Tds.Quater = 2
        Dim Lines As Object() = {New Object() {Co.Code("Purchase"), -10000.0}, New Object() {Co.Code("Shyam and Sons"), 9800.0}, New Object() {TdsPayable, 200.0}}
        Dim Code As Long = VoucherFixture.SaveAcc(Co, JOURNAL, "J/5", #7/10/2024#, Lines, Nothing, 0, {Tds})
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/5", #7/10/2024#, Lines, Nothing, Code, {Tds})

        ' Its deduction, not deposited yet, once.
        Dim List As Windows.Forms.ListView = Report("TDSTCSRepModule", "loadTDSDeductionNS", 0, "ALL", 2, "Pending", 3, #7/1/2024#, 4, #7/31/2024#, 5, #7/31/2024#, 6, "N")
        Assert.Equal({"Contractors|T/5|Shyam and Sons|10,000.00|10-07-2024|2.00|200.00|||200.00|10-07-2024"}, Rows(List))
        Assert.Equal(CStr(Code) & ";" & JOURNAL & ";0;", List.Items(0).Tag)
        ' The payments the deductee had, the year's and July's, and what was deducted of them.
        List = Report("TDSTCSRepModule", "loadTDSOnPayment", 0, "ALL", 3, #7/1/2024#, 4, #7/31/2024#)
        Assert.Equal({"Without PAN|Shyam and Sons|10,000.00|10,000.00|10,000.00|2|200.00|200.00"}, Rows(List))
        ' A category that is not there lists nothing.
        Assert.Equal(0, Report("TDSTCSRepModule", "loadTDSDeductionNS", 0, "ONE", 1, "Nobody", 2, "All", 3, #7/1/2024#, 4, #7/31/2024#, 5, #7/31/2024#, 6, "N").Items.Count)
    End Sub

    <Fact>
    Public Sub AReceiptAgainstAnOpeningBillLeavesItsRestAndTheOtherBillOutstanding()
        ' Hari Stores, kept bill by bill, opens with bills MC-101 of 1500 (10-Mar-2024) and
        ' MC-102 of 1000 (25-Mar-2024).
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Hari Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.BillByBill = True : Acc.OpnBal = 2500 : Acc.OpnBalDRCR = 1
        ReDim Acc.OpnInfoMultiCurr(0)
        Acc.OpnInfoMultiCurr(0).OpBalRs = 2500 : Acc.OpnInfoMultiCurr(0).OpBalCurr = 2500 : Acc.OpnInfoMultiCurr(0).DC = 1
        ReDim Acc.OpnInfoMultiCurr(0).AccRef(1)
        For I As Integer = 0 To 1
            With Acc.OpnInfoMultiCurr(0).AccRef(I)
                .SrNo = I + 1 : .Method = "New Ref." : .RefNo = If(I = 0, "MC-101", "MC-102") : .Dated = If(I = 0, #3/10/2024#, #3/25/2024#) : .DueDate = .Dated
                .Amount = If(I = 0, 1500, 1000) : .DebitAmt = .Amount : .DC_Nature = 1 : .OrgnalBillAmt = .Amount
            End With
        Next
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Hari As Long = Co.Config.AfterSaveMasterCode
        ' Receipt R/6 of 5-Jun: 1400 against MC-101.
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/6", #6/5/2024#, {New Object() {Co.Code("Cash"), -1400.0}, New Object() {Hari, 1400.0}}, {VoucherFixture.NewBill(Hari, "Adj. Ref.", "MC-101", 2, 1400.0)})

        ' As on 30-Jun: 100 of MC-101 (112 days old) and all of MC-102 (97 days), the ledger's 1100.
        Dim List As Windows.Forms.ListView = Report("OutStandRepModule", "loadBillWiseStatement", 0, "ONE", 2, "Hari Stores", 3, #1/1/2024#, 4, #6/30/2024#, 5, #6/30/2024#, 6, "Y", 7, "N", 8, "Y", 9, "N", 10, "N")
        Assert.Equal({"MC-101|Opng|10-03-2024|1,500.00|100.00||10-03-2024|112", "MC-102|Opng|25-03-2024|1,000.00|1,000.00||25-03-2024|97"}, Rows(List))
        Assert.Equal("(Ledger Balance : 1,100.00 Dr)", Runner.Labels("Lbl_Footer3").Text)
        List = Report("OutStandRepModule", "LoadAgeingReceivables", 0, "ONE", 2, "Hari Stores", 3, "B", 4, #1/1/2024#, 5, #6/30/2024#, 6, #6/30/2024#)
        Assert.Equal({"MC-101|Opn|10-03-2024|10-03-2024|1,500.00|100.00||||100.00", "MC-102|Opn|25-03-2024|25-03-2024|1,000.00|1,000.00||||1,000.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub TheLedgerBalancesTheReportsReadFollowEachSaveAndItsReplacement()
        Dim Shirt As Long = Co.Code("Shirt"), Store As Long = Co.Code("Main Store"), Ram As Long = Co.Code("Ram Traders")
        Dim MS As New MasterService
        ' The company's default settings, valuing its stock from the stock ledger (costing method 3)
        ' as its settings screen sets it.
        Call New CreateCompDB().InsertDefaultMaster_Configuration2()
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V1 = 3 WHERE MasterCode = 6 AND MasterType = 6")
        Dim Bought As Long = VoucherFixture.SaveInv(Co, PURCHASE, "P/5", VoucherFixture.JunDate, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Shirt, 10.0, 500.0}}, Nothing)
        Dim Sold As Long = VoucherFixture.SaveInv(Co, SALE, "S/5", VoucherFixture.JunDate.AddDays(1), Ram, Co.Code("GST Sale"), {New Object() {Shirt, 4.0, 600.0}}, Nothing)

        ' 10 came in at 500 and 4 went out at that average.
        Assert.Equal(5000.0, MS.ItemCostingValue(Shirt, Store, VoucherFixture.JunDate))
        Assert.Equal(3000.0, MS.ItemCostingValue(Shirt, Store, VoucherFixture.JunDate.AddDays(1)))
        Assert.Equal(6.0, CDbl(MastersFixture.ReadValue("SELECT TOP 1 tb.BalQty FROM TB_StockLedger AS tb WHERE tb.MasterCode1 = " & Shirt & " AND tb.MasterCode2 = 0 ORDER BY tb.Date DESC")))
        ' Ram Traders: 1500 Dr at the opening and the sale's 2400 + 12% on 16-Jun.
        Assert.StartsWith("(Cur Bal : Rs. -1,500.00 Dr.)", MS.AccountClBal2(Ram, VoucherFixture.JunDate))
        Assert.StartsWith("(Cur Bal : Rs. -4,188.00 Dr.)", MS.AccountClBal2(Ram, VoucherFixture.JunDate.AddDays(1)))
        ' While S/5 is being modified, its own amount is left out of Ram Traders' balance.
        Assert.StartsWith("(Cur Bal : Rs. -1,500.00 Dr.)", MS.AccountClBal2(Ram, VoucherFixture.JunDate.AddDays(1), , Sold))

        ' Saved again with 12 bought, the days after it follow.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/5", VoucherFixture.JunDate, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Shirt, 12.0, 500.0}}, Nothing)
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, Bought)
        Assert.Equal(4000.0, MS.ItemCostingValue(Shirt, Store, VoucherFixture.JunDate.AddDays(1)))
        Assert.Equal(8.0, CDbl(MastersFixture.ReadValue("SELECT TOP 1 tb.BalQty FROM TB_StockLedger AS tb WHERE tb.MasterCode1 = " & Shirt & " AND tb.MasterCode2 = 0 ORDER BY tb.Date DESC")))
    End Sub

    <Fact>
    Public Sub AChallanKeepsItsOwnPriceAndJobWorkIsCostedFromStock()
        Dim Shirt As Long = Co.Code("Shirt"), Store As Long = Co.Code("Main Store")
        VoucherFixture.SaveInv(Co, PURCHASE, "P/5", VoucherFixture.JunDate, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Shirt, 10.0, 500.0}}, Nothing)
        ' A sales or purchase challan keeps the 450 given; an issue for job work is costed from stock,
        ' the 10 bought at 500.
        Assert.Equal(450.0, Co.Config.ItemCosting_Main(Shirt, Store, VoucherFixture.JunDate, 0, 0, 450.0, MATERIAL_ISSUE, "Sales Challan"))
        Assert.Equal(450.0, Co.Config.ItemCosting_Main(Shirt, Store, VoucherFixture.JunDate, 0, 0, 450.0, MATERIAL_RECEIPT, "Purchase Challan"))
        Assert.Equal(500.0, Co.Config.ItemCosting_Main(Shirt, Store, VoucherFixture.JunDate, 0, 0, 450.0, MATERIAL_ISSUE, "Issued for Job Work"))
    End Sub

    <Fact>
    Public Sub SaleLinesCarryWhatThePrintAndTheRegistersRead()
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Hari Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors")
        Acc.udtSalemanDetails.SpecifySalesman1 = True : Acc.udtSalemanDetails.SalesmanName1 = Co.Code("Mohan") : Acc.udtSalemanDetails.Commission1 = 2.5
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Hari As Long = Co.Config.AfterSaveMasterCode
        Dim Invoice As Long = VoucherFixture.SaveInv(Co, SALE, "S/6", VoucherFixture.JunDate, Hari, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 3.0, 500.0}}, Nothing)
        Dim P As New PrintFuntions

        ' A sale's quantity is stored going out: the invoice prints 3, the stock after it -3, in
        ' the company's quantity decimals (2 by default).
        Assert.Equal("3.00", P.Quantity_Main_Unit(Invoice, 1))
        Assert.Equal("-3.00", P.Item_Current_Stock(Invoice, 1))
        Assert.Contains("{TEXT,S/6,14,L}{TEXT,15-06-2024,12,L}{TEXT,6205,12,L}", P.Tax_Summary_With_HSN_OrgVchno(Invoice, 1))
        ' The registers find the party on the line, its salesman (as the item-wise salesman print
        ' reads it) and his 2.5% of 1500.
        Assert.Equal("Mohan", MastersFixture.ReadValue("SELECT Name FROM MASTER1 WHERE CODE IN (SELECT V84 FROM TRAN2 WHERE srno=1 and VCHCODE=" & Invoice & ")"))
        Dim Rs As ADODB.Recordset = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT V80, V90, V93 FROM Tran2 WHERE TranType = 1 AND VchCode = " & Invoice, 1)
        Assert.Equal(CDbl(Hari), CDbl(Rs.Fields("V80").Value))
        Assert.Equal(2.5, CDbl(Rs.Fields("V90").Value))
        Assert.Equal(37.5, CDbl(Rs.Fields("V93").Value))
    End Sub

    <Fact>
    Public Sub SavingAgainUnderItsCodeReplacesTheVoucherAndAnAdjustingBillSettlesTheSaleBill()
        Dim Ram As Long = Co.Code("Ram Traders")
        Dim SaleCode As Long = VoucherFixture.SaveInv(Co, SALE, "S/9", VoucherFixture.JunDate, Ram, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 500.0}}, Nothing)
        Dim Bill As Double = CDbl(MastersFixture.ReadValue("SELECT Amount FROM MasterOpening WHERE VchCode = " & SaleCode))
        Assert.Equal(1120.0, Bill)

        Dim Lines As Object() = {New Object() {Co.Code("Cash"), -1120.0}, New Object() {Ram, 1120.0}}
        Dim Receipt As Long = VoucherFixture.SaveAcc(Co, RECEIPT, "R/9", VoucherFixture.JunDate.AddDays(1), Lines, {VoucherFixture.NewBill(Ram, "Adj. Ref.", "S/9", 2, 1120.0)})
        Assert.Equal(Receipt, VoucherFixture.SaveAcc(Co, RECEIPT, "R/9", VoucherFixture.JunDate.AddDays(1), Lines, {VoucherFixture.NewBill(Ram, "Adj. Ref.", "S/9", 2, 1120.0)}, Receipt))

        Assert.Equal(1L, Count("Tran1 WHERE VchNo = 'R/9'"))
        Assert.Equal(2L, Count("Tran2 WHERE VchCode = " & Receipt))
        Assert.Equal(0.0, VoucherFixture.Movement(Ram))
        Assert.Equal(0.0, CDbl(MastersFixture.ReadValue("SELECT SUM(Amount) FROM MasterOpening WHERE RefCode = (SELECT RefCode FROM MasterOpening WHERE VchCode = " & SaleCode & ")")))
    End Sub

    <Fact>
    Public Sub SavingAPartyAgainKeepsItsVoucherBillsAndItsOtherDetails()
        Dim Ram As Long = Co.Code("Ram Traders")
        Dim SaleCode As Long = VoucherFixture.SaveInv(Co, SALE, "S/4", VoucherFixture.JunDate, Ram, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 1.0, 500.0}}, Nothing)
        ' A detail the account screen keeps in Master2 (V12, the enterprise size).
        DatabaseHandles.Connection2.Execute("UPDATE Master2 SET V12 = 1 WHERE Code = " & Ram)

        Dim Acc As MasterConfig.udtMasterAcc = Co.Config.LoadAccMaster(Ram, 0, "")
        Acc.OpnBal = 900 : Acc.TDS194Q = 2
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Assert.Equal(560.0, CDbl(MastersFixture.ReadValue("SELECT Amount FROM MasterOpening WHERE VchCode = " & SaleCode)))
        ' Its Master2 row keeps the screen's column and takes the account's own (V10, as LoadAccMaster reads it).
        Assert.Equal(1L, Count("Master2 WHERE V12 = 1 AND V10 = 2 AND Code = " & Ram))
    End Sub

    <Fact>
    Public Sub SaleWithTwoItemsAndBillSundriesTakesStockOutAndPostsTheTax()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser"), Store As Long = Co.Code("Main Store")
        Dim ShirtBefore As Double = VoucherFixture.Stock(Shirt, Store), TrouserBefore As Double = VoucherFixture.Stock(Trouser, Store)
        Dim Code As Long = VoucherFixture.SaveInv(Co, SALE, "S/2", VoucherFixture.JunDate, Co.Code("Ram Traders"), Co.Code("GST Sale"),
                                                  {New Object() {Shirt, 3.0, 500.0}, New Object() {Trouser, 2.0, 1000.0}}, {New Object() {Co.Code("Packing Charges"), 50.0}})

        Assert.Equal(ShirtBefore - 3, VoucherFixture.Stock(Shirt, Store))
        Assert.Equal(TrouserBefore - 2, VoucherFixture.Stock(Trouser, Store))
        ' 1500 + 2000 at 6% CGST and 6% SGST, plus 50 packing.
        Assert.Equal(-3970.0, VoucherFixture.Movement(Co.Code("Ram Traders")))
        Assert.Equal(3500.0, VoucherFixture.Movement(Co.Code("Sales")))
        Assert.Equal(210.0, VoucherFixture.Movement(Co.Code("CGST")))
        Assert.Equal(210.0, VoucherFixture.Movement(Co.Code("SGST")))
        Assert.Equal(50.0, VoucherFixture.Movement(Co.Code("Packing")))
        Assert.Equal(0.0, CDbl(MastersFixture.ReadValue("SELECT SUM(v8) FROM Tran2 WHERE TranType = 0 AND VchCode = " & Code)))
        Assert.Equal(2L, Count("Tran2 WHERE TranType = 1 AND VchCode = " & Code))
        Assert.Equal(50.0, CDbl(MastersFixture.ReadValue("SELECT V3 FROM Tran2 WHERE TranType = 2 AND VchCode = " & Code)))
        ' The GST summary signs a sale's tax as the GST reports read it: output below zero.
        Assert.Equal(-210.0, CDbl(MastersFixture.ReadValue("SELECT SUM(CGSTAmt) FROM GSTSummary WHERE VchCode = " & Code)))
        Assert.Equal(3970.0, CDbl(MastersFixture.ReadValue("SELECT Amount FROM Tran1 WHERE VchCode = " & Code)))
        Assert.Equal("Billing S/2", MastersFixture.ReadValue("SELECT PartyName FROM BillSettlement WHERE VchCode = " & Code))
        Assert.Equal("GR-S/2", MastersFixture.ReadValue("SELECT GRNo FROM VchTransport WHERE VchCode = " & Code))
    End Sub

    <Fact>
    Public Sub StockJournalAndTransferMoveStockWithoutPostingAndOrdersLeaveStockAlone()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser"), Store As Long = Co.Code("Main Store"), Shop As Long = Co.Code("Shop")
        Dim ShirtBefore As Double = VoucherFixture.Stock(Shirt, Store), TrouserBefore As Double = VoucherFixture.Stock(Trouser, Store)
        Dim Journal As Long = VoucherFixture.SaveInv(Co, STOCK_JOURNAL, "SJ/2", VoucherFixture.JunDate, 0, 0, {New Object() {Shirt, 1.0, 1600.0}}, Nothing, 0, {New Object() {Trouser, 2.0, 800.0}})
        Dim Transfer As Long = VoucherFixture.SaveInv(Co, STOCK_TRANSFER, "ST/2", VoucherFixture.JunDate, 0, 0, {New Object() {Shirt, 4.0, 450.0}}, Nothing, Shop)
        VoucherFixture.SaveInv(Co, SALE_ORDER, "SO/2", VoucherFixture.JunDate, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Shirt, 7.0, 450.0}}, Nothing)

        Assert.Equal(ShirtBefore + 1 - 4, VoucherFixture.Stock(Shirt, Store))
        Assert.Equal(4.0, VoucherFixture.Stock(Shirt, Shop))
        Assert.Equal(TrouserBefore - 2, VoucherFixture.Stock(Trouser, Store))
        Assert.Equal(1001.0, CDbl(MastersFixture.ReadValue("SELECT SrNo FROM Tran2 WHERE TranType = 1 AND Mastercode1 = " & Trouser & " AND VchCode = " & Journal)))
        Assert.Equal(0L, Count("Tran2 WHERE TranType = 0"))
        Assert.Equal(0L, Count("MasterOpening WHERE VchCode > 0"))
        Assert.Equal("Shop", New PrintFuntions().Target_Location_Name(Transfer, 1))
    End Sub

    ''' <summary>
    ''' Tax category GST 5% (2.5% CGST and SGST) and item Cap under it, with its own sale and
    ''' purchase accounts (Sales and Purchase); Hari Stores under Local Debtors, bill by bill, given
    ''' 30 days' credit on sales.
    ''' </summary>
    Private Sub AddCapAndHari()
        Dim Tax As New MasterConfig.udtMasterTaxCategory
        Tax.Name = "GST 5%" : Tax.TaxIGST = 5 : Tax.TaxCGST = 2.5 : Tax.TaxSGST = 2.5
        Assert.Equal("Saved", Co.Config.SetTaxCategoryMaster(Tax, "Admin"))
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Cap", 0, 250)
        Itm.TaxCategory = Co.Config.AfterSaveMasterCode : Itm.SpcSalesAcc = True : Itm.SalesAccName = Co.Code("Sales") : Itm.SpcPurcAcc = True : Itm.PurAccName = Co.Code("Purchase")
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Co.Code("Cap") = Co.Config.AfterSaveMasterCode
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Hari Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.BillByBill = True : Acc.CreditDaySale = 30
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Co.Code("Hari Stores") = Co.Config.AfterSaveMasterCode
    End Sub

    <Fact>
    Public Sub ASaleAtTwoRatesFallsDueAfterTheCreditDaysAndKeepsItsTaxThroughTheRegeneration()
        AddCapAndHari()
        Dim Hari As Long = Co.Code("Hari Stores")
        ' On 15-Jun, Shirt 3 at 500 (12%: 1500 + 90 + 90) and Cap 4 at 250 (5%: 1000 + 25 + 25), 2730 in all.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/20", VoucherFixture.JunDate, Hari, Co.Code("GST Sale"),
                                                                                            {New Object() {Co.Code("Shirt"), 3.0, 500.0}, New Object() {Co.Code("Cap"), 4.0, 250.0}}, Nothing)
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(H, SALE)
        Call New ExternalVoucherUDT().AfterSaveRegenerate(Code, SALE, H)

        ' The regeneration leaves the lines as saved, so lines and postings still agree.
        Dim Rs As ADODB.Recordset = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT V3, V16, V17 FROM Tran2 WHERE TranType = 1 AND VchCode = " & Code & " ORDER BY SrNo", 1)
        Assert.Equal({1500.0, 90.0, 90.0}, {CDbl(Rs.Fields(0).Value), CDbl(Rs.Fields(1).Value), CDbl(Rs.Fields(2).Value)})
        Rs.MoveNext()
        Assert.Equal({1000.0, 25.0, 25.0}, {CDbl(Rs.Fields(0).Value), CDbl(Rs.Fields(1).Value), CDbl(Rs.Fields(2).Value)})
        Assert.Equal({-2730.0, 2500.0, 115.0, 115.0}, {VoucherFixture.Movement(Hari), VoucherFixture.Movement(Co.Code("Sales")), VoucherFixture.Movement(Co.Code("CGST")), VoucherFixture.Movement(Co.Code("SGST"))})

        ' Due 30 days after the bill, on 15-Jul: on 30-Jun not yet due, on 20-Jul overdue.
        Dim List As Windows.Forms.ListView = Report("OutStandRepModule", "loadBillWiseStatement", 0, "ONE", 2, "Hari Stores", 3, #6/1/2024#, 4, #6/30/2024#, 5, #6/30/2024#, 6, "Y", 7, "N", 8, "N", 9, "N", 10, "N")
        Assert.Equal("S/20||15-06-2024|2,730.00|2,730.00||15-07-2024|15", Row(List, 0))
        List = Report("OutStandRepModule", "LoadBillsReceivableSummary", 0, "ONE", 2, "Hari Stores", 3, #6/1/2024#, 4, #6/30/2024#, 5, #6/30/2024#, 6, "name", 7, "Y", 8, "Y", 9, "N", 10, "N", 11, "N", 12, "N")
        Assert.Equal("Hari Stores|2,730.00|2,730.00|0.00|2,730.00", Row(List, 0))
        List = Report("OutStandRepModule", "LoadBillsReceivableSummary", 0, "ONE", 2, "Hari Stores", 3, #6/1/2024#, 4, #6/30/2024#, 5, #7/20/2024#, 6, "name", 7, "Y", 8, "Y", 9, "N", 10, "N", 11, "N", 12, "N")
        Assert.Equal("Hari Stores|2,730.00|2,730.00|2,730.00|0.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub EditingASaleKeepsTheReceiptAdjustedAgainstItsBill()
        AddCapAndHari()
        Dim Hari As Long = Co.Code("Hari Stores")
        ' S/21 for 2 Shirts at 500 (1120), 500 of it received on R/21; then S/21 edited to 3 Shirts (1680).
        Dim Bill As Long = VoucherFixture.SaveInv(Co, SALE, "S/21", VoucherFixture.JunDate, Hari, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 500.0}}, Nothing)
        Dim Received As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Hari, "Adj. Ref.", "S/21", 2, 500.0)
        Received.DueDate = VoucherFixture.JunDate.AddDays(5)
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/21", VoucherFixture.JunDate.AddDays(5), {New Object() {Co.Code("Cash"), -500.0}, New Object() {Hari, 500.0}}, {Received})
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/21", VoucherFixture.JunDate, Hari, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 3.0, 500.0}}, Nothing)
        Assert.Equal(Bill, New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, Bill))

        ' The bill is now 1680, with the receipt's 500 still against it: 1180 pending.
        Dim List As Windows.Forms.ListView = Report("OutStandRepModule", "loadBillWiseStatement", 0, "ONE", 2, "Hari Stores", 3, #6/1/2024#, 4, #6/30/2024#, 5, #6/30/2024#, 6, "Y", 7, "N", 8, "N", 9, "N", 10, "N")
        Assert.Equal("S/21||15-06-2024|1,680.00|1,180.00||15-07-2024|15", Row(List, 0))
        List = Report("OutStandRepModule", "loadBillRefernceDetails", 0, "N", 2, "S/21", 3, "Y")
        Assert.Equal(" |R/21||20-06-2024|20-06-2024||500.00|Voucher R/21", Row(List, 1))
    End Sub

    <Fact>
    Public Sub TheVoucherItemLoaderGivesAnItemsOwnAccountsWithoutAnError()
        AddCapAndHari()
        Dim Printed As New IO.StringWriter, Shown As IO.TextWriter = Console.Out
        Dim Cap As MasterConfig.udtMasterItem
        Console.SetOut(Printed)
        Try
            Cap = Co.Config.LoadItemInfo_Vch(Co.Code("Cap"))
        Finally
            Console.SetOut(Shown)
        End Try
        Assert.Equal("", Printed.ToString())
        Assert.Equal({Co.Code("Sales"), Co.Code("Purchase")}, {Cap.SalesAccName, Cap.PurAccName})
        Assert.Equal("Sales", Cap.SalesAccountName)
        Assert.True(Cap.SpcSalesAcc)
    End Sub

    <Fact>
    Public Sub RegenerationRecomputesItemTaxCostAndApproval()
        ' A purchase type whose prices include tax (B4), its lines saved at those prices without the tax taken out.
        Dim ST As New MasterConfig.udtMasterSalePurchaseType
        ST.Name = "GST Purchase Incl" : ST.AccInfo = 1 : ST.GoodsAcc = Co.Code("Purchase") : ST.TaxType = ECTaxType.GSTTax : ST.Region = STPTTypesRegion_Local : ST.TaxInclu = True
        Assert.Equal("Saved", Co.Config.SetPurchaseTypeMaster(ST, "Admin"))
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/8", #10/15/2024#, Co.Code("Shyam and Sons"), Co.Config.AfterSaveMasterCode,
                                                                                            {New Object() {Co.Code("Shirt"), 10.0, 590.0}, New Object() {Co.Code("Trouser"), 5.0, 1180.0}}, Nothing)
        For I As Integer = 0 To 1
            H.GridInfo(I).CGSTPer = 0 : H.GridInfo(I).SGSTPer = 0 : H.GridInfo(I).CGSTAmt = 0 : H.GridInfo(I).SGSTAmt = 0 : H.GridInfo(I).NetAmt = H.GridInfo(I).Amount
        Next
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0)
        Assert.Equal(1.0, CDbl(MastersFixture.ReadValue("SELECT V40 FROM Tran1 WHERE VchCode = " & Code)))
        ' Approval is on for purchases (2): another user (99) approves them, and an unapproved
        ' voucher may not be posted.
        AppGlobals.GeneralSettings.EnableVoucherApproval = True
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO UserApproval (V1, V3, V4, V5, V8, V9, V10, V20) VALUES (2, 2, 0, -1, 0, 0, 0, 99)")
        Try
            Call New ExternalVoucherUDT().AfterSaveRegenerate(Code, PURCHASE, H)
        Finally
            AppGlobals.GeneralSettings.EnableVoucherApproval = False
        End Try

        ' From 1-Oct-2024 the category charges 9% CGST and 9% SGST, taken out of the price: 5900 / 1.18.
        Dim Rs As ADODB.Recordset = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT V13, V14, V16, V17, V3, V151 FROM Tran2 WHERE TranType = 1 AND SrNo = 1 AND VchCode = " & Code, 1)
        Assert.Equal(9.0, CDbl(Rs.Fields("V13").Value))
        Assert.Equal(9.0, CDbl(Rs.Fields("V14").Value))
        Assert.Equal(450.0, CDbl(Rs.Fields("V16").Value))
        Assert.Equal(450.0, CDbl(Rs.Fields("V17").Value))
        Assert.Equal(5000.0, CDbl(Rs.Fields("V3").Value))
        Assert.Equal(5000.0, CDbl(Rs.Fields("V151").Value))
        ' Awaiting approval (4), so neither its rows nor its header (V40) count as posted.
        Assert.Equal(0L, Count("MasterBinItem WHERE PostApprovalStatus = 1 AND VchCode = " & Code))
        Assert.Equal(2L, Count("GSTSummary WHERE PostApprovalStatus = 0 AND VchCode = " & Code))
        Assert.Equal(1L, Count("Tran1 WHERE ApprovalStatus = 4 AND V40 = 0 AND VchCode = " & Code))
    End Sub

    <Fact>
    Public Sub RegeneratingAJobWorkIssueFillsItsGSTSummaryFromTheItemRates()
        Dim State As New MasterConfig.udtMasterGeneral
        State.Name = "Punjab" : State.PrintName = State.Name : State.MasterType = MasterConfig.eMasterType.State
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(State, "Admin"))
        Dim Punjab As Long = Co.Config.AfterSaveMasterCode
        Dim ST As New MasterConfig.udtMasterSalePurchaseType
        ST.Name = "GST Central Sale" : ST.AccInfo = 1 : ST.GoodsAcc = Co.Code("Sales") : ST.TaxType = ECTaxType.GSTTax : ST.Region = STPTTypesRegion_InterState : ST.TypeTrans = STPTTypeTrans_Others : ST.IGST = 12
        Assert.Equal("Saved", Co.Config.SetSaleTypeMaster(ST, "Admin"))
        ' Issued for job work (mode 3) under an inter-state type to a party in another state, saved without tax on its lines.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, MATERIAL_ISSUE, "JW/1", #10/15/2024#, Co.Code("Ram Traders"), Co.Config.AfterSaveMasterCode,
                                                                                            {New Object() {Co.Code("Shirt"), 10.0, 590.0}, New Object() {Co.Code("Trouser"), 2.0, 1000.0}}, Nothing)
        H.MatIssRecType = 3 : H.udtBillingDetail.StateName = Punjab
        For I As Integer = 0 To 1
            H.GridInfo(I).CGSTPer = 0 : H.GridInfo(I).SGSTPer = 0 : H.GridInfo(I).CGSTAmt = 0 : H.GridInfo(I).SGSTAmt = 0 : H.GridInfo(I).NetAmt = H.GridInfo(I).Amount
        Next
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(H, MATERIAL_ISSUE)
        Assert.Equal(0.0, CDbl(MastersFixture.ReadValue("SELECT SUM(CGSTAmt) FROM GSTSummaryOtherVch WHERE VchCode = " & Code)))

        Call New ExternalVoucherUDT().AfterSaveRegenerate(Code, MATERIAL_ISSUE, H)

        ' 18% IGST on the summary's taxable 5900 and 2000; no CGST or SGST.
        Dim Rs As ADODB.Recordset = AppGlobals.BalanceRecalculator.RunSqlQueryReturn("SELECT IGSTPer, CGSTAmt, SGSTAmt, IGSTAmt, PartyState, ZeroTaxType FROM GSTSummaryOtherVch WHERE VchCode = " & Code & " ORDER BY SrNo", 1)
        Assert.Equal(18.0, CDbl(Rs.Fields("IGSTPer").Value))
        Assert.Equal(1062.0, CDbl(Rs.Fields("IGSTAmt").Value))
        Assert.Equal(0.0, CDbl(Rs.Fields("CGSTAmt").Value))
        Assert.Equal(0.0, CDbl(Rs.Fields("SGSTAmt").Value))
        Assert.Equal(CDbl(H.udtBillingDetail.StateName), CDbl(Rs.Fields("PartyState").Value))
        Assert.Equal(4.0, CDbl(Rs.Fields("ZeroTaxType").Value))
        Rs.MoveNext()
        Assert.Equal(360.0, CDbl(Rs.Fields("IGSTAmt").Value))
    End Sub

    <Fact>
    Public Sub ChangingAnOrderOtherVouchersHaveAdjustedIsRefusedWithTheReason()
        Dim Order As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE_ORDER, "SO/3", VoucherFixture.JunDate, Co.Code("Ram Traders"), Co.Code("GST Sale"),
                                                                                                {New Object() {Co.Code("Shirt"), 5.0, 450.0}, New Object() {Co.Code("Trouser"), 1.0, 800.0}}, Nothing)
        ' A fixed order raises a reference for each line, which a sale (SI/3) made against fixed orders adjusts.
        Order.Rectype = GetVchRectypeID(SALE_ORDER, "Fixed Mode", "").newRectypeID
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(Order, SALE_ORDER)
        Dim Invoice As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "SI/3", VoucherFixture.JunDate.AddDays(2), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 450.0}}, Nothing)
        Invoice.RectypeAdjustID = Order.Rectype
        Call New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE)

        Order.GridInfo(0).MainQty = 6
        Dim Saver As New InventryVoucherUDT
        Dim Refused As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Sub() Saver.SaveInvVoucher(Order, SALE_ORDER, Nothing, Code))
        Assert.StartsWith("References are Adjusted in Vchtype : ", Refused.Message)
        Assert.Contains("Vchno: SI/3  Dated : 17-06-2024 .Can't Allow to Modify.", Refused.Message)
        Assert.Equal(5.0, CDbl(MastersFixture.ReadValue("SELECT V1 FROM Tran2 WHERE TranType = 1 AND SrNo = 1 AND VchCode = " & Code)))
    End Sub

    ' ---- What the stock, order and GST reports read from the saves ----

    <Fact>
    Public Sub OpeningStockInTwoCentresRunsThroughTheStockReports()
        Dim Store As Long = Co.Code("Main Store"), Shop As Long = Co.Code("Shop")
        ' Jacket opens with 6 in Main Store and 4 in Shop at 500, Cap with 3 and 2 at 100.
        For Each I As Object() In {New Object() {"Jacket", 6.0, 4.0, 500.0}, New Object() {"Cap", 3.0, 2.0, 100.0}}
            Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, I(0), I(1) + I(2), I(3))
            Itm.MainOpnBal = (I(1) + I(2)) * I(3)
            ReDim Itm.OpnItm(1)
            Itm.OpnItm(0).MC = Store : Itm.OpnItm(0).MainQty = I(1) : Itm.OpnItm(0).Amt = I(1) * I(3)
            Itm.OpnItm(1).MC = Shop : Itm.OpnItm(1).MainQty = I(2) : Itm.OpnItm(1).Amt = I(2) * I(3)
            Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
            Co.Code(I(0)) = Co.Config.AfterSaveMasterCode
        Next
        Dim Jacket As Long = Co.Code("Jacket")
        ' 5 bought into Main Store, 3 sold from there and 2 from Shop, then 4 moved to Shop.
        VoucherFixture.SaveInv(Co, PURCHASE, "P/7", VoucherFixture.JunDate, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Jacket, 5.0, 500.0}}, Nothing)
        Dim Invoice As Long = VoucherFixture.SaveInv(Co, SALE, "S/7", VoucherFixture.JunDate.AddDays(1), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Jacket, 3.0, 800.0}}, Nothing)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/8", VoucherFixture.JunDate.AddDays(2), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Jacket, 2.0, 800.0}}, Nothing)
        H.MatCent = Shop : H.GridInfo(0).MatCentCode = Shop : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = Shop
        Call New InventryVoucherUDT().SaveInvVoucher(H, SALE)
        VoucherFixture.SaveInv(Co, STOCK_TRANSFER, "ST/7", VoucherFixture.JunDate.AddDays(3), 0, 0, {New Object() {Jacket, 4.0, 500.0}}, Nothing, Shop)

        ' Main Store holds 6 + 5 - 3 - 4 = 4 Jacket, Shop 4 - 2 + 4 = 6; after S/7 Main Store had 8.
        Assert.Equal("8.00", New PrintFuntions().Item_Current_Stock(Invoice, 1))
        Assert.Equal(10.0, New MasterService().GetStk_Balance(Jacket, 0, #6/30/2024#).StkBalance)
        Dim L = Report("InvRepModule", "loadStockStatusColumnar", 0, "ALL", 3, #6/30/2024#, 5, "Name", 6, "Main", "MasterType", "StockStatusColumnar", "Reptype", 0)
        Assert.Equal("Item Detail|Main Unit|Main Store|Shop|Total Stock", Columns(L))
        Assert.Equal("Cap|Pcs|3.00|2.00|5.00", RowOf(L, "Cap"))
        Assert.Equal("Jacket|Pcs|4.00|6.00|10.00", RowOf(L, "Jacket"))
        L = Report("InvRepModule", "loadBalanceOnly", 0, "ALL", 3, "ALL", 6, #6/30/2024#, 9, "Name", 10, "Y", 16, "Closing Bal.", "MasterType", "BalanceOnly", "Reptype", 0)
        Assert.Equal("Cap|5.00|Pcs", RowOf(L, "Cap"))
        Assert.Equal("Jacket|10.00|Pcs", RowOf(L, "Jacket"))
        ' The item ledger opens with the 10 of both centres (5000) and runs to 10.
        L = Report("InvRepModule", "loadItemWise", 0, "Jacket", 1, "ALL", 4, #6/1/2024#, 5, #6/30/2024#, 7, "Y", 10, "Y", "MasterType", "ItemWise", "Reptype", 0)
        Assert.Equal("Opn Bal : 10.00(Pcs) , Amt : 5,000.00 /- ", Runner.Labels("Lbl_Header5").Text)
        Assert.Equal({"15.00", "12.00", "10.00", "14.00", "10.00"}, Rows(L).Select(Function(R) R.Split("|"c).Last()).ToArray())
    End Sub

    <Fact>
    Public Sub OrdersAndChallansStayPendingUntilSalesAreMadeAgainstThem()
        Dim Ram As Long = Co.Code("Ram Traders"), Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        ' A fixed sale order of 5 Shirt and a sales challan of 2 Trouser, each raising its references.
        Dim Order As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE_ORDER, "SO/7", VoucherFixture.JunDate, Ram, Co.Code("GST Sale"), {New Object() {Shirt, 5.0, 450.0}}, Nothing)
        Order.Rectype = GetVchRectypeID(SALE_ORDER, "Fixed Mode", "").newRectypeID
        Call New InventryVoucherUDT().SaveInvVoucher(Order, SALE_ORDER)
        Dim Challan As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, MATERIAL_ISSUE, "SC/7", VoucherFixture.JunDate, Ram, 0, {New Object() {Trouser, 2.0, 800.0}}, Nothing)
        Challan.Rectype = GetVchRectypeID(MATERIAL_ISSUE, "Sales Challan", "").newRectypeID : Challan.MatIssRecType = 13
        Call New InventryVoucherUDT().SaveInvVoucher(Challan, MATERIAL_ISSUE)

        Dim ChallanFilters As Object() = {0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N"}
        Assert.StartsWith("15-06-2024|SC/7|Ram Traders|Trouser|Main Store|2.00|0.00|2.00|Pcs|", Row(Report("ChallanRepModule", "loadSaleChallan", ChallanFilters), 0))
        Dim Orders As New ReportRunner(Count:=40, LabelsOnly:=True)
        Dim OrderFilters As Object() = {0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, #6/1/2024#, 14, #6/30/2024#, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 20, "Y", 21, "Fixed Order"}
        Assert.Equal({"15-06-2024|SO/7|Ram Traders|Shirt|Pcs|5.00|0.00|5.00|450.00|2,250.00"}, Rows(Orders.Run("MixReport", "loadSalesOrder", OrderFilters)))

        ' S/7 made against fixed orders takes the 5 Shirt; S/8 against sales challans the 2 Trouser
        ' (a challan's sale moves no stock again).
        Dim Invoice As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/7", VoucherFixture.JunDate.AddDays(1), Ram, Co.Code("GST Sale"), {New Object() {Shirt, 5.0, 500.0}}, Nothing)
        Invoice.RectypeAdjustID = Order.Rectype
        Call New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE)
        Invoice = VoucherFixture.NewInvVoucher(Co, SALE, "S/8", VoucherFixture.JunDate.AddDays(1), Ram, Co.Code("GST Sale"), {New Object() {Trouser, 2.0, 900.0}}, Nothing)
        Invoice.RectypeAdjustID = Challan.Rectype : Invoice.MatIssRecType = 1
        Call New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE)

        ' No order line is pending; the challan's 2 are adjusted, none pending.
        Assert.Empty(Rows(Orders.Run("MixReport", "loadSalesOrder", OrderFilters)))
        Assert.StartsWith("15-06-2024|SC/7|Ram Traders|Trouser|Main Store|2.00|2.00|0.00|Pcs|", Row(Report("ChallanRepModule", "loadSaleChallan", ChallanFilters), 0))
    End Sub

    <Fact>
    Public Sub ASaleAtTwoRatesReadsRightInTheRegisterTheAnalysisAndTheGstSummary()
        ' Cap is taxed at 5% (2.5% CGST and SGST), Shirt at 12%.
        Dim Tax As New MasterConfig.udtMasterTaxCategory
        Tax.Name = "GST 5%" : Tax.TaxIGST = 5 : Tax.TaxCGST = 2.5 : Tax.TaxSGST = 2.5 : Tax.ZeroTaxType = 4
        Assert.Equal("Saved", Co.Config.SetTaxCategoryMaster(Tax, "Admin"))
        Dim Cap As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Cap", 0, 250)
        Cap.TaxCategory = Co.Config.AfterSaveMasterCode
        Assert.Equal("Saved", Co.Config.SetItemMaster(Cap, "Admin"))
        ' S/9: 2 Shirt at 500 (1000, 60 + 60) and 4 Cap at 250 (1000, 25 + 25): 2170.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/9", VoucherFixture.JunDate, Co.Code("Ram Traders"), Co.Code("GST Sale"),
                                                                                            {New Object() {Co.Code("Shirt"), 2.0, 500.0}, New Object() {Co.Config.AfterSaveMasterCode, 4.0, 250.0}}, Nothing)
        With H.GridInfo(1)
            .CGSTPer = 2.5 : .SGSTPer = 2.5 : .CGSTAmt = 25 : .SGSTAmt = 25 : .NetAmt = 1050
        End With
        Call New InventryVoucherUDT().SaveInvVoucher(H, SALE)

        Dim L = Report("AccRepModule", "loadSaleRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 21, "Y")
        Assert.Equal("Date|Vch No|Party Name|Sales Type|Bill Amount", Columns(L))
        Assert.Equal("15-06-2024|S/9|Ram Traders|GST Sale|2,170.00", Row(L, 0))
        L = Report("SaleAnalysRepModule", "loadPartyWise_ItemWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, #6/1/2024#, 10, #6/30/2024#, 11, "Y", 12, "N", 13, "N", 15, "Item Basic Amount")
        Assert.Equal("Ram Traders|Cap|4.00|Pcs|250.00|1,000.00", Row(L, 0))
        Assert.Equal("|Shirt|2.00|Pcs|500.00|1,000.00", Row(L, 1))
        ' Output GST by voucher date ("V") and by bill date alike.
        For Each Mode As String In {"V", "B"}
            L = Report("MixReport", "loadGSTSummary_old1", 0, #6/1/2024#, 1, #6/30/2024#, 2, "Y", 3, Mode)
            Dim Output As String() = Rows(L).SkipWhile(Function(R) Not R.StartsWith("Output GST")).Take(3).ToArray()
            Assert.Equal("Output GST|2,000.00|0.00|85.00|85.00|170.00", Output(0))
            Assert.Equal({" @ 12% (Local)|1,000.00|0.00|60.00|60.00|120.00", " @ 5% (Local)|1,000.00|0.00|25.00|25.00|50.00"}, Output.Skip(1).OrderBy(Function(R) R).ToArray())
        Next
    End Sub

    <Fact>
    Public Sub ThePrintsUnitTotalsNameTheUnitOfItemsWithAndWithoutOtherUnits()
        ' Cap is saved with no alternate or sub unit; Shirt's alternate unit is Box, its sub unit none.
        Dim Cap As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Cap", 0, 250)
        Cap.AltUnit = 0 : Cap.AltConFact = 0
        Assert.Equal("Saved", Co.Config.SetItemMaster(Cap, "Admin"))
        Co.Code("Cap") = Co.Config.AfterSaveMasterCode
        Dim Sales As New Dictionary(Of String, Long)
        For Each Items As String() In {New String() {"Cap"}, New String() {"Shirt"}, New String() {"Cap", "Shirt"}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/" & String.Join("+", Items), VoucherFixture.JunDate, Co.Code("Ram Traders"), Co.Code("GST Sale"),
                                                                                                Items.Select(Function(I) New Object() {Co.Code(I), 1.0, 300.0}).ToArray(), Nothing)
            ' The lines take the item's units as the importer loads them (LoadItemInfo_Vch).
            For i As Integer = 0 To Items.Length - 1
                Dim Itm As NewMasterService.udtMasterItem = New NewMasterService().LoadItemInfo_Vch(Co.Code(Items(i)))
                H.GridInfo(i).AltUnit = Itm.AltUnit : H.GridInfo(i).SubUnit = Itm.SubUnit
            Next
            Sales(String.Join("+", Items)) = New InventryVoucherUDT().SaveInvVoucher(H, SALE)
        Next
        Dim P As New PrintFuntions
        ' A unit-less item's other units are its main unit; Shirt's sub unit is its alternate.
        Assert.Equal({"Pcs", "Pcs", "Pcs", "Pcs"}, {P.Alt_Unit_Total(Sales("Cap"), 1), P.Sub_Unit_Total(Sales("Cap"), 1), P.Unit_Total_Alt(Sales("Cap"), 1), P.Unit_Total_Sub(Sales("Cap"), 1)})
        Assert.Equal({"Box", "Box", "Box", "Box"}, {P.Alt_Unit_Total(Sales("Shirt"), 1), P.Sub_Unit_Total(Sales("Shirt"), 1), P.Unit_Total_Alt(Sales("Shirt"), 1), P.Unit_Total_Sub(Sales("Shirt"), 1)})
        ' Two lines in different units total under "Unit".
        Assert.Equal({"Unit", "Unit"}, {P.Alt_Unit_Total(Sales("Cap+Shirt"), 2), P.Unit_Total_Sub(Sales("Cap+Shirt"), 2)})
    End Sub

    <Fact>
    Public Sub GatePassesOutAgainstASaleLeaveTheRestPendingAndTheSaleAsItIs()
        Dim Ram As Long = Co.Code("Ram Traders"), Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        ' S/9 (15-Jun) raises gate pass references for its 5 Shirt (3000) and 2 Trouser (2000);
        ' GPO/1 (16-Jun) takes 3 Shirt out against them, GPO/2 (17-Jun) 4 Shirt, of which 2 are pending.
        ' The Shirt are Blue (the company's one parameter, Colour, which its parameter screen sets).
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (-1, 1, 'Colour')")
        Dim Invoice As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/9", VoucherFixture.JunDate, Ram, Co.Code("GST Sale"),
                                                                                                  {New Object() {Shirt, 5.0, 600.0}, New Object() {Trouser, 2.0, 1000.0}}, Nothing)
        Invoice.Rectype = InventryVoucherUDT.GatePassRecType
        Invoice.GridInfo(0).udtVchItemMCBinRef(0).udtItmParameterRef = {New NewMasterService.udtItmParameterDetails With {.Para1 = "Blue", .MainQty = -5}}
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE)
        For Each G As Object() In {New Object() {"GPO/1", 1, 3.0}, New Object() {"GPO/2", 2, 4.0}}
            Dim GatePass As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, GATE_PASS_OUT, G(0), VoucherFixture.JunDate.AddDays(G(1)), Ram, 0, {New Object() {Shirt, G(2), 600.0}}, Nothing)
            GatePass.RectypeAdjustID = InventryVoucherUDT.GatePassRecType
            Call New InventryVoucherUDT().SaveInvVoucher(GatePass, GATE_PASS_OUT)
        Next

        ' Once adjusted, S/9 is refused (6 Shirt) and stays as it was.
        Invoice.GridInfo(0).MainQty = 6
        Dim Saver As New InventryVoucherUDT
        Dim Refused As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Sub() Saver.SaveInvVoucher(Invoice, SALE, Nothing, Code))
        Assert.Equal("References are Adjusted in Vchtype :   Vchno: GPO/1  Dated : 16-06-2024 .Can't Allow to Modify. ", Refused.Message)

        ' Shirt: 5 out on the sale, 3 + 2 adjusted (1800 + 1200), none pending; Trouser's 2 pending.
        Dim L = Report("AdvInvRepModule", "loadGatePassStatement", 0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal({"15-06-2024|S/9|Ram Traders|Shirt|Main Store|Blue|5.00|5.00|0.00|Pcs|600|3,000.00||||",
                      "||||||||||||16-06-2024|GPO/1/|3.00|1,800.00", "||||||||||||17-06-2024|GPO/2/|2.00|1,200.00",
                      "15-06-2024|S/9|Ram Traders|Trouser|Main Store||2.00|0.00|2.00|Pcs|1000|2,000.00||||"}, Rows(L))
        Assert.Equal("7.00|5.00|2.00", String.Join("|", Runner.Footer.Skip(6).Take(3)))
    End Sub
End Class

''' <summary>
''' Reports on the company the library example makes (CompanyFixture.MakeWorking), read for the
''' figures of the master they are filtered by, their store and their as-on date.
''' </summary>
Public Class WorkingCompanyReportTests
    Implements IDisposable

    Private ReadOnly Fx As New CompanyFixture
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
        Fx.Dispose()
    End Sub

    <Fact>
    Public Sub TheCompanysAmountsKeepTheirPaise()
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Assert.Equal("Saved", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116, .OpnBal = 1234.5, .OpnBalDRCR = 1}, "Admin"))
        Assert.Equal("Saved", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Shyam and Sons", .PrintName = "Shyam and Sons", .UnderGrp = 117, .OpnBal = 700, .OpnBalDRCR = 2}, "Admin"))
        AppGlobals.ReportBranchName = "ALL"
        Dim R As New ReportRunner
        Dim L As Windows.Forms.ListView = R.Run("MasterListModule", "LoadAccountListMaster", 1, "ALL", 4, "N")
        Assert.Equal({"Ram Traders||Sundry Debtors|1,234.50|", "Shyam and Sons||Sundry Creditors||700.00"}, {RowOf(L, "Ram Traders"), RowOf(L, "Shyam and Sons")})
        R.Run("AccRepModule", "OnePartyAccountLedger", 2, "Ram Traders", 3, #4/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal("Closing Amt. : 1,234.50 Dr.", R.Labels("Lbl_Footer4").Text)
    End Sub

    <Fact>
    Public Sub RegistersWithItemLinesListTheItemsOnly()
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Dim Save = Sub(Name As String, Ack As String)
                       Assert.Equal("Saved", Ack)
                       Co.Code(Name) = Co.Config.AfterSaveMasterCode
                   End Sub
        Save("Pcs", Co.Config.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
        Save("Stationery", Co.Config.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Stationery", .PrimaryGrp = True}, "Admin"))
        For Each I As String() In {New String() {"Pen", "GST 12%"}, New String() {"Ink", "GST 5%"}}
            Save(I(0), Co.Config.SetItemMaster(New MasterConfig.udtMasterItem With {.Name = I(0), .PrintName = I(0), .UnderGrp = Co.Code("Stationery"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code(I(1)), .MaintainStk = True}, "Admin"))
        Next
        Save("Asha Buyers", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Asha Buyers", .PrintName = "Asha Buyers", .UnderGrp = 116}, "Admin"))
        Save("Gita Mills", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Gita Mills", .PrintName = "Gita Mills", .UnderGrp = 117}, "Admin"))
        ' Each voucher has a Pen line at 12% and an Ink line at 5%, and posts Sales or Purchases,
        ' CGST and SGST for each line (the party in Mastercode2), which are no item lines.
        ' P/1: 10 x 100 = 1000 + 120, 20 x 50 = 1000 + 50: 2170; S/1: 2 x 150 = 300 + 36, 4 x 80 = 320 + 16: 672;
        ' SR/1: 1 x 150 = 150 + 18, 2 x 80 = 160 + 8: 336; PR/1: 2 x 100 = 200 + 24, 4 x 50 = 200 + 10: 434.
        For Each V As Object() In {New Object() {PURCHASE, "P/1", #5/5/2024#, "Gita Mills", "Local Purchase", 10.0, 20.0, 100.0, 50.0},
                                   New Object() {SALE, "S/1", #5/10/2024#, "Asha Buyers", "Local Sale", 2.0, 4.0, 150.0, 80.0},
                                   New Object() {SALE_RETURN, "SR/1", #5/20/2024#, "Asha Buyers", "Local Sale", 1.0, 2.0, 150.0, 80.0},
                                   New Object() {PURCHASE_RETURN, "PR/1", #5/22/2024#, "Gita Mills", "Local Purchase", 2.0, 4.0, 100.0, 50.0}}
            VoucherFixture.SaveInv(Co, V(0), V(1), V(2), Co.Code(V(3)), Co.Code(V(4)), {New Object() {Co.Code("Pen"), V(5), V(7)}, New Object() {Co.Code("Ink"), V(6), V(8)}}, Nothing)
        Next
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.ReportBranchName = "ALL"
        Dim R As New ReportRunner
        ' Two item rows a voucher; the footer sums the bill, the quantities and the rates (the sale
        ' register shows no store or type with these options).
        For Each E As String() In {New String() {"AccRepModule", "loadSaleRegister2", "10-05-2024||S/1|Asha Buyers|672.00|Pen|2.00|150.00", "|||||Ink|4.00|80.00", "||||672.00||6.00|230.00"},
                                   New String() {"AccRepModule", "loadPurchaseRegister2", "05-05-2024|P/1|Gita Mills|Local Purchase|2,170.00|Pen|Main Store|10.00|100.00", "|||||Ink|Main Store|20.00|50.00", "||||2,170.00|||30.00|150.00"},
                                   New String() {"AccRepModule", "loadSalesReturnRegister", "20-05-2024|SR/1|Asha Buyers|Local Sale|336.00|Pen|Main Store|1.00|150.00", "|||||Ink|Main Store|2.00|80.00", "||||336.00|||3.00|230.00"},
                                   New String() {"AccRepModule", "loadPurchaseReturnRegister", "22-05-2024|PR/1|Gita Mills|Local Purchase|434.00|Pen|Main Store|2.00|100.00", "|||||Ink|Main Store|4.00|50.00", "||||434.00|||6.00|150.00"},
                                   New String() {"MixReport", "loadPurchaseReturnRegister2", "22-05-2024|PR/1|Gita Mills|Local Purchase|434.00|Pen|Main Store|2.00|100.00", "|||||Ink|Main Store|4.00|50.00", "||||434.00|||6.00|150.00"}}
            Dim L As Windows.Forms.ListView = R.Run(E(0), E(1), 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 12, "Y", 17, "N")
            Assert.Equal({E(2), E(3)}, Rows(L))
            Assert.Equal(E(4), String.Join("|", R.Footer.Take(L.Columns.Count)))
        Next
        ' With the posting accounts, a return's first item row holds its accounts and amounts, signed
        ' as the registers show them: SR/1 posts -310 to Sales and -26 of tax, PR/1 400 and 34.
        For Each E As String() In {New String() {"loadSalesReturnRegister", "20-05-2024|SR/1|Asha Buyers|Local Sale|336.00|Pen|Main Store|1.00|150.00|Sales|310.00|CGST|26.00", "||||336.00|||3.00|230.00||310.00||26.00"},
                                   New String() {"loadPurchaseReturnRegister", "22-05-2024|PR/1|Gita Mills|Local Purchase|434.00|Pen|Main Store|2.00|100.00|Purchases|400.00|CGST|34.00", "||||434.00|||6.00|150.00||400.00||34.00"}}
            Dim L As Windows.Forms.ListView = R.Run("AccRepModule", E(0), 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 12, "Y", 13, "Y", 17, "N")
            Assert.Equal(E(1), Row(L, 0))
            Assert.Equal(E(2), String.Join("|", R.Footer.Take(L.Columns.Count)))
        Next
        ' Returns of freight alone (SR/2 40, PR/2 60) have no GST summary: no tax, Other Amt the bill.
        Save("Freight", Co.Config.SetBillSundryMaster(New MasterConfig.udtMasterBillSundry With {.Name = "Freight", .PrintName = "Freight", .SubTotalHeading = "Total", .SaleSpcAccHere = True, .SaleAccHeadPost = Co.Code("Sales"), .PurSpcAccHere = True, .PurAccHeadPost = Co.Code("Purchases")}, "Admin"))
        VoucherFixture.SaveInv(Co, SALE_RETURN, "SR/2", #5/25/2024#, Co.Code("Asha Buyers"), Co.Code("Local Sale"), {}, {New Object() {Co.Code("Freight"), 40.0}})
        VoucherFixture.SaveInv(Co, PURCHASE_RETURN, "PR/2", #5/26/2024#, Co.Code("Gita Mills"), Co.Code("Local Purchase"), {}, {New Object() {Co.Code("Freight"), 60.0}})
        For Each E As String() In {New String() {"loadSalesReturnRegister", "25-05-2024|SR/2|Asha Buyers|Local Sale|40.00|0.00|0.00|0.00|0.00|40.00"},
                                   New String() {"loadPurchaseReturnRegister", "26-05-2024|PR/2|Gita Mills|Local Purchase|60.00|0.00|0.00|0.00|0.00|60.00"}}
            Assert.Equal(E(1), Row(R.Run("AccRepModule", E(0), 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 11, "Y", 17, "N"), 1))
        Next
        ' Cancelled (by the voucher screen, which is outside this project), P/1, SR/1 and PR/1 show in
        ' item mode as one Cancelled row each and add nothing to the totals.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET Cancelled = 1 WHERE VchNo IN ('P/1', 'SR/1', 'PR/1')")
        For Each E As String() In {New String() {"loadPurchaseRegister2", "05-05-2024|P/1"}, New String() {"loadSalesReturnRegister", "20-05-2024|SR/1"}, New String() {"loadPurchaseReturnRegister", "22-05-2024|PR/1"}}
            Dim L As Windows.Forms.ListView = R.Run("AccRepModule", E(0), 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 12, "Y", 17, "Y")
            Assert.Equal({E(1) & "|Cancelled||||||"}, Rows(L))
            Assert.Equal("||||||||", String.Join("|", R.Footer.Take(L.Columns.Count)))
        Next
    End Sub

    ''' <summary>
    ''' The masters of RegistersWithItemLinesListTheItemsOnly and, in May 2024, purchase P/1 (10 Pen at
    ''' 100, 20 Ink at 50: 2000 + 170 GST = 2170) and sales S/1 (2 Pen at 150, 4 Ink at 80: 620 + 52 =
    ''' 672) and S/2 (1 Pen, 1 Ink: 230 + 22 = 252), each with two item lines.
    ''' </summary>
    Private Function TwoLineBills() As MastersFixture.MastersCompany
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Dim Save = Sub(Name As String, Ack As String)
                       Assert.Equal("Saved", Ack)
                       Co.Code(Name) = Co.Config.AfterSaveMasterCode
                   End Sub
        Save("Pcs", Co.Config.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
        Save("Stationery", Co.Config.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Stationery", .PrimaryGrp = True}, "Admin"))
        For Each I As String() In {New String() {"Pen", "GST 12%"}, New String() {"Ink", "GST 5%"}}
            Save(I(0), Co.Config.SetItemMaster(New MasterConfig.udtMasterItem With {.Name = I(0), .PrintName = I(0), .UnderGrp = Co.Code("Stationery"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code(I(1)), .MaintainStk = True}, "Admin"))
        Next
        Save("Asha Buyers", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Asha Buyers", .PrintName = "Asha Buyers", .UnderGrp = 116}, "Admin"))
        Save("Gita Mills", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Gita Mills", .PrintName = "Gita Mills", .UnderGrp = 117}, "Admin"))
        For Each V As Object() In {New Object() {PURCHASE, "P/1", #5/5/2024#, "Gita Mills", "Local Purchase", 10.0, 20.0, 100.0, 50.0},
                                   New Object() {SALE, "S/1", #5/10/2024#, "Asha Buyers", "Local Sale", 2.0, 4.0, 150.0, 80.0},
                                   New Object() {SALE, "S/2", #5/12/2024#, "Asha Buyers", "Local Sale", 1.0, 1.0, 150.0, 80.0}}
            Co.Code(V(1)) = VoucherFixture.SaveInv(Co, V(0), V(1), V(2), Co.Code(V(3)), Co.Code(V(4)), {New Object() {Co.Code("Pen"), V(5), V(7)}, New Object() {Co.Code("Ink"), V(6), V(8)}}, Nothing)
        Next
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.ReportBranchName = "ALL"
        Return Co
    End Function

    <Fact>
    Public Sub RegistersRepeatingTheBillOnEveryItemLineCountItOnce()
        Dim Co As MastersFixture.MastersCompany = TwoLineBills()
        ' Cess and additional cess on, and P/1's optional fields (the last one "Truck 7"), which the
        ' company and voucher screens outside this project write.
        DatabaseHandles.CompanyConnection.Execute("UPDATE CompanyInfo SET EnableCess = 1, EnableACess = 1")
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op20) VALUES (" & Co.Code("P/1") & ", 'Truck 7')")
        AppGlobals.LoadCompanySettings()
        Dim R As New ReportRunner
        ' The sales and GST ledgers of S/1 (620, 52) and S/2 (230, 22), once a bill.
        Dim L As Windows.Forms.ListView = R.Run("AccRepModule", "loadSaleRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 12, "Y", 13, "Y", 16, "Y")
        Assert.Equal("10-05-2024|S/1|Asha Buyers|672.00|Ink|4.00|80.00|Sales|620.00|SGST|52.00", Row(L, 1))
        Assert.Equal("|||924.00||8.00|||850.00||74.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
        ' The other sale register, with its GST columns too: each bill's GST once as well.
        L = R.Run("AccRepModule", "loadSaleRegister2", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 11, "Y", 12, "Y", 13, "Y", 16, "Y")
        Assert.Equal("||||924.00||8.00|460.00|850.00|0.00|37.00|37.00|0.00|0.00|0.00||850.00||74.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
        ' Every column at once (GST no., mobile, items, GST with cess, ledgers and, in the register
        ' that gives them columns, the twenty optional fields of all series): P/1's purchase and GST
        ' ledgers (2000, 170) once.
        For Each P As String In {"loadPurchaseRegister", "loadPurchaseRegister69"}
            L = R.Run("AccRepModule", P, 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "Y", 14, If(P = "loadPurchaseRegister", "Y", "N"), 16, "Y")
            Assert.StartsWith("Date|Vch No|Party Name|GST No.|Mobile No.|Purchase Type|Bill Amount|Item Name|Material Centre|Qty|Rate|Taxable Amount|IGST Amt|CGST Amt|SGST Amt|Cess Amt|Acess Amt|Other Amt|Purchase Acc.|Purchase Amt.|Tax Acc.|Tax Amt.", Columns(L))
            Assert.StartsWith("05-05-2024|P/1|Gita Mills|||Local Purchase|2,170.00|Ink|Main Store|20.00|50.00|2,000.00|0.00|85.00|85.00|0.00|0.00|0.00|Purchases|2,000.00|SGST|170.00", Row(L, 1))
            Assert.StartsWith("||||||2,170.00|||30.00|150.00|2,000.00|0.00|85.00|85.00|0.00|0.00|0.00||2,000.00||170.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
            If P = "loadPurchaseRegister" Then Assert.EndsWith("|170.00" & New String("|"c, 20) & "Truck 7", Row(L, 1))
        Next
    End Sub

    <Fact>
    Public Sub ACancelledBillListsNoItemsAndAddsNothingToTheTotals()
        Dim Co As MastersFixture.MastersCompany = TwoLineBills()
        ' S/2 cancelled; nothing in this project cancels a voucher.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET Cancelled = 1 WHERE VchCode = " & Co.Code("S/2"))
        Dim R As New ReportRunner
        Dim L As Windows.Forms.ListView = R.Run("AccRepModule", "loadSaleRegister2", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name", 12, "Y", 17, "Y")
        Assert.Equal({"10-05-2024||S/1|Asha Buyers|672.00|Pen|2.00|150.00", "|||||Ink|4.00|80.00", "12-05-2024||S/2|Cancelled||||"}, Rows(L))
        Assert.Equal("||||672.00||6.00|230.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub ReportsKeepToTheTypeTheStoreAndTheAsOnDateTheyAreGiven()
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Dim Save = Sub(Name As String, Ack As String)
                       Assert.Equal("Saved", Ack)
                       Co.Code(Name) = Co.Config.AfterSaveMasterCode
                   End Sub
        For Each U As String In {"Pcs", "Box"}
            Save(U, Co.Config.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = U, .PrintName = U}, "Admin"))
        Next
        Save("Garments", Co.Config.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Garments", .PrimaryGrp = True}, "Admin"))
        Save("Shirt", Co.Config.SetItemMaster(MastersFixture.GarmentItem(Co, "Shirt", 0, 200), "Admin"))
        Save("Shop", Co.Config.SetMCMaster(New MasterConfig.udtMasterMC With {.Name = "Shop", .PrintName = "Shop", .Group = Co.Code("General"), .ReflectBSheet = True}, "Admin"))
        ' Ram Traders owes bill by bill at 30 days; Shyam and Sons is owed.
        Save("Ram Traders", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116, .BillByBill = True, .CreditDaySale = 30}, "Admin"))
        Save("Shyam and Sons", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Shyam and Sons", .PrintName = "Shyam and Sons", .UnderGrp = 117}, "Admin"))
        Dim Shirt As Long = Co.Code("Shirt"), Ram As Long = Co.Code("Ram Traders"), Shyam As Long = Co.Code("Shyam and Sons")

        ' P/1 (1-May, Local Purchase): 10 Shirt at 100 into Main Store, 1120 with 12% GST; P/2
        ' (5-Jul, Central Purchase): 5 at 120 into Shop, 672. Sales to Ram at 200: S/1 (15-May, 2,
        ' 448, due 14-Jun), S/2 (15-Jun, 3, 672, due 15-Jul), S/3 (15-Jul, 1, 224).
        VoucherFixture.SaveInv(Co, PURCHASE, "P/1", #5/1/2024#, Shyam, Co.Code("Local Purchase"), {New Object() {Shirt, 10.0, 100.0}}, Nothing)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #7/5/2024#, Shyam, Co.Code("Central Purchase"), {New Object() {Shirt, 5.0, 120.0}}, Nothing)
        H.MatCent = Co.Code("Shop") : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE)
        For Each S As Object() In {New Object() {"S/1", #5/15/2024#, 2.0}, New Object() {"S/2", #6/15/2024#, 3.0}, New Object() {"S/3", #7/15/2024#, 1.0}}
            VoucherFixture.SaveInv(Co, SALE, S(0), S(1), Ram, Co.Code("Local Sale"), {New Object() {Shirt, S(2), 200.0}}, Nothing)
        Next

        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.ReportBranchName = "ALL"
        Dim R As New ReportRunner
        ' The types' region (V6): local or inter-state.
        Assert.Equal({"Central Sale|Inter-State", "Local Sale|Local"}, Rows(R.Run("MasterListModule", "LoadSaleTypeMaster")))
        Assert.Equal({"Central Purchase|Inter-State", "Local Purchase|Local"}, Rows(R.Run("MasterListModule", "LoadPurchaseTypeMaster")))
        ' The purchases of one purchase type.
        Assert.Equal({"01-05-2024|P/1|Shyam and Sons|Local Purchase|1,120.00"}, Rows(R.Run("AccRepModule", "loadPurchaseRegister", 0, "ALL", 3, "ONE", 4, "Local Purchase", 5, "--All Series--", 6, #4/1/2024#, 7, #7/31/2024#, 8, "Name")))
        ' As on 30-Jun Ram owes S/1 and S/2 (1120) and Shyam is owed P/1 (1120).
        Assert.Equal({"Ram Traders|1,120.00"}, Rows(R.Run("OutStandRepModule", "LoadAmountReceivables", 0, "ALL", 3, #6/30/2024#, 4, "name", 5, "N", 6, "N", 9, "N")))
        Assert.Equal({"Shyam and Sons|1,120.00"}, Rows(R.Run("OutStandRepModule", "LoadAmountPayable", 0, "ALL", 3, #6/30/2024#, 4, "name", 5, "N", 6, "N", 9, "N")))
        ' Bills of April to July as on 30-Jun: 1344 billed, 1120 pending, S/1's 448 over due and
        ' S/2's 672 not yet due.
        Assert.Equal({"Ram Traders|1,344.00|1,120.00|448.00|672.00"}, Rows(R.Run("OutStandRepModule", "LoadBillsReceivableSummary", 0, "ONE", 2, "Ram Traders", 3, #4/1/2024#, 4, #7/31/2024#, 5, #6/30/2024#, 6, "name", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N", 12, "N")))
        ' Main Store's purchases: P/1's 10 at 100.
        Assert.StartsWith("Shirt|Pcs|0.00|0.00|0.00|10.00|100.00|1,000.00|", Row(R.Run("InvRepModule", "loadStockStatusDetailes", 0, "ALL", 3, "ONE", 5, "Main Store", 6, #4/1/2024#, 7, #7/31/2024#, 8, "Name", 9, "ALL", 10, "Y", 11, "Y", 16, "Main", "NewMasterType", "StockStatusDetailed"), 0))
    End Sub

    <Fact>
    Public Sub TheSeriesGiveTheQualityCheckStatusAndTheGatePassOutItsTypeName()
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Dim Save = Sub(Name As String, Ack As String)
                       Assert.Equal("Saved", Ack)
                       Co.Code(Name) = Co.Config.AfterSaveMasterCode
                   End Sub
        Save("Pcs", Co.Config.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
        Save("Hardware", Co.Config.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Hardware", .PrimaryGrp = True}, "Admin"))
        Save("Nut", Co.Config.SetItemMaster(New MasterConfig.udtMasterItem With {.Name = "Nut", .PrintName = "Nut", .UnderGrp = Co.Code("Hardware"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code("GST 12%"), .MaintainStk = True}, "Admin"))
        Save("Ram Traders", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116}, "Admin"))
        Save("Shyam and Sons", Co.Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Shyam and Sons", .PrintName = "Shyam and Sons", .UnderGrp = 117}, "Admin"))
        Dim Nut As Long = Co.Code("Nut"), Ram As Long = Co.Code("Ram Traders")
        ' A second purchase series, Checked, whose configuration asks for a quality check (B87), as the series screen saves it.
        DatabaseHandles.Connection2.Execute("INSERT INTO Master1 (Code, MasterType, Name, V1) VALUES (4102, 21, 'Checked', 2)")
        DatabaseHandles.Connection2.Execute("INSERT INTO SeriesConfig (Code, B87) VALUES (4102, -1)")
        ' P/1 (10-Jun) in the example's series Main, which asks for none; P/2 (11-Jun) in Checked, not yet checked.
        For Each P As Object() In {New Object() {"P/1", #6/10/2024#, 4002}, New Object() {"P/2", #6/11/2024#, 4102}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, P(0), P(1), Co.Code("Shyam and Sons"), Co.Code("Local Purchase"), {New Object() {Nut, 10.0, 5.0}}, Nothing)
            H.SeriesCode = P(2)
            Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE)
        Next
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Dim L = New ReportRunner().Run("AdvInvRepModule", "LoadQualityCheckStatus", 0, "--All Series--", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 4, "Name", 5, "N", 6, "N", 7, "N", 8, "Purchase")
        Assert.Equal({"10-06-2024|Main|P/1|Shyam and Sons|Not Required", "11-06-2024|Checked|P/2|Shyam and Sons|Pending"}, Rows(L))

        ' S/1 (15-Jun, series Main) raises gate pass references for its 5 Nut, which GPO/1 (16-Jun,
        ' the gate pass out's series Main) takes out; S/1 changed to 6 Nut is refused, naming GPO/1's type.
        Dim Invoice As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/1", #6/15/2024#, Ram, Co.Code("Local Sale"), {New Object() {Nut, 5.0, 8.0}}, Nothing)
        Invoice.SeriesCode = 4000 + SALE : Invoice.Rectype = InventryVoucherUDT.GatePassRecType
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE)
        Dim GatePass As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, GATE_PASS_OUT, "GPO/1", #6/16/2024#, Ram, 0, {New Object() {Nut, 5.0, 8.0}}, Nothing)
        GatePass.SeriesCode = 4000 + GATE_PASS_OUT : GatePass.RectypeAdjustID = InventryVoucherUDT.GatePassRecType
        Call New InventryVoucherUDT().SaveInvVoucher(GatePass, GATE_PASS_OUT)
        Invoice.GridInfo(0).MainQty = 6
        Dim Refused As InvalidOperationException = Assert.Throws(Of InvalidOperationException)(Sub() Call New InventryVoucherUDT().SaveInvVoucher(Invoice, SALE, Nothing, Code))
        Assert.Equal("References are Adjusted in Vchtype : Gate Pass Out  Vchno: GPO/1  Dated : 16-06-2024 .Can't Allow to Modify. ", Refused.Message)
    End Sub
End Class

Public Class VoucherCurrencyRateTests
    Implements IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVoucherMasters()

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub

    <Fact>
    Public Sub AVoucherInAForeignCurrencyKeepsTheFractionOfItsRate()
        Dim V As New AccountingVoucherUDT.udtAccountingVch
        V.VchType = PAYMENT : V.VchNo = "PY/5" : V.VchDate = VoucherFixture.JunDate : V.PDCDate = V.VchDate : V.CurrencyRate = 83.25 : V.VchAmt = 100
        V.UdtTranBodyDetails = {New AccountingVoucherUDT.udtPaymentGrid With {.SrNo = 1, .Mastercode1 = Co.Code("Shyam and Sons"), .DebitAmt = 100},
                                New AccountingVoucherUDT.udtPaymentGrid With {.SrNo = 2, .Mastercode1 = Co.Code("Bank"), .CreditAmt = 100}}
        Dim Code As Long = New AccountingVoucherUDT().SetAccvchDetails(V, PAYMENT, "Admin", #4/1/2024#, Date.MinValue)
        ' tran1.V24, where the multi-currency ledger reads the rate its amounts are converted at.
        Assert.Equal(83.25, CDbl(MastersFixture.ReadValue("SELECT V24 FROM Tran1 WHERE VchCode = " & Code)))
    End Sub
End Class
