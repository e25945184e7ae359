Imports GALRAZO

''' <summary>
''' The inventory reports of InvRepModule, BatchRepModule, SerialNoRepModule and StockValuationReport,
''' run as a report window runs them, on VoucherFixture's company with its June 2024
''' vouchers and the items' opening stock in Main Store (Shirt 10 at 450, Trouser 5.5 at 800), saved
''' through the item master. Costed as the program costs a saved voucher (ExternalVoucherUDT.AfterSaveRegenerate).
''' What screens outside this project write is inserted: the company record (books from
''' 1-Apr-2024), the batch (Shirt B-1 from Shyam and Sons, on P/1 and S/1) and serial numbers (Trouser T-1, T-2 on P/1, T-1 on S/1)
''' the voucher screen keeps, and the vouchers' approval mark. Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class CostedStockCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        ' The settings a new company starts with (quantities to 2 decimals, ...), which the fixture's
        ' year file lacks: CompanyFixture seeds them before the new company's files are opened.
        Dim Rs As New ADODB.Recordset
        Rs.Open("SELECT COUNT(*) FROM Configuration2", DatabaseHandles.Connection2)
        If Rs.Fields(0).Value = 0 Then Call New CreateCompDB().InsertDefaultMaster_Configuration2()
        AppGlobals.LoadCompanySettings()
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser"), Store As Long = Co.Code("Main Store")
        ' The items' opening stock in Main Store, saved again with it as the item master screen saves it.
        For Each I As Object() In {New Object() {"Shirt", 10.0, 450.0, 4500}, New Object() {"Trouser", 5.5, 800.0, 4400}}
            Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, I(0), I(1), I(2))
            Itm.MasterCode = Co.Code(I(0)) : Itm.MainOpnBal = I(3)
            ReDim Itm.OpnItm(0)
            Itm.OpnItm(0).MC = Store : Itm.OpnItm(0).MainQty = I(1) : Itm.OpnItm(0).Amt = I(3)
            Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Next
        For Each V As Object() In {New Object() {"P/1", PURCHASE, "GST Purchase"}, New Object() {"S/1", SALE, "GST Sale"}, New Object() {"SR/1", SALE_RETURN, "GST Sale"},
                                   New Object() {"PR/1", PURCHASE_RETURN, "GST Purchase"}, New Object() {"DN/1", MATERIAL_ISSUE, ""}, New Object() {"MR/1", MATERIAL_RECEIPT, ""},
                                   New Object() {"ST/1", STOCK_TRANSFER, ""}, New Object() {"SJ/1", STOCK_JOURNAL, ""}}
            Dim H As New InventryVoucherUDT.TranSaleVchHeaderDetails
            H.UserName = "Admin"
            If V(2) <> "" Then H.SalePurType = Co.Code(V(2))
            Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code(V(0)), V(1), H)
        Next
        ' The day-end stock ledger, first written when the vouchers were saved before the opening
        ' stock was there, is written again from the opening (the earliest date opens it).
        AppGlobals.BalanceRecalculator.UpdateLedgers(New Dictionary(Of Long, Date) From {{Shirt, Date.MinValue}, {Trouser, Date.MinValue}})
        ' The mark of an approved voucher (tran1.V40), which the registers read and the voucher
        ' screens write; nothing in this project writes it.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V40 = -1")
        Batch("P/1", PURCHASE, #6/15/2024#, Shirt, 20, 450)
        Batch("S/1", SALE, #6/16/2024#, Shirt, -5, 600)
        Serial("P/1", PURCHASE, #6/15/2024#, Trouser, "T-1", 1, 800)
        Serial("P/1", PURCHASE, #6/15/2024#, Trouser, "T-2", 1, 800)
        Serial("S/1", SALE, #6/16/2024#, Trouser, "T-1", -1, 1000)
    End Sub

    Private Sub Batch(ByVal VchNo As String, ByVal VchType As Integer, ByVal Dated As Date, ByVal Item As Long, ByVal Qty As Double, ByVal Price As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, MfgDated, ExpDated, BatchNo, SupplierName, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, 'B-1', ?, ?, ?, 1, 1, ?, ?, ?, 1)",
            New Object() {Co.Code(VchNo), VchType, VchNo, Dated, #5/1/2024#, #4/30/2025#, Co.Code("Shyam and Sons"), Co.Code("Main Store"), Item, Qty, Price, Qty * Price})
    End Sub

    Private Sub Serial(ByVal VchNo As String, ByVal VchType As Integer, ByVal Dated As Date, ByVal Item As Long, ByVal SerialNo As String, ByVal Qty As Double, ByVal Price As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemSerialNumer (VchCode, VchType, VchNo, Dated, SerialNo, ItemCode, MCCode, VchItemSN, GridSN, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, 2, 1, ?, ?, ?, 1)",
            New Object() {Co.Code(VchNo), VchType, VchNo, Dated, SerialNo, Item, Co.Code("Main Store"), Qty, Price, Qty * Price})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class InventoryReportTests
    Implements IClassFixture(Of CostedStockCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs report Proc of class Reports as a report window does (see ReportRunner), the unset filters "N", MasterType the report's name.</summary>
    Private Function Run(ByVal Reports As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run(Reports, Proc, Filters.Concat({"MasterType", Proc.Replace("load", ""), "Reptype", 0}).ToArray()) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

    ''' <summary>The footer's cells up to the list's last column, joined by "|".</summary>
    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function

    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    <Fact>
    Public Sub StockStatusShowsTheClosingStock()
        ' Shirt: 10 opening, +20 P/1, -5 S/1, +1 SR/1, -2 DN/1, +3 MR/1, +1 SJ/1 = 28, 4 of them moved
        ' to Shop by ST/1. Trouser: 5.5 opening, +10, -2, -1 PR/1, -1, +3, -2 used by SJ/1 = 12.5, 2 in Shop.
        Dim L = Run("InvRepModule", "loadBalanceOnly", 0, "ALL", 3, "ALL", 6, T, 9, "Name", 10, "Y", 13, "Y", 16, "Closing Bal.")
        Assert.Equal("Item Details|Main Qty|Price|Main Unit|Amount", Columns(L))
        Assert.Equal({"Shirt|28.00|490.30|Pcs|13,728.45", "Trouser|12.50|800.00|Pcs|10,000.00"}, Rows(L))
        Assert.Equal("Report as on : 30-06-2024", Labels("Lbl_Header3").Text)
        L = Run("InvRepModule", "loadStock_Status_Grouped", 0, "ALL", 2, "ALL", 5, T, 6, "Name")
        Assert.Equal({"Garments|40.50", "General|0.00"}, Rows(L))
        L = Run("InvRepModule", "loadStock_Hierarchical_balance", 0, "ALL", 2, "ALL", 4, T, 5, "Name", 6, "Y", 7, "Y", 9, "Closing Bal.")
        Assert.Equal(" Garments||40.50|585.32|23,705.42", Row(L, 0))
        Assert.Equal({"  Shirt|Pcs|28.00|489.48|13,705.42", "  Trouser|Pcs|12.50|800.00|10,000.00"}, Rows(L).Skip(2).ToArray())
        L = Run("InvRepModule", "loadStockStatusColumnar", 0, "ALL", 3, T, 5, "Name", 6, "Main")
        Assert.Equal("Item Detail|Main Unit|Main Store|Shop|Total Stock", Columns(L))
        Assert.Equal({"Shirt|Pcs|24.00|4.00|28.00", "Trouser|Pcs|10.50|2.00|12.50"}, Rows(L))
        Assert.Equal("||34.50|6.00|40.50", Totals(L))
        L = Run("InvRepModule", "loadOpeningStockAlphabeticalColumnar", 0, "ALL", 3, T, 5, "Name", 6, "Main")
        Assert.Equal({"Shirt|Pcs|24.00|4.00|28.00", "Trouser|Pcs|10.50|2.00|12.50"}, Rows(L))
        L = Run("InvRepModule", "loadClosingStockMCWise", 0, "ALL", 3, "ALL", 6, T, 7, "Name", 9, "Y")
        Assert.Equal({"Main Store|34.50", "Shop|6.00"}, Rows(L))
        L = Run("InvRepModule", "loadStockStatusHSNCodeWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 10, "ALL")
        Assert.Equal({"6205|15.50|44.00|19.00|40.50"}, Rows(L))
        ' Before the books begin the stock is the opening stock.
        L = Run("InvRepModule", "loadBalanceOnly", 0, "ALL", 3, "ALL", 6, #3/31/2024#, 9, "Name", 10, "Y", 16, "Closing Bal.")
        Assert.Equal({"Shirt|10.00|Pcs", "Trouser|5.50|Pcs"}, Rows(L))
    End Sub

    <Fact>
    Public Sub StockStatusDetailedSplitsTheMovements()
        ' In: SR/1, MR/1, SJ/1 and ST/1's arrival in Shop; out: DN/1, PR/1, SJ/1's consumption and
        ' ST/1's departure from Main Store. Amounts are the lines' stock values (tran2.v151).
        Dim L = Run("InvRepModule", "loadStockStatusDetailes", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "ALL", 10, "Y", 11, "Y", 16, "Main", "NewMasterType", "StockStatusDetailed")
        Assert.Equal("Item Details|Unit|Op. Qty|Price|Op. Amt.|Qty. Purc|Price|Purc. Amt.|Qty. In|Price|Qty. In Amt.|Qty. Sale|Price|Sale. Amt.|Qty. Out|Price|Qty. Out Amt.|Cl. Qty|Price|Cl. Amt.", Columns(L))
        Assert.StartsWith("Shirt|Pcs|10.00|450.00|4,500.00|20.00|450.00|9,000.00|9.00|594.44|5,350.00|5.00|600.00|3,000.00|6.00|", Row(L, 0))
        Assert.StartsWith("Trouser|Pcs|5.50|800.00|4,400.00|10.00|800.00|8,000.00|5.00|800.00|4,000.00|2.00|1,000.00|2,000.00|6.00|", Row(L, 1))
        Assert.StartsWith("||15.50||8,900.00|30.00||17,000.00|14.00||9,350.00|7.00||5,000.00|12.00||", Totals(L))
        Assert.EndsWith("|40.50||23,728.45", Totals(L))
        Assert.Equal("Stock Status (Detailed)", Labels("LableHading").Text)
        Run("InvRepModule", "loadStockStatusDetailes", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "ALL", 16, "Main", "NewMasterType", "ConsolidatedSummaryItemWise")
        Assert.Equal("Consolidated Summary Item Wise", Labels("LableHading").Text)
        L = Run("InvRepModule", "loadStockStatusDetaileslocationwise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "ALL", 10, "Y", 11, "Y", 14, "0", 16, "Main", "NewMasterType", "StockStatusDetailed")
        Assert.Equal(4, L.Items.Count)
        Assert.StartsWith("Shirt|Main Store|Pcs|10.00|450.00|4,500.00|20.00|", Row(L, 0))
        Assert.Equal("|Shop|Pcs|0.00|0.00|0.00|0.00|0.00|0.00|4.00|450.00|1,800.00|0.00|0.00|0.00|0.00|0.00|0.00|4.00|450.00|1,800.00", Row(L, 1))
        L = Run("InvRepModule", "loadClosingStockHierarchicalDetailed", 0, "ALL", 2, "ALL", 4, T, 5, F, 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("  Shirt|Pcs|10.00|450.00|4,500.00|29.00|494.83|14,350.00|11.00|545.45|6,000.00|28.00|489.48|13,705.42", Row(L, 2))
        ' Each amount column totals its own rows.
        Assert.Equal("||15.50||8,900.00|44.00||26,350.00|19.00||13,000.00|40.50||23,705.42", Totals(L))
    End Sub

    <Fact>
    Public Sub ItemLedgersRunTheBalanceVoucherByVoucher()
        Dim L = Run("InvRepModule", "loadItemWise", 0, "Shirt", 1, "ALL", 4, F, 5, T, 7, "Y", 10, "Y")
        Assert.Equal("Date|Type|Vch No|Particular|Pcs (In)|Pcs (Amt. In)|Pcs (Out)|Pcs (Amt. Out)|Pcs (Balance)", Columns(L))
        Assert.Equal({"15-06-2024||P/1|Shyam and Sons|20.00|9,000.00|||30.00", "16-06-2024||S/1|Ram Traders|||5.00|3,000.00|25.00",
                      "17-06-2024||SR/1|Ram Traders|1.00|600.00|||26.00", "18-06-2024||MR/1|Shyam and Sons|3.00|1,350.00|||29.00",
                      "18-06-2024||DN/1|Ram Traders|||2.00|1,200.00|27.00", "19-06-2024||ST/1|Shop|4.00|1,800.00|||31.00",
                      "19-06-2024||SJ/1|Main Store|1.00|1,600.00|||32.00", "19-06-2024||ST/1|Main Store|||4.00|1,800.00|28.00"}, Rows(L))
        Assert.Equal("Opn Bal : 10.00(Pcs) , Amt : 4,500.00 /- ", Labels("Lbl_Header5").Text)
        Assert.Contains("28.00(Pcs)", Labels("Lbl_Footer4").Text)
        ' The day book leaves the transfer, which moves nothing over all centres, out.
        L = Run("InvRepModule", "loadItemDayBook", 0, "Shirt", 1, F, 2, T, 3, "Name")
        Assert.Equal({"30.00", "25.00", "26.00", "24.00", "27.00", "28.00"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.SubItems(6).Text).ToArray())
        Assert.Equal("||||25.00|7.00|", Totals(L))
        L = Run("InvRepModule", "loadItemMCLedger", 0, "Shirt", 1, F, 2, T, 3, "ALL", 6, "Name", 7, "Y")
        Assert.Equal(8, L.Items.Count)
        Assert.Equal("19-06-2024||SJ/1|Main Store|1.00|1,600.00|||28.00", Row(L, 7))
        Assert.Equal("||||29.00|14,350.00|11.00|6,000.00|", Totals(L))
        ' The bin ledgers: these lines have no bin.
        L = Run("InvRepModule", "loadStockLedgerBinWiseItem", 1, T, 2, "Shirt", 3, "ALL", 7, "Y")
        Assert.Equal("19-06-2024|SJ/1|||1.00||18.00", Row(L, 7))
        L = Run("InvRepModule", "loadStockLedgerItemWiseBin", 0, F, 1, T, 3, "ALL", 7, "Y")
        Assert.Equal("||||44.00|19.00|", Totals(L))
        ' A period with no vouchers.
        L = Run("InvRepModule", "loadItemWise", 0, "Shirt", 1, "ALL", 4, #7/1/2024#, 5, #7/31/2024#, 7, "Y", 10, "Y")
        Assert.Empty(Rows(L))
    End Sub

    <Fact>
    Public Sub DayBookAndRegistersListTheVouchers()
        Dim L = Run("InvRepModule", "loadInventoryDayBook", 0, F, 1, T, 2, "Name", 3, "Name", 14, "Main")
        Assert.Equal("15-06-2024|PUR|P/1|Shyam and Sons|Shirt|20.00|Pcs", Row(L, 0))
        Assert.Equal("19-06-2024||SJ/1|Item Generated|Shirt|1.00|Pcs", Row(L, 10))
        ' The net movement: 40.5 closing less 15.5 opening.
        Assert.Equal("|||||25.00|", Totals(L))
        L = Run("InvRepModule", "loadInvRegStdSalesRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name")
        Assert.Equal({"16-06-2024|S/1|Ram Traders|Shirt|GST Sale|5.00|Pcs|0.00||0.00|", "16-06-2024|S/1|Ram Traders|Trouser|GST Sale|2.00|Pcs|0.00||0.00|"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdSalesReturnRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name")
        Assert.Equal({"17-06-2024|SR/1|Ram Traders|Shirt|GST Sale|1.00|Pcs"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdPurchaseRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name")
        Assert.Equal({"15-06-2024|P/1|Shyam and Sons|Shirt|GST Purchase|20.00|Pcs", "15-06-2024|P/1|Shyam and Sons|Trouser|GST Purchase|10.00|Pcs"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdPurchaseReturnRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name")
        Assert.Equal({"17-06-2024|PR/1|Shyam and Sons|Trouser|GST Purchase|1.00|Pcs"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdStockDeliveryNoteRegister", 0, "ALL", 3, "ALL", 6, "ALL", 7, "--All Series--", 8, F, 9, T, 10, "Name", 19, "Main")
        Assert.Equal({"18-06-2024|DN/1|Ram Traders|Shirt|2.00|Pcs", "|||Trouser|1.00|Pcs"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdStockTransferRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y")
        Assert.Equal({"19-06-2024|ST/1|Main Store / Shop|Shirt|4.00|Pcs", "|||Trouser|2.00|Pcs"}, Rows(L))
        L = Run("InvRepModule", "loadInvRegStdStockJournalRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y")
        Assert.Equal({"19-06-2024|SJ/1|Shirt|Pcs|Main Store|1.00|", "||Trouser|Pcs|Main Store||2.00"}, Rows(L))
        ' All registers: the stock vouchers and the orders (SO/1, PO/1), quantities signed.
        L = Run("InvRepModule", "loadInventoryALLRegisters", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 20, "Main")
        Assert.Equal(20, L.Items.Count)
        Assert.Equal("16-06-2024|S/1|Ram Traders|Shirt|GST Sale|-5.00|Pcs", Row(L, 2))
        ' The material centre register, Main Store: every line of the centre, orders included.
        L = Run("InvRepModule", "loadMCRegister", 0, "Main Store", 1, F, 2, T, 3, "Name", 4, "Name")
        Assert.Equal("19-06-2024||ST/1||Shirt|||4.00|Pcs", Row(L, 10))
        Assert.Equal("|||||98.00||19.00|", Totals(L))
        ' The bill sundry ledger: packing charges of P/1 and S/1.
        L = Run("InvRepModule", "loadBillSundryLedger", 0, "Packing Charges", 1, F, 2, T, 3, "Name", 5, "All")
        Assert.Equal({"15-06-2024|P/1|Shyam and Sons|0.00 %|0.00|||200.00|", "16-06-2024|S/1|Ram Traders|0.00 %|0.00|100.00|||"}, Rows(L))
        ' A month with no vouchers.
        L = Run("InvRepModule", "loadInvRegStdSalesRegister", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #5/1/2024#, 7, #5/31/2024#, 8, "Name")
        Assert.Empty(Rows(L))
    End Sub

    <Fact>
    Public Sub ReportsOfVouchersTheCompanyHasNoneOfListNothing()
        ' Gate passes, indents, weigh bridge and job work slips, stock taking, bundles, bins, negative
        ' or unmoved stock, on-account batch and serial entries, duplicate serials: none in the fixture.
        For Each R As Object() In {
            New Object() {"InvRepModule", "loadGatePassOutRegister", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y"},
            New Object() {"InvRepModule", "loadGatePassRegister", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y"},
            New Object() {"InvRepModule", "loadIndentRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 5, "ALL"},
            New Object() {"InvRepModule", "loadInvRegStdWeighBridgeReg", 0, "ALL", 3, "ALL", 6, "--All Series--", 7, F, 8, T, 9, "Name", 10, "Name"},
            New Object() {"InvRepModule", "loadInvRegStdJobWorkTransferRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y"},
            New Object() {"InvRepModule", "LoadPSTRegister", 0, "--All Series--", 1, F, 2, T, 4, "Name"},
            New Object() {"InvRepModule", "loadBundlingItems", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Name", 12, "Main"},
            New Object() {"InvRepModule", "loadCheckNegativeStock", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name", 9, "Main"},
            New Object() {"InvRepModule", "loadUnmovedItems", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name"},
            New Object() {"InvRepModule", "loadBinWiseItemWise", 0, T, 1, "ALL", 4, "ALL", 7, "Y"},
            New Object() {"BatchRepModule", "loadOnAccBatchEntry", 0, F, 1, T, 2, "ALL"},
            New Object() {"SerialNoRepModule", "loadOnAccSrNoEntry", 0, F, 1, T, 2, "ALL"},
            New Object() {"SerialNoRepModule", "loadItemSerialNoDuplicate", 0, "ALL", 3, T}}
            Dim L = Run(CStr(R(0)), CStr(R(1)), R.Skip(2).ToArray())
            Assert.True(L.Columns.Count > 0, CStr(R(1)))
            Assert.Empty(Rows(L))
        Next
    End Sub

    <Fact>
    Public Sub UnmovedItemsAreThoseNoStockVoucherMoved()
        ' 20-Jun holds only the orders SO/1 and PO/1 of Shirt and Trouser, which move no stock:
        ' both are unmoved, listed with their opening quantities.
        Dim L = Run("InvRepModule", "loadUnmovedItems", 0, #6/20/2024#, 1, #6/20/2024#, 2, "ALL", 5, "ALL", 8, "Name")
        Assert.Equal({"Shirt|10.00|Pcs", "Trouser|5.50|Pcs"}, Rows(L))
        Assert.Equal("|15.50|", Totals(L))
        ' 15-Jun holds the purchase P/1 of both.
        Assert.Empty(Rows(Run("InvRepModule", "loadUnmovedItems", 0, #6/15/2024#, 1, #6/15/2024#, 2, "ALL", 5, "ALL", 8, "Name")))
    End Sub

    <Fact>
    Public Sub SummariesCountEachKindOfMovement()
        Dim L = Run("InvRepModule", "loadMonthlySummaryHorizontal", 0, "ALL", 3, "ALL", 6, "June", 7, "June", 8, "Name", 9, "Main")
        Assert.Equal({"Shirt|Main|Pcs|10.00|29.00|11.00|28.00", "Trouser|Main|Pcs|5.50|15.00|8.00|12.50"}, Rows(L))
        L = Run("InvRepModule", "loadTransactionSummary", 0, "ALL", 4, "Name", 5, F, 6, T, 7, "ALL")
        Assert.StartsWith("Item Details|Unit|Opening Bal.|Sale|Sale Rt.|Purchase|Purc. Rt.|Mat. Iss.|Mat. Rt.|Stk. Trs.(In)|Stk. Trs.(Out)|Journal (In)|Journal (Out)|", Columns(L))
        Assert.Equal({"Shirt|Pcs|10.00|5.00|1.00|20.00||2.00|3.00|4.00|4.00|1.00||||||28.00", "Trouser|Pcs|5.50|2.00||10.00|1.00|1.00|3.00|2.00|2.00||2.00|||||12.50"}, Rows(L))
        ' Item wise discount leaves sales and purchases out, as its query says; no line has a discount.
        L = Run("InvRepModule", "loadItemWiseDiscount", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name")
        Assert.Equal("18-06-2024|DN/1|Ram Traders|Shirt|2.00|0+0+0+0+0|0.00%|1,200.00|0.00", Row(L, 0))
        Assert.DoesNotContain(Rows(L), Function(R) R.Contains("|S/1|") OrElse R.Contains("|P/1|"))
    End Sub

    <Fact>
    Public Sub ItemWiseDiscountOfAPartyCategoryOrOfSelectedPartiesListsOnlyTheirLines()
        ' Category Regulars holds Ram Traders alone, as does the selection of parties: of the
        ' month's lines, DN/1's and SR/1's.
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = "Regulars", .PrintName = "Regulars", .MasterType = MasterConfig.eMasterType.AccountCategory}, "Admin"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code("Ram Traders") & ", 1, " & Co.Config.AfterSaveMasterCode & ")")
        Dim Ram As String() = {"18-06-2024|DN/1|Ram Traders|Shirt|2.00|0+0+0+0+0|0.00%|1,200.00|0.00", "|||Trouser|1.00|0+0+0+0+0|0.00%|1,000.00|0.00",
                               "17-06-2024|SR/1|Ram Traders|Shirt|1.00|0+0+0+0+0|0.00%|600.00|0.00"}
        Assert.Equal(Ram, Rows(Run("InvRepModule", "loadItemWiseDiscount", 0, F, 1, T, 2, "ALL", 5, "CATEGORY", 7, "Regulars", 8, "Name")))
        Assert.Equal("Party Category : Regulars", Labels("Lbl_Header5").Text)
        Dim Before As String = AppGlobals.TempSelectedAccount
        AppGlobals.TempSelectedAccount = CStr(Co.Code("Ram Traders"))
        Try
            Assert.Equal(Ram, Rows(Run("InvRepModule", "loadItemWiseDiscount", 0, F, 1, T, 2, "ALL", 5, "SELECTED", 8, "Name")))
            Assert.Equal("Party Selected : " & Co.Code("Ram Traders"), Labels("Lbl_Header5").Text)
        Finally
            AppGlobals.TempSelectedAccount = Before
        End Try
    End Sub

    <Fact>
    Public Sub FIFOAgeingByAlternateUnitNamesTheAlternateUnit()
        ' Shirt and Trouser count in Box as their alternate unit, and hold none of it.
        AppGlobals.NoOfSlab = 0
        Assert.Equal({"Shirt|0.00|Box", "Trouser|0.00|Box"}, Rows(Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ALL", 6, T, 8, "Name", 9, "Alternate")))
    End Sub

    <Fact>
    Public Sub AgeingReportsBucketTheStockByDays()
        ' The slabs a report window sets: 0-12 and 13-30 days.
        AppGlobals.NoOfSlab = 2 : AppGlobals.StartSlab1 = 0 : AppGlobals.EndSlab1 = 12 : AppGlobals.StartSlab2 = 13 : AppGlobals.EndSlab2 = 30
        ' First in, first out: Shirt's 28 are the 8 received on 18 and 19 June and 20 of P/1 (15 June).
        Dim L = Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ALL", 6, T, 8, "Name", 9, "Main")
        Assert.Equal("Item Details|Closing Qty|Unit|(0-12) Days|(13-30) Days|(>= 31) Days", Columns(L))
        Assert.Equal({"Shirt|28.00|Pcs|8.00|20.00| ", "Trouser|12.50|Pcs|5.00|7.50| "}, Rows(L))
        L = Run("InvRepModule", "loadClosingStockSupplierwise", 0, "ALL", 3, "ALL", 6, T, 7, "N", 9, "Name", 10, "Y")
        Assert.Equal({"||Trouser|12.50|Pcs|", "19-06-2024|ST/1|Trouser|2.00||11", "18-06-2024|MR/1|Shyam and Sons|3.00||12", "15-06-2024|P/1|Shyam and Sons|7.50||15"}, Rows(L).Skip(6).ToArray())
        L = Run("BatchRepModule", "LoadBatchAgeing", 0, "ALL", 3, "ALL", 6, "ALL", 7, F, 8, T, 9, T, 11, "Name")
        Assert.Equal({"Shirt|Main Store|B-1|15.00|Pcs|15.00|15.00|0.00|0.00|0.00|0.00|0.00"}, Rows(L))
        ' By manufacturing date (1-May-2024, so 60 days old on 30 June): each row names the batch's
        ' location under its own column, the item above it unless one item is asked for.
        L = Run("BatchRepModule", "LoadBatchAgeing", 0, "ALL", 3, "ALL", 6, "Batch Manufacturing Date", 7, #4/1/2024#, 8, T, 9, T, 11, "Name")
        Assert.Equal("Item Details|Location|Batch No|Total Qty|Unit|Pending|(0-30) Days|(31-60) Days|(61-90) Days|(91-120) Days|(121-150) Days|>=151Days", Columns(L))
        Assert.Equal({"Shirt|Main Store|B-1|15.00|Pcs|15.00|0.00|15.00|0.00|0.00|0.00|0.00"}, Rows(L))
        Assert.Equal("|||15.00||15.00|0.00|15.00|0.00|0.00|0.00|0.00", Totals(L))
        L = Run("BatchRepModule", "LoadBatchAgeing", 0, "ONE", 2, "Shirt", 3, "ALL", 6, "Batch Manufacturing Date", 7, #4/1/2024#, 8, T, 9, T, 11, "Name")
        Assert.Equal("Location|Batch No|Total Qty|Unit|Pending|(0-30) Days|(31-60) Days|(61-90) Days|(91-120) Days|(121-150) Days|>=151Days", Columns(L))
        Assert.Equal({"Main Store|B-1|15.00|Pcs|15.00|0.00|15.00|0.00|0.00|0.00|0.00"}, Rows(L))
        ' Serial ageing: a row for each day a serial's running quantity is not nil (T-1 came and went).
        L = Run("SerialNoRepModule", "LoadSerialAgeing", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, T, 10, "Name")
        Assert.Equal({"Trouser|T-1|15-06-2024|1.00|Pcs|1.00|0.00|0.00|0.00|0.00|0.00", "|T-2|15-06-2024|1.00|Pcs|1.00|0.00|0.00|0.00|0.00|0.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub BatchReportsFollowBatchB1()
        Dim L = Run("BatchRepModule", "loadItemBatchNoStk1", 0, T, 1, "ALL", 6, "Y")
        Assert.Equal({"Shirt|15.00|B-1|15.00"}, Rows(L))
        ' Without the main quantity columns (filter 6) the batch is listed as long as it holds stock:
        ' with its alternate quantities (Shirt has no alternate unit: 0.00), or with no quantity at
        ' all; B-2, its 3 received on P/1 all sold on S/1, is left out as with them.
        DatabaseHandles.Connection2.Execute("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, MfgDated, ExpDated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (" &
                                            Co.Code("P/1") & ", " & PURCHASE & ", 'P/1', #15-Jun-2024#, #01-May-2024#, #30-Apr-2025#, 'B-2', " & Co.Code("Main Store") & ", " & Co.Code("Shirt") & ", 1, 2, 3, 450, 1350, 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, MfgDated, ExpDated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3, PostApprovalStatus) VALUES (" &
                                            Co.Code("S/1") & ", " & SALE & ", 'S/1', #16-Jun-2024#, #01-May-2024#, #30-Apr-2025#, 'B-2', " & Co.Code("Main Store") & ", " & Co.Code("Shirt") & ", 1, 2, -3, 600, -1800, 1)")
        Try
            Assert.Equal({"Shirt|15.00|B-1|15.00"}, Rows(Run("BatchRepModule", "loadItemBatchNoStk1", 0, T, 1, "ALL", 6, "Y")))
            L = Run("BatchRepModule", "loadItemBatchNoStk1", 0, T, 1, "ALL", 7, "Y")
            Assert.Equal("Item Name|Total Alt. Qty|Batch No|Batch Alt. Qty", Columns(L))
            Assert.Equal({"Shirt|0.00|B-1|0.00"}, Rows(L))
            Assert.Equal({"Shirt|B-1"}, Rows(Run("BatchRepModule", "loadItemBatchNoStk1", 0, T, 1, "ALL")))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM BatchDetails WHERE BatchNo = 'B-2'")
        End Try
        L = Run("BatchRepModule", "loadBatchRefDtl", 0, F, 1, T, 2, "Y", 3, "Shirt", 5, "B-1")
        Assert.Equal({"15-06-2024|P/1||Shyam and Sons|20.00", "16-06-2024|S/1||Ram Traders|15.00"}, Rows(L))
        Assert.StartsWith("Closing Bal. : 15.00 (Pcs)", Labels("Lbl_Footer2").Text)
        ' It expires on 30 April 2025: nothing expired at the end of June, the receipt of P/1 after.
        L = Run("BatchRepModule", "loadBatchExp", 2, "ALL", 5, "Name", 6, T)
        Assert.Empty(Rows(L))
        L = Run("BatchRepModule", "loadBatchExp", 2, "ALL", 5, "Name", 6, #5/1/2025#)
        Assert.Equal({"Shirt|Pcs|B-1|01-05-2024|30-04-2025||15-06-2024|20.00|0.00|20.00"}, Rows(L))
        ' One row for the batch, with the supplier's balance of it: 20 in by P/1 less 5 out by S/1.
        L = Run("BatchRepModule", "loadSupplierBatchNoStk", 0, T, 1, "ALL", 4, "ALL", 9, "Y")
        Assert.Equal({"Shyam and Sons|Shirt|Main Store|B-1|15.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub SerialReportsShowTheSerialInStock()
        Dim L = Run("SerialNoRepModule", "loadItemSerialNoStk", 0, "ALL", 3, T, 4, "ALL", 7, "Y")
        Assert.Equal({"Trouser|Main Store|1.00|T-2|1.00"}, Rows(L))
        L = Run("SerialNoRepModule", "loadSupplierSerialNoStk", 0, "ALL", 3, "ALL", 6, T, 7, "Y")
        Assert.Equal({"|Trouser|Main Store|T-2"}, Rows(L))
        ' Before the purchase no serial is in stock.
        L = Run("SerialNoRepModule", "loadItemSerialNoStk", 0, "ALL", 3, #6/14/2024#, 4, "ALL", 7, "Y")
        Assert.Empty(Rows(L))
    End Sub

    <Fact>
    Public Sub StockValuationReportHandsOnToTheCoreReportGlobals()
        ' The report globals live in AppGlobals; StockValuationReport.ReportOptions reads and writes them.
        Dim Svr As Type = GetType(StockValuationReport)
        Dim Options As Type = Svr.GetNestedType("ReportOptions")
        AppGlobals.reportAbort = True
        Assert.True(Options.GetProperty("reportAbort").GetValue(Nothing))
        Options.GetProperty("reportAbort").SetValue(Nothing, False)
        Assert.False(AppGlobals.reportAbort)
        Assert.Equal(AppGlobals.Comp_BooksFrom_Roman, Options.GetProperty("Comp_BooksFrom_Roman").GetValue(Nothing))
        ' The group codes the reports filter on: a group and every group under it.
        Dim Codes As String = Svr.GetMethod("GroupCodeWithUnderGroup").Invoke(Nothing, New Object() {"Garments"})
        Assert.StartsWith(Co.Code("Garments") & ",", Codes)
    End Sub

    <Fact>
    Public Sub RefreshWhileLoadingOnlyStopsTheLoad()
        ' A second call with Refresh checked while a load is flagged raises the stop flags and returns.
        Dim Reports As Type = GetType(InvRepModule)
        Dim L As New Windows.Forms.ListView
        L.Columns.Add("kept")
        Dim Args As Object() = {New Windows.Forms.Label, New Windows.Forms.ProgressBar, L, New ArrayList, New String(49) {}, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label,
                                New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New String() {},
                                New Windows.Forms.CheckBox With {.Checked = True}, True, "StockStatusDetailed"}
        AppGlobals.reportAbort = False
        Reports.GetMethod("loadStockStatusDetailes").Invoke(Activator.CreateInstance(Reports), Args)
        Assert.True(AppGlobals.reportAbort)
        Assert.Equal("kept", L.Columns(0).Text)
        AppGlobals.reportAbort = False
    End Sub
End Class

''' <summary>
''' Reports of an item kept in two stores, on the working company (CompanyFixture.MakeWorking) with,
''' saved through MasterConfig, unit Pcs, item group Hardware, store Shop, parties Ram Traders and
''' Shyam and Sons, and items Nut (10 opening in Main Store at 50) and Bolt (opening 60 in Main
''' Store and 40 in Shop, each at 5); through InventryVoucherUDT, regenerated as the program
''' regenerates a saved voucher, in June 2024: P/1 (15th) 10 Nut into Shop at 60, S/1 (20th) 4 out
''' of Main Store at 80, then P/2 (10th) 5 into Main Store at 55 and S/2 (16th) 3 out of Shop at 80;
''' P/3 (10th) 10 Bolt into Main Store at 5, S/3 (20th) 5 Bolt out of Shop at 8, and in August S/4
''' (5th) 10 Bolt out of Main Store at 8; gate passes in GPI/1 from Shyam and Sons and GPI/2 from
''' Ram Traders, out GPO/1 to Ram Traders.
''' </summary>
Public Class TwoStoresStockTests
    Private ReadOnly Runner As New ReportRunner()

    <Fact>
    Public Sub ReportsOfAnItemInTwoStoresCountEachStoreOnce()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Using Fx As New CompanyFixture
            Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
            AppGlobals.LoadCompanySettings()
            Dim C As MasterConfig = Co.Config
            Dim Save = Sub(Name As String, Ack As String)
                           Assert.Equal("Saved", Ack) : Co.Code(Name) = C.AfterSaveMasterCode
                       End Sub
            Save("Pcs", C.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
            Save("Hardware", C.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Hardware", .PrimaryGrp = True}, "Admin"))
            Save("Shop", C.SetMCMaster(New MasterConfig.udtMasterMC With {.Name = "Shop", .PrintName = "Shop", .Group = Co.Code("General")}, "Admin"))
            Save("Ram Traders", C.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116}, "Admin"))
            Save("Shyam and Sons", C.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Shyam and Sons", .PrintName = "Shyam and Sons", .UnderGrp = 117}, "Admin"))
            Dim Nut As New MasterConfig.udtMasterItem With {.Name = "Nut", .PrintName = "Nut", .UnderGrp = Co.Code("Hardware"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code("GST 12%"),
                                                           .MaintainStk = True, .MainOpnStkValue = 10, .MainOpnBal = 500}
            Nut.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 10, .Amt = 500}}
            Save("Nut", C.SetItemMaster(Nut, "Admin"))
            Dim Bolt As New MasterConfig.udtMasterItem With {.Name = "Bolt", .PrintName = "Bolt", .UnderGrp = Co.Code("Hardware"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code("GST 12%"),
                                                            .MaintainStk = True, .MainOpnStkValue = 100, .MainOpnBal = 500}
            Bolt.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 60, .Amt = 300}, New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Shop"), .MainQty = 40, .Amt = 200}}
            Save("Bolt", C.SetItemMaster(Bolt, "Admin"))
            For Each V As Object() In {New Object() {PURCHASE, "P/1", #6/15/2024#, "Shyam and Sons", 10.0, 60.0, "Shop"}, New Object() {SALE, "S/1", #6/20/2024#, "Ram Traders", 4.0, 80.0, "Main Store"},
                                       New Object() {PURCHASE, "P/2", #6/10/2024#, "Shyam and Sons", 5.0, 55.0, "Main Store"}, New Object() {SALE, "S/2", #6/16/2024#, "Ram Traders", 3.0, 80.0, "Shop"},
                                       New Object() {GATE_PASS_IN, "GPI/1", #6/17/2024#, "Shyam and Sons", 2.0, 60.0, "Main Store"}, New Object() {GATE_PASS_IN, "GPI/2", #6/18/2024#, "Ram Traders", 1.0, 60.0, "Main Store"},
                                       New Object() {GATE_PASS_OUT, "GPO/1", #6/18/2024#, "Ram Traders", 1.0, 60.0, "Main Store"}, New Object() {PURCHASE, "P/3", #6/10/2024#, "Shyam and Sons", 10.0, 5.0, "Main Store", "Bolt"},
                                       New Object() {SALE, "S/3", #6/20/2024#, "Ram Traders", 5.0, 8.0, "Shop", "Bolt"}, New Object() {SALE, "S/4", #8/5/2024#, "Ram Traders", 10.0, 8.0, "Main Store", "Bolt"}}
                Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), Co.Code(V(3)), If(V(0) = SALE, Co.Code("Local Sale"), If(V(0) = PURCHASE, Co.Code("Local Purchase"), 0)), {New Object() {Co.Code(If(V.Length > 7, V(7), "Nut")), V(4), V(5)}}, Nothing)
                H.SeriesCode = 4000 + V(0) : H.MatCent = Co.Code(V(6)) : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
                Call New ExternalVoucherUDT().AfterSaveRegenerate(New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True), V(0), H)
            Next
            Dim F As Date = #6/1/2024#, T As Date = #6/30/2024#
            ' The day book runs in date order: 10 + 5 (P/2), + 10 (P/1), - 3 (S/2), - 4 (S/1). Each
            ' store is valued at its stock ledger's average: Main Store 775 x 11/15 = 568.33, Shop
            ' 600 x 7/10 = 420; 988.33 in all.
            Dim L = Runner.Run("InvRepModule", "loadItemDayBook", 0, "Nut", 1, F, 2, T, 3, "Name")
            Assert.Equal({"P/2|15.00", "P/1|25.00", "S/2|22.00", "S/1|18.00"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.SubItems(2).Text & "|" & I.SubItems(6).Text).ToArray())
            Assert.Equal("Closing Balance : 18.00(Pcs) , Amount : 988.33", Runner.Labels("Lbl_Footer2").Text)
            ' Bolt opens with both stores' stock, 60 + 40 = 100 for 300 + 200: + 10 (P/3), - 5 (S/3).
            ' Closing: Main Store 70 and Shop 35, each at 5: 525.
            L = Runner.Run("InvRepModule", "loadItemDayBook", 0, "Bolt", 1, F, 2, T, 3, "Name")
            Assert.Equal({"P/3|110.00", "S/3|105.00"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.SubItems(2).Text & "|" & I.SubItems(6).Text).ToArray())
            Assert.Equal({"Material Centre : ALL", "Opening Balance : 100.00(Pcs) , Amount : 500.00", "Closing Balance : 105.00(Pcs) , Amount : 525.00"},
                         {Runner.Labels("Lbl_Header4").Text, Runner.Labels("Lbl_Header5").Text, Runner.Labels("Lbl_Footer2").Text})
            ' FIFO ageing values each store once, though Main Store comes again after Shop by date.
            ' Bolt: 100 opening + 10 (P/3, 20 days old) - 5 = 105, the 95 beyond the slabs the opening's.
            AppGlobals.NoOfSlab = 2 : AppGlobals.StartSlab1 = 0 : AppGlobals.EndSlab1 = 12 : AppGlobals.StartSlab2 = 13 : AppGlobals.EndSlab2 = 30
            Assert.Equal({"Bolt|105.00|525.00|Pcs| |10.00|95.00", "Nut|18.00|988.33|Pcs| |15.00|3.00"}, Rows(Runner.Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ALL", 6, T, 7, "Y", 8, "Name", 9, "Main")))
            ' Shop alone: Bolt its 40 opening less S/3's 5 (35 at 5); Nut no opening, P/1's 10 (15
            ' days old) less S/2's 3 (7 at 60).
            Assert.Equal({"Bolt|35.00|175.00|Pcs| | |35.00", "Nut|7.00|420.00|Pcs| |7.00| "}, Rows(Runner.Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ONE", 5, "Shop", 6, T, 7, "Y", 8, "Name", 9, "Main")))
            ' On 31 July Nut's 7 in Shop, of P/1 (46 days old), are beyond the slabs.
            Assert.Equal({"Bolt|35.00|175.00|Pcs| | |35.00", "Nut|7.00|420.00|Pcs| | |7.00"}, Rows(Runner.Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ONE", 5, "Shop", 6, #7/31/2024#, 7, "Y", 8, "Name", 9, "Main")))
            ' No slabs, on 15 June: Bolt 60 + 10 (P/3) = 70 at 5 in Main Store and, unmoved, its 40
            ' opening in Shop at 5: 110 for 550; Nut 10 + 5 (P/2) for 775 and 10 (P/1) for 600 in Shop.
            AppGlobals.NoOfSlab = 0
            Assert.Equal({"Bolt|110.00|550.00|Pcs", "Nut|25.00|1,375.00|Pcs"}, Rows(Runner.Run("InvRepModule", "LoadStockAgeingFIFOBasis", 0, "ALL", 3, "ALL", 6, #6/15/2024#, 7, "Y", 8, "Name", 9, "Main")))
            ' The day book from August opens with June's movement: Bolt 105 (Main Store 70 and Shop 35,
            ' at 5: 525), less S/4's 10: 95 for 475.
            L = Runner.Run("InvRepModule", "loadItemDayBook", 0, "Bolt", 1, #8/1/2024#, 2, #8/31/2024#, 3, "Name")
            Assert.Equal({"S/4|95.00"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.SubItems(2).Text & "|" & I.SubItems(6).Text).ToArray())
            Assert.Equal({"Opening Balance : 105.00(Pcs) , Amount : 525.00", "Closing Balance : 95.00(Pcs) , Amount : 475.00"}, {Runner.Labels("Lbl_Header5").Text, Runner.Labels("Lbl_Footer2").Text})
            ' The gate pass registers of one party, and of a party group.
            Assert.Equal({"18-06-2024|GPI/2|Ram Traders||1.00|Pcs|60.00"}, Rows(Runner.Run("InvRepModule", "loadGatePassRegister", 0, "ONE", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y")))
            Assert.Equal({"18-06-2024|GPO/1|Ram Traders||1.00|Pcs|60.00"}, Rows(Runner.Run("InvRepModule", "loadGatePassOutRegister", 0, "ONE", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y")))
            Assert.Equal({"17-06-2024|GPI/1|Shyam and Sons||2.00|Pcs|120.00"}, Rows(Runner.Run("InvRepModule", "loadGatePassRegister", 0, "GROUP", 1, "Sundry Creditors", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y")))
            Assert.Equal({"18-06-2024|GPO/1|Ram Traders||1.00|Pcs|60.00"}, Rows(Runner.Run("InvRepModule", "loadGatePassOutRegister", 0, "GROUP", 1, "Sundry Debtors", 3, "--All Series--", 4, F, 5, T, 6, "Name", 8, "Y")))
            ' Nut sold from both stores is one line for its party: 7 for 560; Bolt's August sale
            ' (S/4) is out of June's range.
            L = Runner.Run("SalePurchaseModule", "loadItemWise_PartyWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "Main", 13, "ItemWise", 14, "Net Sale")
            Assert.Equal({"********  Nut  ********  ||||", "Ram Traders|Pcs|7.00|560.00|80.00", "********  Bolt  ********  ||||", "Ram Traders|Pcs|5.00|40.00|8.00"}, Rows(L))
            Assert.Equal({"12.00", "600.00"}, {Runner.Footer(2), Runner.Footer(3)})
            Assert.Equal({"Nut|Pcs|7.00|560.00|80.00", "Bolt|Pcs|5.00|40.00|8.00"}, Rows(Runner.Run("SalePurchaseModule", "loadItemWise_PartyWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "Main", 13, "Summarized", 14, "Net Sale")))
            ' Party wise, item wise: one line for each of Ram Traders' items.
            Assert.Equal({"Ram Traders|Bolt|5.00|Pcs|8.00|40.00", "|Nut|7.00|Pcs|80.00|560.00"}, Rows(Runner.Run("SaleAnalysRepModule", "loadPartyWise_ItemWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 15, "Item Basic Amount")))
        End Using
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub
End Class

Public Class BatchCostingTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub FifoCostOfABatchTakesTheRestOfTheFirstReceiptAndThenTheNext()
        ' Stock valued first in, first out, as the company's settings screen sets it.
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V1 = 0 WHERE MasterCode = 6 AND MasterType = 6")
        ' Batch B-1 of Shirt also opens with 10 at 400, before P/1's 20 at 450; S/1 sold 5 of it.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, Dated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3) VALUES (0, 0, #01-Apr-2024#, 'B-1', ?, ?, 1, 1, 10, 400, 4000)", New Object() {Co.Code("Main Store"), Co.Code("Shirt")})
        ' 10 in hand: the 5 left of the opening at 400 and 5 of P/1 at 450, 4,250 or 425 each.
        Assert.Equal(425.0, New MasterService().ItemBatchCosting(Co.Code("Shirt"), Co.Code("Main Store"), #6/30/2024#, 10, "B-1"))
    End Sub
End Class

''' <summary>
''' Serial-number reports on CostedStockCompany plus, as the voucher screen keeps them, serial T-1 also
''' under Shirt on P/1 (MRP 999, first sale price 1,200) and Trouser's T-1 taken in again on MR/1
''' (18th); item Jacket kept by serial, bought 2.5 on P/2 (20th) with serials J-1 and J-2 and moved
''' 1 to Shop on ST/2 (21st) with J-1; item Cap kept by batch, bought 2.5 on P/3 (20th) with no batch.
''' </summary>
Public Class SerialNumberReportTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
        If Co.Code.ContainsKey("Jacket") Then Return
        For Each Name As String In {"Jacket", "Cap"}
            Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, Name, 0, 1500.0)
            Itm.SerialNoWise = (Name = "Jacket") : Itm.BatchWise = (Name = "Cap")
            Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
            Co.Code(Name) = Co.Config.AfterSaveMasterCode
        Next
        Co.Code("P/2") = VoucherFixture.SaveInv(Co, PURCHASE, "P/2", #6/20/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Jacket"), 2.5, 1500.0}}, Nothing)
        Co.Code("ST/2") = VoucherFixture.SaveInv(Co, STOCK_TRANSFER, "ST/2", #6/21/2024#, 0, 0, {New Object() {Co.Code("Jacket"), 1.0, 1500.0}}, Nothing, Co.Code("Shop"))
        Co.Code("P/3") = VoucherFixture.SaveInv(Co, PURCHASE, "P/3", #6/20/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Cap"), 2.5, 1500.0}}, Nothing)
        For Each S As Object() In {New Object() {"P/1", PURCHASE, #6/15/2024#, "Shirt", "Main Store", "T-1", 999, 1200}, New Object() {"MR/1", MATERIAL_RECEIPT, #6/18/2024#, "Trouser", "Main Store", "T-1", 0, 0},
                                   New Object() {"P/2", PURCHASE, #6/20/2024#, "Jacket", "Main Store", "J-1", 0, 0}, New Object() {"P/2", PURCHASE, #6/20/2024#, "Jacket", "Main Store", "J-2", 0, 0},
                                   New Object() {"ST/2", STOCK_TRANSFER, #6/21/2024#, "Jacket", "Shop", "J-1", 0, 0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemSerialNumer (VchCode, VchType, VchNo, Dated, SerialNo, ItemCode, MCCode, VchItemSN, GridSN, MainQty, MRP, SalePrice1, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, 1, 1, 1, ?, ?, 1)",
                New Object() {Co.Code(S(0)), S(1), S(0), S(2), S(5), Co.Code(S(3)), Co.Code(S(4)), S(6), S(7)})
        Next
    End Sub

    <Fact>
    Public Sub DuplicateSerialsSumEachSerialOnceUpToTheDate()
        ' Shown per serial: the bought quantity up to the date (sales left out), each row once. On
        ' the 17th Trouser's T-1 has only P/1; supplier and MRP are asked for but not kept by the
        ' company, so they take no column and the first sale price stays under its own.
        Dim L = Runner.Run("SerialNoRepModule", "loadItemSerialNoDuplicate", 0, "ALL", 3, #6/17/2024#, 5, "Y", 8, "Y", 9, "Y", 13, "Y")
        Assert.Equal("Item Name|Main Qty|Serial No|Main Qty|||", Columns(L))
        Assert.Equal({"Shirt|1.00|T-1|1.00|1,200.00|0.00|0.00", "Trouser|1.00|T-1|1.00|0.00|0.00|0.00"}, Rows(L))
        ' By the 30th MR/1 adds the second.
        Assert.Equal({"Shirt|1.00|T-1|1.00", "Trouser|1.00|T-1|2.00"}, Rows(Runner.Run("SerialNoRepModule", "loadItemSerialNoDuplicate", 0, "ALL", 3, #6/30/2024#, 5, "Y")))
    End Sub

    <Fact>
    Public Sub OnAccountEntriesListEveryUnmatchedQuantity()
        ' P/2: 2.5 bought, 2 serials, 0.5 over. ST/2 moves 1 out and 1 in (0 in all) with 1 serial.
        Dim L = Runner.Run("SerialNoRepModule", "loadOnAccSrNoEntry", 0, #6/20/2024#, 1, #6/30/2024#, 2, "ALL", 5, "N")
        Assert.Equal({"20-06-2024||P/2|Shyam and Sons|Jacket|2.50||2.00|0.50", "21-06-2024||ST/2|Shop|Jacket|||1.00|-1.00"}, Rows(L))
        Assert.Equal("|||||2.50||3.00|-0.50", String.Join("|", Runner.Footer.Take(L.Columns.Count)))
        ' Cap's 2.5 has no batch at all.
        Assert.Equal({"20-06-2024||P/3|Shyam and Sons|Cap|2.50||2.50"}, Rows(Runner.Run("BatchRepModule", "loadOnAccBatchEntry", 0, #6/20/2024#, 1, #6/30/2024#, 2, "ALL", 5, "N")))
    End Sub
End Class

''' <summary>
''' Closing stock values of the opening stock and monthly summary reports, on the working company
''' (CompanyFixture.MakeWorking) with, saved through MasterConfig, unit Pcs, item group Hardware,
''' store group Outlets and in it store Shop, parties Ram Traders and Shyam and Sons, and items Nut
''' (opening 10 in Main Store and 4 in Shop, at 50) and Bolt (5 in Main Store at 10); through
''' InventryVoucherUDT, regenerated as the program regenerates a saved voucher, in June 2024: into
''' Main Store P/1 (5th) 10 Nut at 60 and P/2 (10th) 5 Nut at 70, out S/1 (20th) 12 Nut at 80 and
''' S/2 (21st) 5 Bolt at 12, and out of Shop S/3 (22nd) 1 Nut at 80.
''' </summary>
Public Class StockValuationTests
    Private ReadOnly Runner As New ReportRunner()

    <Fact>
    Public Sub ClosingValuesFollowTheStoreGroupAndTheCostingMethod()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Using Fx As New CompanyFixture
            Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
            AppGlobals.LoadCompanySettings()
            Dim C As MasterConfig = Co.Config
            Dim Save = Sub(Name As String, Ack As String)
                           Assert.Equal("Saved", Ack) : Co.Code(Name) = C.AfterSaveMasterCode
                       End Sub
            Save("Pcs", C.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
            Save("Hardware", C.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Hardware", .PrimaryGrp = True}, "Admin"))
            Save("Outlets", C.SetMCGrpMaster(New MasterConfig.udtMasterMCGrp With {.Name = "Outlets", .PrimaryGrp = True}, "Admin"))
            Save("Shop", C.SetMCMaster(New MasterConfig.udtMasterMC With {.Name = "Shop", .PrintName = "Shop", .Group = Co.Code("Outlets"), .ReflectBSheet = True}, "Admin"))
            Save("Ram Traders", C.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116}, "Admin"))
            Save("Shyam and Sons", C.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Shyam and Sons", .PrintName = "Shyam and Sons", .UnderGrp = 117}, "Admin"))
            Dim Nut As New MasterConfig.udtMasterItem With {.Name = "Nut", .PrintName = "Nut", .UnderGrp = Co.Code("Hardware"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code("GST 12%"),
                                                           .MaintainStk = True, .MainOpnStkValue = 14, .MainOpnBal = 700}
            Nut.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 10, .Amt = 500}, New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Shop"), .MainQty = 4, .Amt = 200}}
            Save("Nut", C.SetItemMaster(Nut, "Admin"))
            Dim Bolt As New MasterConfig.udtMasterItem With {.Name = "Bolt", .PrintName = "Bolt", .UnderGrp = Co.Code("Hardware"), .MainUnit = Co.Code("Pcs"), .TaxCategory = Co.Code("GST 12%"),
                                                            .MaintainStk = True, .MainOpnStkValue = 5, .MainOpnBal = 50}
            Bolt.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 5, .Amt = 50}}
            Save("Bolt", C.SetItemMaster(Bolt, "Admin"))
            For Each V As Object() In {New Object() {PURCHASE, "P/1", #6/5/2024#, "Shyam and Sons", 10.0, 60.0, "Nut"}, New Object() {PURCHASE, "P/2", #6/10/2024#, "Shyam and Sons", 5.0, 70.0, "Nut"},
                                       New Object() {SALE, "S/1", #6/20/2024#, "Ram Traders", 12.0, 80.0, "Nut"}, New Object() {SALE, "S/2", #6/21/2024#, "Ram Traders", 5.0, 12.0, "Bolt"},
                                       New Object() {SALE, "S/3", #6/22/2024#, "Ram Traders", 1.0, 80.0, "Nut", "Shop"}}
                Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), Co.Code(V(3)), If(V(0) = SALE, Co.Code("Local Sale"), Co.Code("Local Purchase")), {New Object() {Co.Code(V(6)), V(4), V(5)}}, Nothing)
                H.SeriesCode = 4000 + V(0)
                If V.Length > 7 Then H.MatCent = Co.Code(V(7)) : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
                Call New ExternalVoucherUDT().AfterSaveRegenerate(New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True), V(0), H)
            Next
            ' Store group Outlets is Shop alone: Nut's 4 less S/3's 1, at 50.
            Assert.Equal({"Hardware|3.00|Units|50.00|150.00", "->   Nut|3.00|Pcs|50.00|150.00"},
                         Rows(Runner.Run("AccRepModule", "loadOpeningStockHierarchical", 0, "ALL", 2, "GROUP", 3, "Outlets", 4, #6/30/2024#, 5, "name", 6, "Y", 7, "Y", 8, "N")))
            ' The monthly summary's closing values (its Amount lines), Bolt's then Nut's, costed as
            ' the company's settings screen sets it.
            Dim Closing = Function(Method As Integer, Store As Object()) As String
                              DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V1 = " & Method & " WHERE MasterCode = 6 AND MasterType = 6")
                              AppGlobals.LoadCompanySettings()
                              Dim L = Runner.Run("InvRepModule", "loadMonthlySummaryHorizontal", New Object() {0, "ALL", 6, "June", 7, "June", 8, "Name", 9, "Main", 10, "Y"}.Concat(Store).ToArray())
                              Return String.Join("|", L.Items.Cast(Of Windows.Forms.ListViewItem).Where(Function(I) I.SubItems(1).Text = "Amount").Select(Function(I) I.SubItems(L.Columns.Count - 1).Text))
                          End Function
            ' First in, first out: Nut's 16 left are P/2's 5 at 70, P/1's 10 at 60 and 1 of the
            ' opening at 50; in Outlets, 3 of Shop's opening at 50. Bolt has none left.
            Assert.Equal("0.00|1,000.00", Closing(0, {3, "ALL"}))
            Assert.Equal("150.00", Closing(0, {3, "GROUP", 4, "Outlets"}))
            ' At the last purchase rate: Nut 16 at 70; Bolt, with none left and no purchase, 0.
            Assert.Equal("0.00|1,120.00", Closing(1, {3, "ALL"}))
        End Using
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub
End Class

''' <summary>Supplier batch stock with the location filter on (ReportFilters 7 and 8), on CostedStockCompany.</summary>
Public Class SupplierBatchByLocationTests
    Implements IClassFixture(Of CostedStockCompany)

    Public Sub New(ByVal Fixture As CostedStockCompany)
    End Sub

    <Fact>
    Public Sub TheLocationFilterSumsTheBatchInThatLocation()
        ' B-1 in Main Store: 20 in by P/1 less 5 out by S/1 = 15.
        Dim L = New ReportRunner().Run("BatchRepModule", "loadSupplierBatchNoStk", 0, #6/30/2024#, 1, "ALL", 4, "ALL", 7, "Y", 8, "Main Store", 9, "Y", "MasterType", "SupplierBatchNoStk", "Reptype", 0)
        Assert.Equal({"Shyam and Sons|Shirt|Main Store|B-1|15.00"}, Rows(L))
    End Sub
End Class

''' <summary>
''' On-account batch entries on CostedStockCompany plus item Cap, kept by batch, bought 2.5 on P/3
''' (20th) and sold 1.5 on S/7 (22nd), neither line with a batch.
''' </summary>
Public Class OnAccountBatchTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    <Fact>
    Public Sub QtyOutTotalAddsTheQuantitiesItsCellsShow()
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Cap", 0, 1500.0)
        Itm.BatchWise = True
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Cap As Long = Co.Config.AfterSaveMasterCode
        VoucherFixture.SaveInv(Co, PURCHASE, "P/3", #6/20/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Cap, 2.5, 1500.0}}, Nothing)
        VoucherFixture.SaveInv(Co, SALE, "S/7", #6/22/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Cap, 1.5, 1600.0}}, Nothing)
        Dim L = Runner.Run("BatchRepModule", "loadOnAccBatchEntry", 0, #6/20/2024#, 1, #6/30/2024#, 2, "ALL", 5, "N")
        Assert.Equal({"20-06-2024||P/3|Shyam and Sons|Cap|2.50||2.50", "22-06-2024||S/7|Ram Traders|Cap||1.50|-1.50"}, Rows(L))
        ' In 2.5; out 1.5, totalled as its cell shows it; difference 2.5 - 1.5 = 1.
        Assert.Equal("|||||2.50|1.50|1.00", String.Join("|", Runner.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub OpeningBatchShowsTheItemsOpeningStock()
        ' Batch B-0 holds Shirt's opening 10 in Main Store (the item master screen, outside this project, keeps it).
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, V3) VALUES (0, 0, '', #01-Apr-2024#, 'B-0', ?, ?, 1, 1, 10, 450, 4500)", New Object() {Co.Code("Main Store"), Co.Code("Shirt")})
        Dim L = Runner.Run("MixReport3", "loadOnEnterAccBatchEntry", 0, #4/1/2024#, 1, #4/30/2024#, 2, "Shirt", 3, "Main", 4, "Main Store", 5, 0)
        Assert.Equal({"01-04-2024|Opng|||Shirt|10.00||B-0|10.00"}, Rows(L))
    End Sub
End Class

''' <summary>Item wise bin wise stock (InvRepModule.loadItemWiseBinWise) on CostedStockCompany.</summary>
Public Class ItemWiseBinWiseTests
    Implements IClassFixture(Of CostedStockCompany)

    Public Sub New(ByVal Fixture As CostedStockCompany)
    End Sub

    <Fact>
    Public Sub WithoutTheMainQuantityTheLocationStaysUnderItsHeader()
        ' The vouchers' lines by location, Shirt's alternate unit Box; no alternate quantity was entered.
        Dim L = New ReportRunner().Run("InvRepModule", "loadItemWiseBinWise", 0, #6/30/2024#, 1, "ALL", 4, "ALL", 9, "Y", "MasterType", "ItemWiseBinWise", "Reptype", 0)
        Assert.Equal("Item Name|Location|Unit|Alt. Qty", Columns(L))
        Assert.Equal({"Shirt|Main Store|Box|0.00", "|Shop|Box|0.00", "Trouser|Main Store|Box|0.00", "|Shop|Box|0.00"}, Rows(L))
    End Sub
End Class

''' <summary>Inventory reports with an item column other than the name, or a unit other than the main, on CostedStockCompany.</summary>
Public Class InventoryOtherColumnsTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    <Fact>
    Public Sub EachRowOpensItsItemAndTheAmountsAreTotalled()
        ' The location-wise detail in the alternate unit: Shirt's Main Store closing value is 11,905.42, as in the main unit.
        Dim L = Runner.Run("InvRepModule", "loadStockStatusDetaileslocationwise", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "ALL", 11, "Y", 14, "0", 16, "Alternate", "NewMasterType", "StockStatusDetailed")
        Assert.Equal(4, L.Items.Count)
        Assert.EndsWith("|11,905.42", Row(L, 0))
        ' The last item of the columnar status opens its own ledger too.
        L = Runner.Run("InvRepModule", "loadStockStatusColumnar", 0, "ALL", 3, #6/30/2024#, 5, "Name", 6, "Main")
        Assert.StartsWith("StockLedgerItemWise;Trouser;ALL;", CStr(L.Items(1).Tag))
        ' Supplier-wise by alias (none set): the item rows open Shirt and Trouser; amounts 13,728.45 + 10,000.00.
        L = Runner.Run("InvRepModule", "loadClosingStockSupplierwise", 0, "ALL", 3, "ALL", 6, #6/30/2024#, 7, "Y", 9, "Alias", 10, "Y", 13, "Y")
        Assert.Equal({"StockLedgerItemWise;Shirt;", "StockLedgerItemWise;Trouser;"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Where(Function(I) CStr(I.Tag).StartsWith("Stock")).Select(Function(I) CStr(I.Tag).Substring(0, CStr(I.Tag).IndexOf(";ALL;") + 1)).ToArray())
        Assert.Equal("23,728.45", Runner.Footer(6))
    End Sub
End Class

''' <summary>
''' Reports on CostedStockCompany plus, saved through the item master, item Belt with no unit (opening 3
''' in Main Store at 100), and through InventryVoucherUDT a physical stock taking PS/1 (20th: Shirt
''' 2, Trouser 1) and a job work transfer JW/1 with Ram Traders (21st: Shirt 1 generated, Shirt 2
''' and Trouser 1 consumed).
''' </summary>
Public Class ItemWithoutUnitAndStockVouchersTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Runner As New ReportRunner()
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
        If Co.Code.ContainsKey("Belt") Then Return
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Belt", 3, 100.0)
        Itm.MainUnit = 0 : Itm.AltUnit = 0 : Itm.MainOpnBal = 300
        Itm.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 3, .Amt = 300}}
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Co.Code("Belt") = Co.Config.AfterSaveMasterCode
        VoucherFixture.SaveInv(Co, PSTK_VERIFICATION, "PS/1", #6/20/2024#, 0, 0, {New Object() {Co.Code("Shirt"), 2.0, 450.0}, New Object() {Co.Code("Trouser"), 1.0, 800.0}}, Nothing)
        VoucherFixture.SaveInv(Co, JOB_WORK_TRANSFER, "JW/1", #6/21/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 1.0, 450.0}}, Nothing, 0,
                               {New Object() {Co.Code("Shirt"), 2.0, 450.0}, New Object() {Co.Code("Trouser"), 1.0, 800.0}})
    End Sub

    <Fact>
    Public Sub AnItemWithoutAUnitIsListedWithABlankUnit()
        Assert.Equal("Belt||3.00|||||||||||||||3.00", Row(Runner.Run("InvRepModule", "loadTransactionSummary", 0, "ALL", 4, "Name", 5, F, 6, T, 7, "ALL"), 0))
        Assert.Equal({"Belt|3.00|"}, Rows(Runner.Run("InvRepModule", "loadUnmovedItems", 0, F, 1, T, 2, "ALL", 5, "ALL", 8, "Name")))
        ' All units: each item's Main, Alternate and Sub lines together; these lines have no alternate or sub unit.
        Dim L = Runner.Run("InvRepModule", "loadMonthlySummaryHorizontal", 0, "ALL", 3, "ALL", 6, "June", 7, "June", 8, "Name", 9, "All")
        Assert.Equal({"Shirt|Main|Pcs|10.00|29.00|11.00|28.00", "|Alternate||0.00|0.00|0.00|0.00", "|Sub||0.00|0.00|0.00|0.00"}, Rows(L).Take(3).ToArray())
        Assert.Equal("Trouser|Main|Pcs|5.50|15.00|8.00|12.50", Row(L, 3))
    End Sub

    <Fact>
    Public Sub StockVoucherRegistersKeepEachCellUnderItsColumn()
        Assert.Equal({"20-06-2024|PS/1|Main Store|Item|Shirt|2.00|Pcs", "||||Trouser|1.00|Pcs"},
                     Rows(Runner.Run("InvRepModule", "LoadPSTRegister", 0, "--All Series--", 1, F, 2, T, 3, "Y", 4, "Name")))
        ' One row for each item of the voucher, Shirt's generated and consumed quantities on one.
        Assert.Equal({"21-06-2024|JW/1|Shirt|Pcs|Main Store|Ram Traders|1.00|Ram Traders|2.00", "||Trouser|Pcs|Main Store|||Ram Traders|1.00"},
                     Rows(Runner.Run("InvRepModule", "loadInvRegStdJobWorkTransferRegister", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Y")))
    End Sub
End Class

''' <summary>
''' Bin and group stock on CostedStockCompany plus bin Rack A holding Shirt of P/1, 6 in Main Store and
''' 4 in Shop (at 450), put in as the bin screens outside this project keep them.
''' </summary>
Public Class BinAndGroupStockTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    <Fact>
    Public Sub EachLocationRowOfABinCarriesItsOwnStock()
        DatabaseHandles.Connection2.Execute("INSERT INTO Master1 (Code, Name, PrintName, MasterType, ParentGrp) VALUES (99001, 'Rack A', 'Rack A', 130, 0)")
        For Each B As Object() In {New Object() {"Main Store", 6}, New Object() {"Shop", 4}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO MasterBinItem (VchCode, VchType, VchNo, Dated, MasterCode, MasterCode1, MasterCode2, V1, V2, V3, V6) VALUES (?, 2, 'P/1', #15-Jun-2024#, ?, ?, 99001, ?, 0, 0, ?)",
                New Object() {Co.Code("P/1"), Co.Code("Shirt"), Co.Code(B(0)), B(1), B(1) * 450})
        Next
        ' Location column off: a row for each location of the bin, 6 and 4, 10 in all.
        Dim L = Runner.Run("InvRepModule", "loadBinWiseItemWise", 0, #6/30/2024#, 1, "ALL", 4, "ALL", 9, "Y")
        Assert.Equal({"Rack A|Pcs|6.00", "Rack A|Pcs|4.00"}, Rows(L))
        Assert.Equal("10.00", Runner.Footer(2))
    End Sub

    <Fact>
    Public Sub BinsWithoutStockListedTooTakeABinOfAlternateQuantityOnly()
        ' Rack B holds 5 Box of Shirt and no main quantity. Filter 7 lists the bins that hold
        ' nothing too, so it lists Rack B and its Shirt, by their alternate quantity.
        DatabaseHandles.Connection2.Execute("INSERT INTO Master1 (Code, Name, PrintName, MasterType, ParentGrp) VALUES (99002, 'Rack B', 'Rack B', 130, 0)")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO MasterBinItem (VchCode, VchType, VchNo, Dated, MasterCode, MasterCode1, MasterCode2, V1, V2, V3, V6) VALUES (?, 2, 'P/1', #15-Jun-2024#, ?, ?, 99002, 0, 5, 0, 0)",
            New Object() {Co.Code("P/1"), Co.Code("Shirt"), Co.Code("Main Store")})
        Dim L = Runner.Run("InvRepModule", "loadBinWiseItemWise", 0, #6/30/2024#, 1, "ALL", 4, "ONE", 6, "Rack B", 7, "Y", 10, "Y", 13, "Y")
        Assert.Equal({"Rack B|Box|5.00", "Shirt|Box|5.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub GroupStockFooterPriceIsTheTotalAmountOverTheTotalQuantity()
        ' Garments 40.50 for 23,705.42; General none. 23,705.42 / 40.50 = 585.32.
        Dim L = Runner.Run("InvRepModule", "loadStock_Status_Grouped", 0, "ALL", 2, "ALL", 5, #6/30/2024#, 6, "Name", 7, "Y", "Reptype", 0)
        Assert.Equal({"Garments|40.50|585.32|23,705.42", "General|0.00|0.00|0.00"}, Rows(L))
        Assert.Equal("|40.50|585.32|23,705.42", String.Join("|", Runner.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub PurchaseRegisterListsTheBatchesOfAPurchase()
        Dim L = Runner.Run("InvRepModule", "loadInventoryALLRegisters", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 12, "Y", "MasterType", "InvRegStdPurchaseRegister")
        Assert.Equal("|||B-1       20.00| ||", Row(L, 2))
    End Sub
End Class

''' <summary>The stock journal register of all series with location, price and the 20 optional fields on, on CostedStockCompany.</summary>
Public Class StockJournalOptionalFieldsTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EveryColumnOnListsTheJournal()
        ' SJ/1's other information (kept by the voucher screen), Op20 "Rack 7".
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op20) VALUES (" & Co.Code("SJ/1") & ", 'Rack 7')")
        Try
            ' 4 fixed + location + 2 quantities + price and amount + 20 optional fields = 29 columns.
            Dim L = New ReportRunner().Run("InvRepModule", "loadInvRegStdStockJournalRegister", 0, "--All Series--", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 4, "Y", 5, "Y", 10, "Y", "MasterType", "InvRegStdStockJournalRegister", "Reptype", 0)
            Assert.Equal(29, L.Columns.Count)
            Assert.StartsWith("19-06-2024|SJ/1|Shirt|Pcs|Main Store|1.00||1,600.00|1,600.00|", Row(L, 0))
            ' The optional fields show on the consumed line: Trouser 2 at 800 = 1,600.
            Assert.Equal("||Trouser|Pcs|Main Store||2.00|800.00|1,600.00" & New String("|"c, 20) & "Rack 7", Row(L, 1))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM VchOtherInfo")
        End Try
    End Sub
End Class

''' <summary>
''' The delivery note and stock transfer registers and the negative stock report on
''' CostedStockCompany plus, saved through InventryVoucherUDT: a sale S/5 (15-Jul: Shirt 40 at 600,
''' Trouser 20 at 1000) that takes both items below zero; stock transfers into Shop of Shirt 3
''' with no sending side (ST/5, 5-Aug) and of Shirt 2 from Main Store and Trouser 1 from the new
''' store Godown (ST/6, 6-Aug); item Belt with no unit (opening 3 in Main Store at 100) and its
''' transfer ST/7 (8-Aug: 1 from Main Store to Shop); a delivery note DN/2 (7-Aug: Shirt 1 at 600,
''' Belt 1 at 150) of the delivery note series Gate Series, whose one optional field is Gate. The
''' optional field values and the series are put in as the screens outside this project keep them.
''' </summary>
Public Class DeliveryTransferAndNegativeStockTests
    Implements IClassFixture(Of CostedStockCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As CostedStockCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
        If Co.Code.ContainsKey("S/5") Then Return
        Dim Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")
        Co.Code("S/5") = VoucherFixture.SaveInv(Co, SALE, "S/5", #7/15/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Shirt, 40.0, 600.0}, New Object() {Trouser, 20.0, 1000.0}}, Nothing)
        Assert.Equal("Saved", Co.Config.SetMCMaster(New MasterConfig.udtMasterMC With {.Name = "Godown", .PrintName = "Godown", .Group = Co.Code("Stores")}, "Admin"))
        Co.Code("Godown") = Co.Config.AfterSaveMasterCode
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, STOCK_TRANSFER, "ST/5", #8/5/2024#, 0, 0, {New Object() {Shirt, 3.0, 450.0}}, Nothing, Co.Code("Shop"))
        H.GridInfoConsumed = Nothing
        Call New InventryVoucherUDT().SaveInvVoucher(H, STOCK_TRANSFER, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        H = VoucherFixture.NewInvVoucher(Co, STOCK_TRANSFER, "ST/6", #8/6/2024#, 0, 0, {New Object() {Shirt, 2.0, 450.0}, New Object() {Trouser, 1.0, 800.0}}, Nothing, Co.Code("Shop"))
        H.GridInfoConsumed(1).MatCentCode = Co.Code("Godown") : H.GridInfoConsumed(1).udtVchItemMCBinRef(0).MCCode = Co.Code("Godown")
        Call New InventryVoucherUDT().SaveInvVoucher(H, STOCK_TRANSFER, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Belt", 3, 100.0)
        Itm.MainUnit = 0 : Itm.AltUnit = 0 : Itm.MainOpnBal = 300
        Itm.OpnItm = {New MasterConfig.udtMasterOpnItem With {.MC = Co.Code("Main Store"), .MainQty = 3, .Amt = 300}}
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Co.Code("Belt") = Co.Config.AfterSaveMasterCode
        VoucherFixture.SaveInv(Co, STOCK_TRANSFER, "ST/7", #8/8/2024#, 0, 0, {New Object() {Co.Code("Belt"), 1.0, 100.0}}, Nothing, Co.Code("Shop"))
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Gate Series" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Co.Code("Gate Series") = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & MATERIAL_ISSUE & ", V14 = 1 WHERE Code = " & Co.Code("Gate Series"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type, [Decimal], MaintainData, MasterTypeCode) VALUES (" & Co.Code("Gate Series") & ", 1, 'Gate', 0, 0, 0, 0)")
        H = VoucherFixture.NewInvVoucher(Co, MATERIAL_ISSUE, "DN/2", #8/7/2024#, Co.Code("Ram Traders"), 0, {New Object() {Shirt, 1.0, 600.0}, New Object() {Co.Code("Belt"), 1.0, 150.0}}, Nothing)
        H.SeriesCode = Co.Code("Gate Series") : H.GridInfo(1).MainUnit = 0 : H.GridInfo(1).PerUnitSelection = 0
        Co.Code("DN/2") = New InventryVoucherUDT().SaveInvVoucher(H, MATERIAL_ISSUE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        For Each V As Object() In {New Object() {"DN/1", "Op1, Op20", "'Gate 2', 'Rack 7'"}, New Object() {"DN/2", "Op1", "'East'"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, " & V(1) & ") VALUES (" & Co.Code(V(0)) & ", " & V(2) & ")")
        Next
    End Sub

    Private Shared Function Blanks(ByVal Count As Integer) As String
        Return New String("|"c, Count)
    End Function

    <Fact>
    Public Sub DeliveryNoteRegisterKeepsEachCellUnderItsColumn()
        ' DN/1: Shirt 2 and Trouser 1, its optional fields Gate 2 (Op1) and Rack 7 (Op20), shown
        ' on each line under their columns; without prices there is no amount cell before them.
        Dim Opt As String = "Gate 2" & Blanks(19) & "Rack 7"
        Dim L = Runner.Run("InvRepModule", "loadInvRegStdStockDeliveryNoteRegister", 0, "ALL", 3, "ALL", 6, "ALL", 7, "--All Series--", 8, #6/1/2024#, 9, #6/30/2024#, 10, "Name", 11, "Y", 17, "Y", 19, "Main")
        Assert.Equal(27, L.Columns.Count)
        Assert.Equal({"18-06-2024|DN/1|Ram Traders|Shirt|Main Store|2.00|Pcs|" & Opt, "|||Trouser|Main Store|1.00|Pcs|" & Opt}, Rows(L))
        ' All units with the company's alternate and sub units on, prices and amounts: 4 + location
        ' + 3 units of quantity, unit and price + amount + 20 optional fields = 35 columns. The lines
        ' carry no alternate or sub quantity or unit; the price of none is shown as 0.00.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = True
            L = Runner.Run("InvRepModule", "loadInvRegStdStockDeliveryNoteRegister", 0, "ALL", 3, "ALL", 6, "ALL", 7, "--All Series--", 8, #6/1/2024#, 9, #6/30/2024#, 10, "Name", 11, "Y", 12, "Y", 17, "Y", 19, "All")
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
        Assert.Equal(35, L.Columns.Count)
        Assert.Equal({"18-06-2024|DN/1|Ram Traders|Shirt|Main Store|2.00|Pcs|600.00|0.00||0.00|0.00||0.00|1,200.00|" & Opt,
                      "|||Trouser|Main Store|1.00|Pcs|1,000.00|0.00||0.00|0.00||0.00|1,000.00|" & Opt}, Rows(L))
        Assert.Equal("|||||3.00|||0.00|||0.00|||2,200.00|", String.Join("|", Runner.Footer.Take(16)))
        ' One series: its own optional field, Gate, is the one column after the unit.
        L = Runner.Run("InvRepModule", "loadInvRegStdStockDeliveryNoteRegister", 0, "ALL", 3, "ALL", 6, "ALL", 7, "Gate Series", 8, #8/1/2024#, 9, #8/31/2024#, 10, "Name", 17, "Y", 19, "Main")
        Assert.Equal("Date|Vch No|Party Name|Item Details|Qty|Unit|Gate", Columns(L))
        Assert.Equal({"07-08-2024|DN/2|Ram Traders|Shirt|1.00|Pcs|East", "|||Belt|1.00||East"}, Rows(L))
    End Sub

    <Fact>
    Public Sub TransferRegisterShowsTheQuantityOfTheSideThereIs()
        ' ST/5 has only its receiving side: 3 Shirt into Shop at 450. ST/6 sends Shirt from Main
        ' Store, the store the register names, and Trouser from Godown: Trouser has no line in
        ' Main Store and shows no quantity. ST/7 moves Belt, which has no unit, to Shop. Totals:
        ' 3 + 2 + 1 = 6, 1,350 + 900 + 100 = 2,350.
        Dim L = Runner.Run("InvRepModule", "loadInvRegStdStockTransferRegister", 0, "--All Series--", 1, #8/1/2024#, 2, #8/31/2024#, 3, "Name", 4, "Y", 5, "Y")
        Assert.Equal({"05-08-2024|ST/5|0 / Shop|Shirt|3.00|Pcs|450.00|1,350.00", "06-08-2024|ST/6|Main Store / Shop|Shirt|2.00|Pcs|450.00|900.00", "|||Trouser||Pcs||",
                      "08-08-2024|ST/7|Main Store / Shop|Belt|1.00||100.00|100.00"}, Rows(L))
        Assert.Equal("||||6.00|||2,350.00", String.Join("|", Runner.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub NegativeStockOfACategoryListsOnlyItsItems()
        ' S/5 on 15-Jul: Shirt 28 - 40 = -12, Trouser 12.5 - 20 = -7.5.
        Dim L = Runner.Run("InvRepModule", "loadCheckNegativeStock", 0, #7/1/2024#, 1, #7/31/2024#, 2, "ALL", 5, "ALL", 8, "Name", 9, "Main")
        Assert.Equal({"Shirt|15-07-2024|-12.00|Pcs", "Trouser|15-07-2024|-7.50|Pcs"}, Rows(L))
        ' Category Cotton holds Trouser alone.
        If Not Co.Code.ContainsKey("Cotton") Then
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = "Cotton", .PrintName = "Cotton", .MasterType = MasterConfig.eMasterType.ItemCategory}, "Admin"))
            Co.Code("Cotton") = Co.Config.AfterSaveMasterCode
            DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code("Trouser") & ", 1, " & Co.Code("Cotton") & ")")
        End If
        L = Runner.Run("InvRepModule", "loadCheckNegativeStock", 0, #7/1/2024#, 1, #7/31/2024#, 2, "CATEGORY", 4, "Cotton", 5, "ALL", 8, "Name", 9, "Main")
        Assert.Equal({"Trouser|15-07-2024|-7.50|Pcs"}, Rows(L))
        Assert.Equal("Item Category : Cotton", Runner.Labels("Lbl_Header4").Text)
    End Sub
End Class
