Imports GALRAZO

''' <summary>
''' The MRP, parameter, quotation, search and other reports of MixReport3 and MixReports,
''' run as a report window runs them, on VoucherFixture's company with its June 2024 vouchers,
''' plus the company record (books from 1-Apr-2024, Rs. with two decimals) and the company's two
''' item parameters (Colour, Size; Configuration2 and ParameterConfig, kept by the settings
''' screens). The rows the voucher screens outside this project keep beside a voucher are
''' inserted: the MRP lines (ItemMRPWiseDetails) of P/1 (Shirt 20 at MRP 799 costing 9000,
''' Trouser 10 at MRP 1499 costing 8000), S/1 (Shirt 5 and Trouser 2 out, costing 2250 and
''' 1600) and MR/1 (Shirt 3 at MRP 899 costing 1350); the parameter lines (ItemParameterDetails)
''' of P/1 (Shirt Red/M 12 and Blue/L 8, lots L-1 and L-2, barcodes BC-RM and BC-BL), S/1
''' (Shirt Red/M 3 and Blue/L 1 out, the latter under barcode BC-ZZ) and MR/1 (Shirt Red/L 1 and
''' Blue/M 2, lot L-3), each worth its quantity at 450. Further below: batch B-1, an opening bank
''' deposit, quotations and an indent with what cleared them, bin Rack A, a pending stock
''' transfer, job J-1, a reverse-charge journal, two July vouchers in series of their own, a
''' contact and a September production.
''' </summary>
Public Class MrpAndParameterCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        Dim Rs As New ADODB.Recordset
        Rs.Open("SELECT COUNT(*) FROM Configuration2", DatabaseHandles.Connection2)
        If Rs.Fields(0).Value = 0 Then Call New CreateCompDB().InsertDefaultMaster_Configuration2()
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V25 = 2 WHERE MasterCode = 6 AND MasterType = 6")
        For Each Grp As Long In {-1, Co.Code("Garments")}
            DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (" & Grp & ", 2, 'Colour', 'Size')")
        Next
        AppGlobals.LoadCompanySettings()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        ' Both items kept MRP-wise, Shirt with parameters too, as the item master screen saves them.
        For Each I As Object() In {New Object() {"Shirt", 10.0, 450.0, True}, New Object() {"Trouser", 5.5, 800.0, False}}
            Dim Itm As New MasterConfig.udtMasterItem
            Itm.MasterCode = Co.Code(I(0)) : Itm.Name = I(0) : Itm.PrintName = I(0) : Itm.UnderGrp = Co.Code("Garments")
            Itm.MainUnit = Co.Code("Pcs") : Itm.AltUnit = Co.Code("Box") : Itm.AltConFact = 10
            Itm.MainOpnStkValue = I(1) : Itm.MainSalePrice = I(2) : Itm.TaxCategory = Co.Code("GST 12%")
            Itm.HSNCodeGST = "6205" : Itm.MaintainStk = True : Itm.MRPWise = True : Itm.ParameterDet = I(3)
            Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Next
        Mrp("P/1", Shirt, 20, 799, 9000) : Mrp("P/1", Trouser, 10, 1499, 8000)
        Mrp("S/1", Shirt, -5, 799, -2250) : Mrp("S/1", Trouser, -2, 1499, -1600)
        Mrp("MR/1", Shirt, 3, 899, 1350)
        Para("P/1", Shirt, "Red", "M", 12, 450, "L-1", "BC-RM")
        Para("P/1", Shirt, "Blue", "L", 8, 450, "L-2", "BC-BL")
        Para("S/1", Shirt, "Red", "M", -3, 450, "L-1", "BC-RM")
        Para("S/1", Shirt, "Blue", "L", -1, 450, "L-2", "BC-ZZ")
        Para("MR/1", Shirt, "Red", "L", 1, 450, "L-3", "BC-RL")
        Para("MR/1", Shirt, "Blue", "M", 2, 450, "L-3", "BC-BM")
        ' Batch B-1 of Shirt on P/1, as the voucher screen keeps it.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3) VALUES (?, ?, 'P/1', ?, 'B-1', ?, ?, 1, 1, 20, 450, 9000)",
            New Object() {Co.Code("P/1"), PURCHASE, #6/15/2024#, Co.Code("Main Store"), Shirt})
        ' An opening deposit of 2500 in Bank from Ram Traders, cleared on 3-Jun-2024 (the bank
        ' reconciliation screen keeps these).
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BankRCOpn (SrNo, MasterCode1, MasterCode2, V1, Type, Narration, Vchno, EntryDate, ClearDate, InstType, InstNo, Status) VALUES (1, ?, ?, 2500, 0, 'Cheque deposit', 'OB/1', ?, ?, '3', '000123', -1)",
            New Object() {Co.Code("Bank"), Co.Code("Ram Traders"), #6/2/2024#, #6/3/2024#})
        ' Quotations and an indent, saved as the voucher screen saves them: on 10-Jun purchase
        ' quotation PQ/1 from Shyam and Sons for 10 Shirt at 450 and sale quotation SQ/1 to Ram
        ' Traders for 8 Shirt at 600; on 11-Jun indent IN/1 of Shop for 6 Shirt.
        Dim Q As Object() = {New Object() {Shirt, 10.0, 450.0}}
        Co.Code("PQ/1") = VoucherFixture.SaveInv(Co, PURCHASE_QUOTATION, "PQ/1", #6/10/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), Q, Nothing)
        Co.Code("SQ/1") = VoucherFixture.SaveInv(Co, SALE_QUOTATION, "SQ/1", #6/10/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Shirt, 8.0, 600.0}}, Nothing)
        Co.Code("IN/1") = VoucherFixture.SaveInv(Co, INDENT, "IN/1", #6/11/2024#, 0, 0, {New Object() {Shirt, 6.0, 450.0}}, Nothing)
        ' Their lines (method 1) in VchItemRef, as the voucher screen keeps them, Red/M, and what
        ' cleared them (method 2): P/1 4 of PQ/1, S/1 5 of SQ/1, PO/1 6 of IN/1.
        Ref(5, 16, 1, "PQ/1", PURCHASE_QUOTATION, Co.Code("Shyam and Sons"), 10, 4500)
        Ref(5, 16, 2, "P/1", PURCHASE, Co.Code("Shyam and Sons"), -4, -1800)
        Ref(6, 1, 1, "SQ/1", SALE_QUOTATION, Co.Code("Ram Traders"), 8, 4800)
        Ref(6, 1, 2, "S/1", SALE, Co.Code("Ram Traders"), -5, -3000)
        Ref(7, 10, 1, "IN/1", INDENT, Co.Code("Shop"), 6, 2700)
        Ref(7, 10, 2, "PO/1", PURCHASE_ORDER, Co.Code("Shop"), -6, -2700)
        ' Bin Rack A, where the voucher screen put every stock line.
        Dim Bin As New MasterConfig.udtMasterGeneral
        Bin.Name = "Rack A" : Bin.PrintName = Bin.Name : Bin.MasterType = MasterConfig.eMasterType.Bin
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Bin, "Admin"))
        Co.Code("Rack A") = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE MasterBinItem SET MasterCode2 = " & Co.Code("Rack A"))
        ' Voucher series Main Receipt and Main Sale (the series screen, outside this project, keeps
        ' their voucher type in V1); in them, in July, receipt R/3 of 750 from Ram Traders into
        ' Cash and sale S/3 of 1 Trouser at 1000 to Ram Traders.
        For Each S As Object() In {New Object() {"Main Receipt", RECEIPT}, New Object() {"Main Sale", SALE}}
            Dim Series As New MasterConfig.udtMasterGeneral
            Series.Name = S(0) : Series.PrintName = S(0) : Series.MasterType = MasterConfig.eMasterType.VoucherSeries
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
            Co.Code(S(0)) = Co.Config.AfterSaveMasterCode
            DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & S(1) & " WHERE Code = " & Co.Code(S(0)))
        Next
        Dim V As New AccountingVoucherUDT.udtAccountingVch
        V.VchType = RECEIPT : V.VchNo = "R/3" : V.VchDate = #7/2/2024# : V.PDCDate = V.VchDate : V.SeriesCode = Co.Code("Main Receipt")
        V.Narr1 = "Voucher R/3" : V.GstNature = "Not Applicable" : V.CurrencyRate = 1 : V.VchAmt = 750 : V.PartyCode = Co.Code("Cash")
        ReDim V.UdtTranBodyDetails(1)
        For I As Integer = 0 To 1
            With V.UdtTranBodyDetails(I)
                .SrNo = I + 1 : .VchType = RECEIPT : .VchDate = V.VchDate : .VchNo = V.VchNo : .Mastercode1 = Co.Code(If(I = 0, "Cash", "Ram Traders"))
                .Amount = If(I = 0, -750, 750) : .DebitAmt = If(I = 0, 750, 0) : .CreditAmt = If(I = 0, 0, 750)
            End With
        Next
        Co.Code("R/3") = New AccountingVoucherUDT().SetAccvchDetails(V, RECEIPT, "Admin", #4/1/2024#, Date.MinValue)
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/3", #7/2/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Trouser, 1.0, 1000.0}}, Nothing)
        H.SeriesCode = Co.Code("Main Sale")
        Co.Code("S/3") = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        ' A contact, Anil Kumar of Shyam and Sons in contact group Suppliers (group, organisation
        ' and mobile as the contact screen keeps them).
        For Each C As Object() In {New Object() {"Suppliers", 110}, New Object() {"Anil Kumar", 109}}
            Dim Contact As New MasterConfig.udtMasterGeneral
            Contact.Name = C(0) : Contact.PrintName = C(0) : Contact.MasterType = C(1)
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Contact, "Admin"))
            Co.Code(C(0)) = Co.Config.AfterSaveMasterCode
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET ParentGrp = " & Co.Code("Suppliers") & ", T22 = 'Shyam and Sons', T18 = '9811122233' WHERE Code = " & Co.Code("Anil Kumar"))
        ' Job J-1 tracked as the job work screens keep it (TrackFinishGoods, rectype 44): DN/1
        ' issued its 2 Shirt to Ram Traders, MR/1 brought 1 back (adjustments negative).
        For Each J As Object() In {New Object() {1, "DN/1", MATERIAL_ISSUE, 2.0}, New Object() {2, "MR/1", MATERIAL_RECEIPT, -1.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, VchCode, JobId, Method, Dated, DueDated, RecType, VchType, PartyCode, ItemCode, V1, V4, RefCode, MCCode) " &
                "SELECT 1, VchCode, 'J-1', ?, Dated, Dated, 44, ?, ?, ?, ?, ?, 1, ? FROM Tran1 WHERE VchNo = ?",
                New Object() {J(0), J(2), Co.Code("Ram Traders"), Shirt, J(3), Co.Code("Pcs"), Co.Code("Main Store"), J(1)})
        Next
        ' On 28-Jun journal J/2 books the tax payable under reverse charge on 1000 of freight at
        ' 12% (60 CGST, 60 SGST); the RCM consolidation screen marks it (T1) and keeps its GST
        ' summary line.
        Co.Code("J/2") = VoucherFixture.SaveAcc(Co, JOURNAL, "J/2", #6/28/2024#, {New Object() {Co.Code("Purchase"), -120.0}, New Object() {Co.Code("CGST"), 60.0}, New Object() {Co.Code("SGST"), 60.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET T1 = 'Consolidated RCM Payable' WHERE VchCode = " & Co.Code("J/2"))
        AccountingVoucherUDT.RunParamQuery("INSERT INTO GSTSummary (VchCode, Dated, VchType, SrNo, VchNo, TaxAmt, CGSTPer, SGSTPer, IGSTPer, CGSTAmt, SGSTAmt, IGSTAmt, LocalInterstate) VALUES (?, ?, ?, 1, 'J/2', 1000, 6, 6, 0, 60, 60, 0, 0)",
            New Object() {Co.Code("J/2"), #6/28/2024#, JOURNAL})
        ' Production on 5-Sep, lot LOT-1: PD/1 makes 4 Kurta (Red) from 8 Grey Cloth, items of
        ' item group Textiles; its lot lines as the production screen keeps them (made lines
        ' numbered up to 1000, consumed ones after).
        Dim Textiles As New MasterConfig.udtMasterItemGrp
        Textiles.Name = "Textiles" : Textiles.PrimaryGrp = True
        Assert.Equal("Saved", Co.Config.SetItemGrpMaster(Textiles, "Admin"))
        Co.Code("Textiles") = Co.Config.AfterSaveMasterCode
        For Each Name As String In {"Grey Cloth", "Kurta"}
            Dim Itm As New MasterConfig.udtMasterItem
            Itm.Name = Name : Itm.PrintName = Name : Itm.UnderGrp = Co.Code("Textiles") : Itm.MainUnit = Co.Code("Pcs") : Itm.TaxCategory = Co.Code("GST 12%") : Itm.MaintainStk = True
            Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
            Co.Code(Name) = Co.Config.AfterSaveMasterCode
        Next
        Co.Code("PD/1") = VoucherFixture.SaveInv(Co, PRODUCTION, "PD/1", #9/5/2024#, 0, 0, {New Object() {Co.Code("Kurta"), 4.0, 400.0}}, Nothing, 0, {New Object() {Co.Code("Grey Cloth"), 8.0, 200.0}})
        For Each P As Object() In {New Object() {"Kurta", 1, 4.0}, New Object() {"Grey Cloth", 1001, -8.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrNo, SrNo, MainQty, Para1, LotNo) " &
                "SELECT VchCode, VchType, VchNo, Dated, Dated, ?, ?, ?, 1, ?, 'Red', 'LOT-1' FROM Tran1 WHERE VchNo = 'PD/1'", New Object() {Co.Code(P(0)), Co.Code("Main Store"), P(1), P(2)})
        Next
        ' Stock transfer ST/1 sent 4 Shirt to Shop, pending there until received (rectype 41,
        ' reference 8); MR/1 took 3 of them in (adjustments negative).
        For Each R As Object() In {New Object() {1, "ST/1", STOCK_TRANSFER, 4.0}, New Object() {2, "MR/1", MATERIAL_RECEIPT, -3.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, V6, T3, PostApprovalStatus) " &
                "SELECT 8, 41, ?, VchCode, VchNo, ?, ?, ?, 1, 1, Dated, Dated, 'T-8', ?, 1, '1', 1 FROM Tran1 WHERE VchNo = ?",
                New Object() {R(0), R(2), Shirt, Co.Code("Shop"), R(3), R(1)})
        Next
    End Sub

    ''' <summary>A line of Shirt (Red, M) in Main Store in VchItemRef, reference RefCode numbered "Q-" RefCode.</summary>
    Private Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Party As Long, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, Para1, Para2, PostApprovalStatus) " &
            "SELECT ?, ?, ?, VchCode, VchNo, ?, ?, ?, ?, 1, 1, Dated, ?, ?, ?, ?, 'Red', 'M', 1 FROM Tran1 WHERE VchNo = ?",
            New Object() {RefCode, RecType, Method, VchType, Party, Co.Code("Shirt"), Co.Code("Main Store"), #6/30/2024#, "Q-" & RefCode, Qty, Amount, VchNo})
    End Sub

    ''' <summary>An MRP line of voucher VchNo (its code, type and dates from Tran1) in Main Store.</summary>
    Public Sub Mrp(ByVal VchNo As String, ByVal Item As Long, ByVal Qty As Double, ByVal MrpValue As Double, ByVal Cost As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemMRPWiseDetails (VchCode, VchType, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrNo, SrNo, MainQty, MainPrice, MRP, V3) " &
            "SELECT VchCode, VchType, VchNo, Dated, Dated, ?, ?, 1, (SELECT COUNT(*) FROM ItemMRPWiseDetails AS M WHERE M.VchCode = Tran1.VchCode) + 1, ?, ?, ?, ? FROM Tran1 WHERE VchNo = ?",
            New Object() {Item, Co.Code("Main Store"), Qty, Math.Abs(Cost / Qty), MrpValue, Cost, VchNo})
    End Sub

    ''' <summary>A parameter line (colour, size) of voucher VchNo in Main Store, costing Qty at Price.</summary>
    Public Sub Para(ByVal VchNo As String, ByVal Item As Long, ByVal Colour As String, ByVal Size As String, ByVal Qty As Double, ByVal Price As Double, ByVal LotNo As String, ByVal BCN As String)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrNo, SrNo, MainQty, MainPrice, Amount, V5, Para1, Para2, LotNo, BCN, V65) " &
            "SELECT VchCode, VchType, VchNo, Dated, Dated, ?, ?, 1, (SELECT COUNT(*) FROM ItemParameterDetails AS P WHERE P.VchCode = Tran1.VchCode) + 1, ?, ?, ?, ?, ?, ?, ?, ?, 1 FROM Tran1 WHERE VchNo = ?",
            New Object() {Item, Co.Code("Main Store"), Qty, Price, Qty * Price, Qty * Price, Colour, Size, LotNo, BCN, VchNo})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class MrpParameterAndQuotationReportTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs report Proc of class Cls as a report window does (see ReportRunner), 160 filters, the unset ones "N", 100 footer cells.</summary>
    Private Function Run(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run(Cls, Proc, Filters) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function

    <Fact>
    Public Sub MrpReportsFollowTheMrpLines()
        ' Shirt at MRP 799: 20 in (P/1, 9000), 5 out (S/1, 2250); at 899: 3 in (MR/1, 1350).
        ' Trouser at 1499: 10 in (P/1, 8000), 2 out (S/1, 1600).
        Dim L = Run("MixReport3", "loadMRPBalanceOnly", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Y", 12, "Y", 13, "Main")
        Assert.Equal("Item Details|MRP|Qty.|Unit|Avg.Price|Amount", Columns(L))
        Assert.Equal({"Shirt|799.00|15.00|Pcs|450|6,750.00", "|899.00|3.00|Pcs|450|1,350.00", "Trouser|1,499.00|8.00|Pcs|800|6,400.00"}, Rows(L))
        Assert.Equal("||26.00|||14,500.00", Totals(L))
        L = Run("MixReport3", "loadMRPDetailed", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Main", 12, "Y", 13, "Y")
        Assert.Equal({"Shirt|Pcs|799.00||||20.00|450.00|9,000.00|5.00|-450.00|2,250.00|15.00|450.00|6,750.00",
                      "|Pcs|899.00||||3.00|450.00|1,350.00||||3.00|450.00|1,350.00",
                      "Trouser|Pcs|1,499.00||||10.00|800.00|8,000.00|2.00|-800.00|1,600.00|8.00|800.00|6,400.00"}, Rows(L))
        L = Run("MixReport3", "loadMRPWiseStockLedger", 0, "Shirt", 1, "ALL", 4, "ALL", 7, F, 8, T, 12, "Y", 13, "Main")
        Assert.Equal({"15-06-2024||P/1|Shyam and Sons|799.00|20.00|9,000.00|||20.00|9,000.00",
                      "16-06-2024||S/1|Ram Traders|799.00|||5.00|2,250.00|15.00|6,750.00",
                      "18-06-2024||MR/1|Shyam and Sons|899.00|3.00|1,350.00|||18.00|8,100.00"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport3", "loadMRPWiseStockLedger", 0, "Shirt", 1, "ALL", 4, "ALL", 7, #8/1/2024#, 8, #8/31/2024#, 12, "Y", 13, "Main")))
    End Sub

    <Fact>
    Public Sub ParameterReportsFollowTheParameterLines()
        ' BC-RM is Shirt Red/M, lot L-1: 12 in on P/1, 3 out on S/1, at 450. S/1's Blue/L line carries
        ' BC-ZZ, which nothing brought in.
        Dim L = Run("MixReport3", "loadQueryOnBarCode", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Main", 13, "Y", 14, "BC-RM", 15, "", 16, "", 17, "", 18, "", 19, "")
        Dim Moves As String() = {"15-06-2024||P/1|Shirt|Shyam and Sons|450.00|12.00|5,400.00|||12.00", "16-06-2024|Main Sale|S/1|Shirt|Ram Traders|450.00|||3.00|1,350.00|9.00"}
        Assert.Equal(Moves, Rows(L))
        L = Run("MixReport3", "loadQueryOnBarCodeforMIS", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Main", 13, "Y", 14, "BC-RM", 15, F)
        Assert.Equal(Moves, Rows(L))
        Assert.Equal("||||||12.00|5,400.00|3.00|1,350.00|", Totals(L))
        Assert.Empty(Rows(Run("MixReport3", "loadQueryOnBarCode", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Main", 13, "Y", 14, "BC-XX", 15, "", 16, "", 17, "", 18, "", 19, "")))
        L = Run("MixReport3", "loadLotNoWiseReportDetail", 0, T, 1, "L-1", 2, Co.Code("Shirt"), 3, Co.Code("Main Store"), 4, "Filter_N", 5, "Filter_N", 6, "Filter_N", 7, "Filter_N", 8, "Filter_N", 9, "Main")
        Assert.Equal({"15-06-2024|P/1||12.00||Pcs", "16-06-2024|S/1|||3.00|Pcs"}, Rows(L))
        ' Outward lines whose item and barcode nothing brought in, of any date: S/1's BC-ZZ and
        ' PD/1's Grey Cloth (no barcode).
        L = Run("MixReport3", "loadItemVsParameterBCN", 0, "ALL", 3, F, 4, T)
        Assert.Equal({"16-06-2024|S/1||Shirt|BC-ZZ", "05-09-2024|PD/1||Grey Cloth|"}, Rows(L))
        ' Closing and opening columnar as on 30-Jun, sizes down, colours across: L has 7 Blue
        ' (8 - 1) and 1 Red, M has 2 Blue and 9 Red (12 - 3).
        ' (The opening one gives a row to each colour and size.)
        Dim Expected As New Dictionary(Of String, String()) From {
            {"loadClAutoConfigured1", {"L|7.00|1.00|8.00", "M|2.00|9.00|11.00"}},
            {"loadOpAutoConfigured2", {"L|7.00||7.00", "M|2.00||2.00", "L||1.00|1.00", "M||9.00|9.00"}}}
        For Each P In Expected
            L = Run("MixReport3", P.Key, 0, "ALL", 3, "ALL", 6, T, 7, 1, 10, "Y")
            Assert.Equal("Item Details|Cl.qty|Cl.Amt.|Unit|Size|Colour(Blue)|Colour(Red)|Total Qty.|Total Amt.", Columns(L))
            Assert.Equal(P.Value, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Skip(4).Take(4))).ToArray())
            Assert.StartsWith("Shirt|19.00|", Row(L, 0))
        Next
        ' Item against parameter against bin: the Shirt lines that have no parameter lines.
        L = Run("MixReport3", "loadItemVsParameterVsBin", 0, "ALL", 3, F, 4, T)
        Assert.Equal({"SR/1|||Shirt|1.00|0.00|1.00", "DN/1|||Shirt|2.00|0.00|2.00", "SJ/1|||Shirt|1.00|0.00|1.00"},
                     Rows(L).Select(Function(R) R.Substring(R.IndexOf("|"c) + 1)).ToArray())
    End Sub

    <Fact>
    Public Sub QuotationAndIndentReportsShowWhatIsPending()
        ' PQ/1 quoted 10 Shirt at 450, P/1 took 4; SQ/1 quoted 8 at 600, S/1 took 5; IN/1 of
        ' Shop asked 6 at 450, PO/1 ordered all 6.
        Dim L = Run("MixReport3", "loadPurcQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "ALL", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "")
        Assert.Equal("Pending Purchase Quotation Details", Labels("LableHading").Text)
        Assert.Equal({"Q-5|10-06-2024|PQ/1||Shirt|Pcs|10.00|||450.00|4,500.00", "Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
        L = Run("MixReport3", "loadSaleQuotationsItemWiseDet", 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "")
        Assert.Equal("Pending Sale Quotation Details", Labels("LableHading").Text)
        Assert.Equal({"Q-6|10-06-2024|SQ/1||Ram Traders|Pcs|8.00|||600.00|4,800.00", "Q-6|16-06-2024|S/1||Ram Traders|Pcs||5.00|3.00|600.00|1,800.00"}, Rows(L))
        L = Run("MixReport3", "loadSaleQuotationsItemWiseDet", 0, "Shop", 1, "Q-7", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 7, 9, 10, 10, "Main Store", 11, "")
        Assert.Equal("Pending Indent Details", Labels("LableHading").Text)
        Assert.Equal({"Q-7|11-06-2024|IN/1||Shop|Pcs|6.00|||450.00|2,700.00", "Q-7|20-06-2024|PO/1||Shop|Pcs||6.00|0.00|450.00|0.00"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport3", "loadPurcQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "Q-9", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "ALL", 7, "Y", 8, 9, 9, 16, 10, "Main Store", 11, "")))
    End Sub

    <Fact>
    Public Sub StockReportsListTheStockLines()
        ' P/1 came with LR GR-P/1 by Speed Cargo.
        Dim L = Run("MixReport3", "LordLrNoWiseStock", 0, "GR-P/1")
        Assert.Equal({"15-06-2024||15-06-2024|P/1|Speed Cargo|GR-P/1|Main Store|Shyam and Sons|Shirt||20.00|", "15-06-2024||15-06-2024|P/1|Speed Cargo|GR-P/1|Main Store|Shyam and Sons|Trouser||10.00|"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport3", "LordLrNoWiseStock", 0, "GR-X")))
        ' Shirt in Rack A: in P/1 20, SR/1 1, MR/1 3, ST/1 4 (into Shop), SJ/1 1; out S/1 5, DN/1 2, ST/1 4.
        L = Run("MixReport", "loadStockLedgerBinWiseItemOpen", 0, F, 1, T, 2, "Shirt", 3, "ALL", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal({"P/1", "S/1", "SR/1", "DN/1", "MR/1", "ST/1", "ST/1", "SJ/1"}, Rows(L).Select(Function(R) R.Split("|"c)(1)).ToArray())
        Assert.Equal({"20.00", "15.00", "16.00", "14.00", "17.00", "21.00", "17.00", "18.00"}, Rows(L).Select(Function(R) R.Split("|"c)(11)).ToArray())
        Assert.Equal("||||29.00|||11.00|||20,350.00||", Totals(L))
        ' Billed quantities in and out (stock transfers left out), at their line amounts.
        L = Run("MixReport", "loadFreeQtyDetailsItemWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y")
        Assert.Equal({"Shirt", "Trouser"}, Rows(L).Select(Function(R) R.Split("|"c)(0)).ToArray())
        Assert.Equal("Shirt|Pcs|25.00||7.00||12,550.00|4,200.00", Row(L, 0))
        Assert.Empty(Rows(Run("MixReport", "loadFreeQtyDetailsItemWise", 0, "ALL", 3, "ALL", 6, #8/1/2024#, 7, #8/31/2024#, 8, "Name", 9, "Main", 10, "Y")))
    End Sub

    <Fact>
    Public Sub AccountEntryReportsListTheirEntries()
        ' The opening deposit of 2500 (cleared 3-Jun), PY/1's 5000 out and C/1's 1000 in.
        Dim L = Run("MixReport", "LoadBankAllEntries24", 0, "Bank", 1, F, 2, T, 3, "Name", 4, "Y", 5, "Y", 6, "All Entries")
        Assert.Equal("Date|Type|Vch No.|Account|Deposit (Rs.)|Withdrawls (Rs.)|Clr. Date|Bank Amt (Rs.)|Narration|Inst. Type|Inst. No.", Columns(L))
        Assert.Equal({"02-06-2024|Opn|OB/1|Ram Traders|2,500.00||03-06-2024||Cheque deposit|CHQ|000123", "21-06-2024||PY/1|Shyam and Sons||5,000.00||5,000.00|||", "22-06-2024||C/1|Cash|1,000.00|||1,000.00||N.A|"}, Rows(L))
        Assert.Equal("||||3,500.00|5,000.00||6,000.00|||", Totals(L))
        Assert.Empty(Rows(Run("MixReport", "LoadBankAllEntries24", 0, "Bank", 1, #8/1/2024#, 2, #8/31/2024#, 3, "Name", 4, "Y", 5, "Y", 6, "All Entries")))
        ' J/2's reverse-charge tax: 1000 at 6% CGST and 6% SGST.
        L = Run("MixReport", "loadOutPutRCM", 0, F, 1, T)
        Assert.Equal({" @ 12% (Local)|1,000.00|0.00|60.00|60.00|120.00"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport", "loadOutPutRCM", 0, #8/1/2024#, 1, #8/31/2024#)))
    End Sub

    <Fact>
    Public Sub PartySaleAnalysisSumsTheGroupsSales()
        ' Ram Traders' S/1: 5 Shirt and 2 Trouser, one sale voucher. (The amount column sums
        ' tran2.V3 as if signed like the quantity; InventryVoucherUDT writes it unsigned.)
        Dim L = Run("MixReport", "loadOnclickPartyWiseGrpDateRangeSaleAnalysis", 0, "Local Debtors", 1, "N", 3, F, 4, T, 5, "Y", 7, "Y", 8, "Sales Only")
        Assert.Equal("Account Name|Unit|Sales Qty.|Sales Amt.|No. of Vch (Sales)", Columns(L))
        Assert.Equal({"Ram Traders|Unit|7.00|1"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Where(Function(C, i) i <> 3))).ToArray())
        Assert.Empty(Rows(Run("MixReport", "loadOnclickPartyWiseGrpDateRangeSaleAnalysis", 0, "Local Debtors", 1, "N", 3, #8/1/2024#, 4, #8/31/2024#, 5, "Y", 7, "Y", 8, "Sales Only")))
    End Sub

    <Fact>
    Public Sub MasterSearchesFindTheMasters()
        ' Ram Traders: 1500 Dr opening; closing 1500 + S/1 5700 - R/1 4000 - SR/1 672 - CR/1 150
        ' + S/3 1120 - R/3 750.
        Dim L = Run("MixReport3", "LoadQuickSearchAccMaster", 0, "Y", 5, "Local Debtors", 1, "Y", 9, "Greater Then", 10, "1000")
        Assert.Equal({"Ram Traders|Local Debtors|1,500.00||2,748.00|"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport3", "LoadQuickSearchAccMaster", 0, "Y", 5, "Local Debtors", 1, "Y", 9, "Greater Then", 10, "5000")))
        L = Run("MixReport3", "LoadQuickSearchItemMaster", 0, "Y", 4, "Garments")
        ' The unit shown is the sub unit, which an item saved without one takes from its alternate (Box).
        Assert.Equal({"Shirt|0.00|18.00|Box", "Trouser|0.00|6.00|Box"}, Rows(L))
        L = Run("MixReport3", "LoadQuickSearchContactMaster", 0, "Y", 5, "Suppliers")
        Assert.Equal({"Anil Kumar|Suppliers||Shyam and Sons|9811122233"}, Rows(L))
    End Sub

    <Fact>
    Public Sub VoucherSearchesFindTheVouchersOfTheSeries()
        ' July's R/3 (series Main Receipt) and S/3 (Main Sale); June's vouchers have no series.
        Dim L = Run("MixReport3", "LoadQuickSearchAccountingVch", 26, False, 27, False, 28, False, 29, True, 30, False, 31, False, 32, "--All Series--", 33, "--All Series--",
                    34, "--All Series--", 35, "--All Series--", 36, "--All Series--", 37, "--All Series--", 38, "Name", 39, "Single Account", 40, F, 41, #7/31/2024#)
        Assert.Equal({"02-07-2024||R/3|Cash|750.00||", "|||Ram Traders||750.00|"}, Rows(L))
        Assert.Equal("||||750.00|750.00|", Totals(L))
        Dim Inv As New List(Of Object) From {0, "Y", 20, "Ram Traders", 22, "<<---None--->>", 32, "<<---None--->>", 74, "Name", 75, "Name", 76, F, 77, #7/31/2024#, 109, "Main"}
        For i As Integer = 0 To 11
            Inv.AddRange({50 + i, i = 3, 62 + i, "--All Series--"})
        Next
        L = Run("MixReport3", "LoadQuickSearchInventoryVch", Inv.ToArray())
        Assert.Equal({"02-07-2024|S/3||Ram Traders|Trouser||1.00|Pcs"}, Rows(L))
        Inv(3) = "Shyam and Sons"
        Assert.Empty(Rows(Run("MixReport3", "LoadQuickSearchInventoryVch", Inv.ToArray())))
    End Sub

    <Fact>
    Public Sub JobAndBatchReportsFollowTheirVouchers()
        ' Job J-1: DN/1 issued 2 Shirt, MR/1 brought 1 back.
        Dim L = Run("MixReport", "loadInternalChallanStatementProcessdet", 0, "Shirt", 2, F, 3, T, 4, "Name", 5, "Main", 6, "Voucher", 7, "0", 8, "N")
        Assert.Equal("Date|Ref. No.|Vch. No.|Vch. Type|Unit|Ref. Qty|Adj. Qty|Pending Qty", Columns(L))
        Assert.Equal({"18-06-2024|J-1|0||Pcs|2.00||", "18-06-2024|J-1|||Pcs||1.00|1.00"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport", "loadInternalChallanStatementProcessdet", 0, "Trouser", 2, F, 3, T, 4, "Name", 5, "Main", 6, "Voucher", 7, "0", 8, "N")))
        ' Lot LOT-1: PD/1 made 4 Kurta from 8 Grey Cloth.
        L = Run("MixReport", "Custom_forStagewiseProduction", 0, "N", 2, #9/1/2024#, 3, #9/30/2024#)
        Assert.Equal({"LOT-1|05-09-2024|Grey Cloth|8.00|Kurta|Pcs|4.00|||||||||||"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport", "Custom_forStagewiseProduction", 0, "Y", 1, "LOT-9", 2, #9/1/2024#, 3, #9/30/2024#)))
        ' Batch B-1 holds P/1's 20 Shirt.
        L = Run("MixReport3", "loadOnEnterAccBatchEntry", 0, F, 1, T, 2, "Shirt", 3, "Main", 4, "Main Store", 5, Co.Code("P/1"))
        Assert.Equal({"15-06-2024||P/1|Shyam and Sons|Shirt|20.00||B-1|20.00"}, Rows(L))
        Assert.Empty(Rows(Run("MixReport3", "loadOnEnterAccBatchEntry", 0, F, 1, T, 2, "Shirt", 3, "Main", 4, "Main Store", 5, Co.Code("S/1"))))
        ' In sub units: P/9 (1-Oct) brings 24 Socks (Textiles; Pcs, 2 Box of 12, 4 Pair of 6) in batch B-9.
        Dim U As New MasterConfig.udtMasterUnit
        U.Name = "Pair" : U.PrintName = U.Name
        Assert.Equal("Saved", Co.Config.SetUnitMaster(U, "Admin"))
        Dim Socks As New MasterConfig.udtMasterItem
        Socks.Name = "Socks" : Socks.PrintName = Socks.Name : Socks.UnderGrp = Co.Code("Textiles") : Socks.TaxCategory = Co.Code("GST 12%") : Socks.MaintainStk = True
        Socks.MainUnit = Co.Code("Pcs") : Socks.AltUnit = Co.Code("Box") : Socks.AltConFact = 12 : Socks.SubUnit = Co.Config.AfterSaveMasterCode : Socks.SubConFact = 6
        Assert.Equal("Saved", Co.Config.SetItemMaster(Socks, "Admin"))
        Co.Code("Socks") = Co.Config.AfterSaveMasterCode
        Dim H = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/9", #10/1/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Socks"), 24.0, 50.0}}, Nothing)
        H.GridInfo(0).AltQty = 2 : H.GridInfo(0).SubQty = 4 : H.GridInfo(0).udtVchItemMCBinRef(0).AltQty = 2 : H.GridInfo(0).udtVchItemMCBinRef(0).SubQty = 4
        Dim P9 As Long = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, AltQty, SubQty, MainPrice, V3) VALUES (?, ?, 'P/9', ?, 'B-9', ?, ?, 1, 1, 24, 2, 4, 50, 1200)",
            New Object() {P9, PURCHASE, #10/1/2024#, Co.Code("Main Store"), Co.Code("Socks")})
        L = Run("MixReport3", "loadOnEnterAccBatchEntry", 0, #10/1/2024#, 1, #10/31/2024#, 2, "Socks", 3, "Sub", 4, "Main Store", 5, P9)
        Assert.Equal({"01-10-2024||P/9|Shyam and Sons|Socks|4.00||B-9|4.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub PendingReferenceReportsShowWhatIsPending()
        ' PQ/1 quoted 10 Shirt (Red, M) at 450, P/1 took 4; SQ/1 quoted 8 at 600, S/1 took 5;
        ' IN/1 of Shop asked 6 at 450, PO/1 ordered all 6. Party-wise reports show the item,
        ' item-wise ones the party.
        Dim Cases As Object()() = {
            New Object() {"Shyam and Sons", "Q-5", 5, 16, New String() {"loadPurcQuotationsPartyParaWiseDet", "loadPurcQuotationPartyParaWiseOpenDet"},
                          New String() {"Q-5|10-06-2024|PQ/1||Shirt|Pcs|10.00|||450.00|4,500.00", "Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}},
            New Object() {"Shyam and Sons", "Q-5", 5, 16, New String() {"loadPurcQuotationsItemParaWiseDet", "loadPurcQuotationsItemWiseDet"},
                          New String() {"Q-5|10-06-2024|PQ/1||Shyam and Sons|Pcs|10.00|||450.00|4,500.00", "Q-5|15-06-2024|P/1||Shyam and Sons|Pcs||4.00|6.00|450.00|2,700.00"}},
            New Object() {"Shop", "Q-7", 7, 10, New String() {"loadPurcQuotationsItemParaWiseDet", "loadPurcQuotationItemParaWiseOpenDet", "loadSaleQuotationsItemParaWiseDet", "loadSaleQuotationItemParaWiseOpenDet"},
                          New String() {"Q-7|11-06-2024|IN/1||Shop|Pcs|6.00|||450.00|2,700.00", "Q-7|20-06-2024|PO/1||Shop|Pcs||6.00|0.00|450.00|0.00"}},
            New Object() {"Ram Traders", "Q-6", 6, 1, New String() {"loadSaleQuotationsItemParaWiseDet", "loadSaleQuotationItemParaWiseOpenDet"},
                          New String() {"Q-6|10-06-2024|SQ/1||Ram Traders|Pcs|8.00|||600.00|4,800.00", "Q-6|16-06-2024|S/1||Ram Traders|Pcs||5.00|3.00|600.00|1,800.00"}},
            New Object() {"Ram Traders", "Q-6", 6, 1, New String() {"loadSaleQuotationsPartyParaWiseDet", "loadSaleQuotationPartyParaWiseOpenDet"},
                          New String() {"Q-6|10-06-2024|SQ/1||Shirt|Pcs|8.00|||600.00|4,800.00", "Q-6|16-06-2024|S/1||Shirt|Pcs||5.00|3.00|600.00|1,800.00"}}}
        For Each C As Object() In Cases
            For Each P As String In CType(C(4), String())
                Dim L = Run("MixReport3", P, 0, C(0), 1, C(1), 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, C(2), 9, C(3), 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
                Assert.Equal(C(5), Rows(L))
            Next
        Next
        ' The open quotation reports price the adjusting row at what it took.
        Dim Open = Run("MixReport3", "loadPurcQuotationItemWiseOpendet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "")
        Assert.Equal("Q-5|15-06-2024|P/1||Shyam and Sons|Pcs||4.00|6.00|450.00|1,800.00", Row(Open, 1))
        For Each P In {"loadSaleQuotationItemWiseOpendet", "loadSaleQuotationPartyWiseOpenDet"}
            Open = Run("MixReport3", P, 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "")
            Assert.Equal({"Q-6|16-06-2024|S/1||Pcs||5.00|3.00|600.00|3,000.00"}, Rows(Open).Skip(1).Select(Function(R) String.Join("|", R.Split("|"c).Where(Function(X, i) i <> 4))).ToArray())
        Next
        Dim Due = Run("MixReport3", "loadSaleQuotationsPartyWiseDet", 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "")
        Assert.Equal({"Q-6|10-06-2024|30-06-2024|SQ/1||Shirt|Pcs|8.00|||600.00|4,800.00", "Q-6|16-06-2024|30-06-2024|S/1||Shirt|Pcs||5.00|3.00|600.00|1,800.00"}, Rows(Due))
        ' ST/1 sent 4 Shirt (reference T-8), MR/1 took 3 in.
        Dim Transfer = Run("MixReport", "loadPendingOneStockTransferReportdet", 0, "Shirt", 1, 0, 2, F, 3, T, 4, "Name", 5, "Main", 6, "Voucher", 7, "ST/1", 8, 0)
        Assert.Equal({"18-06-2024|T-8|MR/1||Pcs|||3.00|1.00", "19-06-2024|T-8|ST/1||Pcs|4.00|||"}, Rows(Transfer))
        Assert.Empty(Rows(Run("MixReport", "loadPendingOneStockTransferReportdet", 0, "Shirt", 1, 0, 2, F, 3, T, 4, "Name", 5, "Main", 6, "Voucher", 7, "ST/9", 8, 0)))
        Assert.Empty(Rows(Run("MixReport3", "loadSaleQuotationsPartyParaWiseDet", 0, "Ram Traders", 1, "Q-9", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 9, 9, 1, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")))
    End Sub

    <Fact>
    Public Sub ParameterStockReportsSplitTheStockByParameter()
        ' Shirt in Main Store by colour and size, all at 450: Blue/L 8 in 1 out, Blue/M 2 in,
        ' Red/L 1 in, Red/M 12 in 3 out.
        Dim L = Run("MixReport3", "loadClDetailed22", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Name", 12, "Main", 13, "Y", 14, "Y")
        Assert.Equal("Item Details|P1(Colour)|P2(Size)|Unit|Op. Qty.|Price|Amount|Qty. In|Avg. Price|Amt. In|Qty. Out|Avg. Price|Amt. Out|Cl. Qty.|Price|Cl. Amt.", Columns(L))
        Assert.Equal({"Shirt|Blue|L|Pcs|0.00|0.00|0.00|8.00|450.00|3,600.00|1.00|450.00|450.00|7.00|450.00|3,150.00",
                      "|Blue|M|Pcs|0.00|0.00|0.00|2.00|450.00|900.00|0.00|0.00|0.00|2.00|450.00|900.00",
                      "|Red|L|Pcs|0.00|0.00|0.00|1.00|450.00|450.00|0.00|0.00|0.00|1.00|450.00|450.00",
                      "|Red|M|Pcs|0.00|0.00|0.00|12.00|450.00|5,400.00|3.00|450.00|1,350.00|9.00|450.00|4,050.00"}, Rows(L))
        ' Item against parameter: Shirt's 14 in Main Store (P/1 20, S/1 -5, SR/1 1, DN/1 -2,
        ' MR/1 3, ST/1 -4, SJ/1 1) against its 19 in parameter lines.
        L = Run("MixReport3", "loadItemVsParameter", 0, "ALL", 3, "ALL", 6, T, 7, "Main", 8, "Y", 9, "Y")
        Assert.Equal({"Shirt|Main Store|14.00|19.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Where(Function(X, i) i <> 3 And i <> 5))).ToArray())
    End Sub

    <Fact>
    Public Sub FreeQuantityReportSumsOnlyThePeriod()
        ' Trouser in June: in P/1 10 (8000) and MR/1 3 (2400); out S/1 2 (2000), PR/1 1 (800),
        ' DN/1 1 (1000) and SJ/1 2 (1600). S/3's 1 (1000) is July's.
        Dim L = Run("MixReport", "loadFreeQtyDetailsItemWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y")
        Assert.Equal("Trouser|Pcs|13.00||6.00||10,400.00|5,400.00", Row(L, 1))
        ' By party: the stock journal SJ/1 has none.
        L = Run("MixReport", "loadFreeQtyDetailsItemWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y", 11, "Y")
        Assert.Equal({"Shirt||Pcs|1.00||||1,600.00|", "|Ram Traders|Pcs|1.00||7.00||600.00|4,200.00", "|Shyam and Sons|Pcs|23.00||||10,350.00|",
                      "Trouser||Pcs|||2.00|||1,600.00", "|Ram Traders|Pcs|||3.00|||3,000.00", "|Shyam and Sons|Pcs|13.00||1.00||10,400.00|800.00"}, Rows(L))
        Assert.Equal("|||38.00||13.00||22,950.00|9,600.00", Totals(L))
        ' Trouser alone: its amount out as in the list of all items.
        L = Run("MixReport", "loadFreeQtyDetailsItemWise", 0, "ONE", 2, "Trouser", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y")
        Assert.Equal({"Pcs|13.00||6.00||10,400.00|5,400.00"}, Rows(L))
    End Sub
End Class

''' <summary>
''' MrpAndParameterCompany plus barcode BC-FR of Shirt (Green, S) in fractional quantities, 2.5 in on P/1
''' and 1.25 out on S/1, at 450, and quotation reference Q-11 of PQ/1 quoting two items, 10
''' Shirt at 450 and 3 Trouser at 800 (lines as the voucher screen keeps them).
''' </summary>
Public Class FractionalBarcodeCompany
    Inherits MrpAndParameterCompany

    Public Sub New()
        Para("P/1", Co.Code("Shirt"), "Green", "S", 2.5, 450, "L-9", "BC-FR")
        Para("S/1", Co.Code("Shirt"), "Green", "S", -1.25, 450, "L-9", "BC-FR")
        For Each L As Object() In {New Object() {1, "Shirt", 10.0, 4500.0}, New Object() {2, "Trouser", 3.0, 2400.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) " &
                "SELECT 11, 16, 1, VchCode, VchNo, ?, ?, ?, ?, ?, 1, Dated, ?, 'Q-11', ?, ?, 1 FROM Tran1 WHERE VchNo = 'PQ/1'",
                New Object() {PURCHASE_QUOTATION, Co.Code("Shyam and Sons"), Co.Code(L(1)), Co.Code("Main Store"), L(0), #6/30/2024#, L(2), L(3)})
        Next
    End Sub
End Class

Public Class QuotationsAndBarcodesTests
    Implements IClassFixture(Of FractionalBarcodeCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As FractionalBarcodeCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub BarcodeDailyBalanceKeepsFractions()
        ' BC-FR: 2.5 in, 1.25 out, leaving 1.25.
        Dim L = Runner.Run("MixReport3", "loadQueryOnBarCode", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Main", 13, "Y", 14, "BC-FR", 15, "", 16, "", 17, "", 18, "", 19, "")
        Assert.Equal({"2.50", "1.25"}, Rows(L).Select(Function(R) R.Split("|"c)(10)).ToArray())
    End Sub

    <Fact>
    Public Sub BarcodeDailyBalanceForMISKeepsFractions()
        Dim L = Runner.Run("MixReport3", "loadQueryOnBarCodeforMIS", 0, "ALL", 3, "ALL", 6, "ALL", 9, T, 10, "Name", 11, "Main", 13, "Y", 14, "BC-FR", 15, F)
        Assert.Equal({"2.50", "1.25"}, Rows(L).Select(Function(R) R.Split("|"c)(10)).ToArray())
    End Sub

    <Fact>
    Public Sub PendingQuotationInMainUnitListsItsAdjustment()
        ' PQ/1 quoted 10 Shirt at 450 under Q-5, P/1 took 4: 6 pending, worth 2,700.
        Dim L = Runner.Run("MixReport3", "loadPurcQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "")
        Assert.Equal({"Q-5|10-06-2024|PQ/1||Shirt|Pcs|10.00|||450.00|4,500.00", "Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub QuotedItemsOfOneReferenceShowTheirOwnLines()
        Dim L = Runner.Run("MixReport3", "loadPurcQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "Q-11", 2, "Shirt", 3, F, 4, T, 5, "Voucher", 6, "ALL", 7, "Y", 8, 11, 9, 16, 10, "Main Store", 11, "")
        Assert.Equal({"Q-11|10-06-2024|PQ/1||Shirt|Pcs|10.00|||450.00|4,500.00", "Q-11|10-06-2024|PQ/1||Trouser|Pcs|3.00|||800.00|2,400.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub AdjustmentWithoutQuotationInThePeriodLeavesPriceBlank()
        ' From 12-Jun PQ/1 (10-Jun) falls outside; P/1's 4 stand alone, with no quoted price.
        Dim L = Runner.Run("MixReport3", "loadPurcQuotationsPartyParaWiseDet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, #6/12/2024#, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
        Assert.Equal({"Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|4.00||"}, Rows(L))
        L = Runner.Run("MixReport3", "loadPurcQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, #6/12/2024#, 4, T, 5, "Voucher", 6, "Main", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "")
        Assert.Equal({"Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|4.00||"}, Rows(L))
    End Sub
End Class

''' <summary>
''' An adjustment whose quotation lies before the from-date: the quoted totals are null, and the
''' open quotation report lists the adjustment with its price and amount left blank.
''' </summary>
Public Class QuotedTotalOutsideTheRangeTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AdjustmentIsListedWithoutItsQuotation()
        ' PQ/1 (10-Jun) quoted 10 Shirt, P/1 (15-Jun) took 4; from 12-Jun only P/1 is in range.
        Dim L = Runner.Run("MixReport3", "loadPurcQuotationPartyParaWiseOpenDet", 0, "Shyam and Sons", 1, "Q-5", 2, "Shirt", 3, #6/12/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, 5, 9, 16, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
        Assert.Equal({"Q-5|15-06-2024|P/1||Shirt|Pcs||4.00|4.00||"}, Rows(L))
    End Sub
End Class

''' <summary>
''' A reference quoted on two lines of its voucher and cleared on two lines of another: each
''' quoted row shows its own line, each adjustment row takes off its own line.
''' </summary>
Public Class TwoQuotedLinesTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EachLineShowsItsOwnQuantity()
        ' Second lines (item line 2, Red/M) beside the fixture's: IN/1 asks 4 more Shirt at 500,
        ' PO/1 orders 1 of them; SQ/1 quotes 3 more at 700, S/1 takes 1 of them.
        For Each R As Object() In {New Object() {7, 10, 1, "IN/1", INDENT, "Shop", 4.0, 2000.0}, New Object() {7, 10, 2, "PO/1", PURCHASE_ORDER, "Shop", -1.0, -500.0},
                                   New Object() {6, 1, 1, "SQ/1", SALE_QUOTATION, "Ram Traders", 3.0, 2100.0}, New Object() {6, 1, 2, "S/1", SALE, "Ram Traders", -1.0, -700.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, Para1, Para2, PostApprovalStatus) " &
                "SELECT ?, ?, ?, VchCode, VchNo, ?, ?, ?, ?, 2, 1, Dated, ?, ?, ?, ?, 'Red', 'M', 1 FROM Tran1 WHERE VchNo = ?",
                New Object() {R(0), R(1), R(2), R(4), Co.Code(R(5)), Co.Code("Shirt"), Co.Code("Main Store"), #6/30/2024#, "Q-" & R(0), R(6), R(7), R(3)})
        Next
        ' IN/1: 6 at 450 and 4 at 500 (10 for 4700, 470 each); PO/1 takes 6, then 1: 4, then 3 pending.
        Dim L = Runner.Run("MixReport3", "loadPurcQuotationItemParaWiseOpenDet", 0, "Shop", 1, "Q-7", 2, "Shirt", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, 7, 9, 10, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
        Assert.Equal({"Q-7|11-06-2024|IN/1||Shop|Pcs|6.00|||450.00|2,700.00", "Q-7|11-06-2024|IN/1||Shop|Pcs|4.00|||500.00|2,000.00",
                      "Q-7|20-06-2024|PO/1||Shop|Pcs||6.00|4.00|470.00|1,880.00", "Q-7|20-06-2024|PO/1||Shop|Pcs||1.00|3.00|470.00|1,410.00"}, Rows(L))
        ' SQ/1: 8 at 600 and 3 at 700 (11 for 6900); S/1 takes 5, then 1: 6, then 5 pending.
        For Each P In {"loadSaleQuotationsItemParaWiseDet", "loadSaleQuotationItemParaWiseOpenDet"}
            L = Runner.Run("MixReport3", P, 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
            Assert.Equal({"Q-6|10-06-2024|SQ/1||Ram Traders|Pcs|8.00|||600.00|4,800.00", "Q-6|10-06-2024|SQ/1||Ram Traders|Pcs|3.00|||700.00|2,100.00",
                          "Q-6|16-06-2024|S/1||Ram Traders|Pcs||5.00|6.00|627.27|3,763.64", "Q-6|16-06-2024|S/1||Ram Traders|Pcs||1.00|5.00|627.27|3,136.36"}, Rows(L))
        Next
    End Sub
End Class

''' <summary>
''' MixReport3.loadClDetailed22's closing stock by parameter filtered to one material centre (Main Store, where
''' every Shirt line is): each row is costed once, at its own closing value, as without the filter.
''' </summary>
Public Class ParameterClosingOfOneCentreCostsEachRowOnce
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EachRowShowsItsOwnClosingValue()
        ' Blue/L 7, Blue/M 2, Red/L 1 and Red/M 9 left in Main Store, all at 450.
        Dim L = New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True).Run("MixReport3", "loadClDetailed22", 0, "ALL", 3, "ONE", 5, "Main Store", 6, "ALL", 9, #6/1/2024#, 10, #6/30/2024#, 11, "Name", 12, "Main", 13, "Y", 14, "Y")
        Assert.Equal({"7.00|450.00|3,150.00", "2.00|450.00|900.00", "1.00|450.00|450.00", "9.00|450.00|4,050.00"},
                     Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Skip(13))).ToArray())
    End Sub
End Class

''' <summary>
''' MixReport3.loadMRPWiseStockLedger's MRP-wise stock ledger of Kurta: PD/1 of 5-Sep made 4 at MRP 500 costing 1,601.50
''' (its MRP line put in as MrpAndParameterCompany.Mrp does), and the balance keeps the paise.
''' </summary>
Public Class MrpLedgerKeepsThePaise
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Fixture As MrpAndParameterCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Me.Fixture = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub TheBalanceKeepsItsPaise()
        Fixture.Mrp("PD/1", Fixture.Co.Code("Kurta"), 4, 500, 1601.5)
        Dim L = New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True).Run("MixReport3", "loadMRPWiseStockLedger", 0, "Kurta", 1, "ALL", 4, "ALL", 7, #9/1/2024#, 8, #9/30/2024#, 12, "Y", 13, "Main")
        Assert.Equal({"05-09-2024||PD/1||500.00|4.00|1,601.50|||4.00|1,601.50"}, Rows(L))
    End Sub
End Class

''' <summary>
''' MixReport3.loadMRPWiseStockLedger's MRP-wise stock ledger of Shirt in every unit with the batch code column on: it
''' loads P/1, S/1 and MR/1 (their MRP lines carry no batch code).
''' </summary>
Public Class MrpLedgerInEveryUnitWithBatchCodes
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub TheLedgerLoads()
        Dim L = New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True).Run("MixReport3", "loadMRPWiseStockLedger", 0, "Shirt", 1, "ALL", 4, "ALL", 7, #6/1/2024#, 8, #6/30/2024#, 12, "Y", 13, "All", 14, "Y")
        Assert.Equal({"P/1", "S/1", "MR/1"}, Rows(L).Select(Function(R) R.Split("|"c)(2)).ToArray())
        Assert.Equal({"20.00", "15.00", "18.00"}, Rows(L).Select(Function(R) R.Split("|"c)(10)).ToArray())
    End Sub
End Class

Public Class QuotationTotalOutsideThePeriodTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub TheAdjustmentRowLeavesItsPriceBlank()
        ' From 15-Jun SQ/1 (10-Jun) lies outside the period, S/1 (16-Jun) took 5 of it: the
        ' quotation total is NULL, so price and amount stay blank.
        Dim L = Runner.Run("MixReport3", "loadSaleQuotationsPartyWiseDet", 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, #6/15/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "")
        Assert.Equal({"Q-6|16-06-2024|30-06-2024|S/1||Shirt|Pcs||5.00|5.00||"}, Rows(L))
        L = Runner.Run("MixReport3", "loadSaleQuotationPartyParaWiseOpenDet", 0, "Ram Traders", 1, "Q-6", 2, "Shirt", 3, #6/15/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, 6, 9, 1, 10, "Main Store", 11, "", 12, "Red", 13, "M", 14, "", 15, "", 16, "")
        Assert.Equal({"Q-6|16-06-2024|S/1||Shirt|Pcs||5.00|5.00||"}, Rows(L))
    End Sub
End Class

Public Class InventorySearchAmountsTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AlternateUnitsWithAmountsPriceTheLine()
        ' July's S/3: 1 Trouser at 1000 to Ram Traders (saved without an alternate quantity), in
        ' alternate units with gross amount: the price is the amount over the main quantity.
        Dim Inv As New List(Of Object) From {0, "Y", 20, "Ram Traders", 22, "<<---None--->>", 32, "<<---None--->>", 74, "Name", 75, "Name", 76, #6/1/2024#, 77, #7/31/2024#, 78, "Y", 109, "Alternate"}
        For i As Integer = 0 To 11
            Inv.AddRange({50 + i, i = 3, 62 + i, "--All Series--"})
        Next
        Dim L = Runner.Run("MixReport3", "LoadQuickSearchInventoryVch", Inv.ToArray())
        Assert.Equal({"02-07-2024|S/3||Ram Traders|1,000.00|Trouser||0.00||1,000.00|1,000.00"}, Rows(L))
    End Sub
End Class

Public Class TwoLinesAgainstOneQuotationTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EachAdjustingLineShowsItsOwnQuantity()
        ' On 12-Jun fixed sale quotation SQ/2 quotes Shyam and Sons 10 Shirt at 600; on 20-Jun sale
        ' S/9 takes 3 and then 2 of them on two lines: each line shows its own quantity, pending 7
        ' (4200 at 600), then 5 (3000).
        Dim Q As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE_QUOTATION, "SQ/2", #6/12/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 10.0, 600.0}}, Nothing)
        Q.Rectype = GetVchRectypeID(SALE_QUOTATION, "Fixed Mode", "").newRectypeID
        Dim Code As Long = New InventryVoucherUDT().SaveInvVoucher(Q, SALE_QUOTATION)
        Dim S As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/9", #6/20/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 3.0, 600.0}, New Object() {Co.Code("Shirt"), 2.0, 600.0}}, Nothing)
        S.RectypeAdjustID = Q.Rectype
        Call New InventryVoucherUDT().SaveInvVoucher(S, SALE)
        Dim RefCode As Long = CLng(MastersFixture.ReadValue("SELECT RefCode FROM VchItemRef WHERE Method = 1 AND VchCode = " & Code))
        Dim L = Runner.Run("MixReport3", "loadSaleQuotationsPartyWiseDet", 0, "Shyam and Sons", 1, "SQ/2", 2, "Shirt", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, RefCode, 9, Q.Rectype, 10, "Main Store", 11, "")
        Assert.Equal({"SQ/2|12-06-2024|12-06-2024|SQ/2||Shirt|Pcs|10.00|||600.00|6,000.00", "SQ/2|20-06-2024|20-06-2024|S/9||Shirt|Pcs||3.00|7.00|600.00|4,200.00",
                      "SQ/2|20-06-2024|20-06-2024|S/9||Shirt|Pcs||2.00|5.00|600.00|3,000.00"}, Rows(L))
        L = Runner.Run("MixReport3", "loadSaleQuotationsPartyParaWiseDet", 0, "Shyam and Sons", 1, "SQ/2", 2, "Shirt", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, RefCode, 9, Q.Rectype, 10, "Main Store", 11, "", 12, "", 13, "", 14, "", 15, "", 16, "")
        Dim Expected As String() = {"SQ/2|12-06-2024|SQ/2||Shirt|Pcs|10.00|||600.00|6,000.00", "SQ/2|20-06-2024|S/9||Shirt|Pcs||3.00|7.00|600.00|4,200.00", "SQ/2|20-06-2024|S/9||Shirt|Pcs||2.00|5.00|600.00|3,000.00"}
        Assert.Equal(Expected, Rows(L))
        L = Runner.Run("MixReport3", "loadSaleQuotationPartyParaWiseOpenDet", 0, "Shyam and Sons", 1, "SQ/2", 2, "Shirt", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Voucher", 6, "Main", 7, "Y", 8, RefCode, 9, Q.Rectype, 10, "Main Store", 11, "", 12, "", 13, "", 14, "", 15, "", 16, "")
        Assert.Equal(Expected, Rows(L))
    End Sub
End Class

''' <summary>
''' The parameterized closing columnar with amounts, on MrpAndParameterCompany: each size row's Total Amt
''' is that row's own stock value, not a running sum over the item's rows.
''' </summary>
Public Class ClAutoConfiguredAmountTests
    Implements IClassFixture(Of MrpAndParameterCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(Count:=160, FooterCells:=100, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MrpAndParameterCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EachSizeRowShowsItsOwnTotalAmount()
        ' As on 30-Jun, all at 450: L holds 7 Blue and 1 Red (3,600), M 2 Blue and 9 Red (4,950).
        Dim L = Runner.Run("MixReport3", "loadClAutoConfigured1", 0, "ALL", 3, "ALL", 6, #6/30/2024#, 7, 1, 10, "Y")
        Assert.Equal({"L|8.00|3,600.00", "M|11.00|4,950.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Where(Function(C, i) i = 4 Or i >= 7))).ToArray())
        Assert.Equal("8,550.00", Runner.Footer(8))
    End Sub
End Class
