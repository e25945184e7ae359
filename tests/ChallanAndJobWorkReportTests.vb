Imports GALRAZO

''' <summary>
''' The challan, quotation, job work, production and sale analysis reports, run as a
''' report window runs them, on VoucherFixture's company with its June 2024 vouchers, plus the
''' company record (books from 1-Apr-2024, Rs. with two decimals) and, in June 2024, the
''' challans below saved through InventryVoucherUDT. The item references of the challans
''' (VchItemRef, method 1 raising a reference and method 2 adjusting it) are written by voucher
''' screens outside this project, so they are inserted:
''' DN/2 delivery note to Ram Traders on 10-Jun (4 Shirt at 600, 2 Trouser at 1000), of which
''' S/1 took 3 Shirt; MRN/2 material receipt from Shyam and Sons on 11-Jun (6 Shirt at 450), of
''' which P/1 took 5; SC/1 sale challan to Ram Traders on 12-Jun (3 Trouser at 1000), of which
''' S/1 took 2; RO/1 rent out to Ram Traders on 12-Jun (2 Shirt at 100), 1 back on 20-Jun by
''' RR/1; RI/1 rent in from Shyam and Sons on 13-Jun (5 Trouser at 50), 2 sent back on 21-Jun by
''' RRI/1; NRGP issue NG/1 to Ram Traders on 14-Jun (1 Shirt at 450) and NRGP receipt NGR/1 from
''' Shyam and Sons on 22-Jun (1 Trouser at 800); purchase challans PCR/1 and PCR/2, internal
''' challans IC/1 and ICI/1, job work JW/2, JR/2, JWI/1, JWO/1, job charges challans JCS/1,
''' JCP/1 and JT/1, quotations SQ/1 and PQ/1, work order WO/1 and production PD/1, as noted below.
''' Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class ChallanCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        Dim Ram As Long = Co.Code("Ram Traders"), Shyam As Long = Co.Code("Shyam and Sons"), Shirt As Long = Co.Code("Shirt"), Trouser As Long = Co.Code("Trouser")

        Challan(MATERIAL_ISSUE, "DN/2", #6/10/2024#, Ram, 12, {New Object() {Shirt, 4.0, 600.0}, New Object() {Trouser, 2.0, 1000.0}})
        Ref(11, 6, 1, "DN/2", Shirt, 4, 2400) : Ref(12, 6, 1, "DN/2", Trouser, 2, 2000)
        Ref(11, 6, 2, "S/1", Shirt, -3, -1800)
        Challan(MATERIAL_RECEIPT, "MRN/2", #6/11/2024#, Shyam, 12, {New Object() {Shirt, 6.0, 450.0}})
        Ref(21, 23, 1, "MRN/2", Shirt, 6, 2700) : Ref(21, 23, 2, "P/1", Shirt, -5, -2250)
        Challan(MATERIAL_ISSUE, "SC/1", #6/12/2024#, Ram, 8, {New Object() {Trouser, 3.0, 1000.0}})
        Ref(31, 8, 1, "SC/1", Trouser, 3, 3000) : Ref(31, 8, 2, "S/1", Trouser, -2, -2000)
        Challan(MATERIAL_ISSUE, "RO/1", #6/12/2024#, Ram, 64, {New Object() {Shirt, 2.0, 100.0}})
        Challan(MATERIAL_RECEIPT, "RR/1", #6/20/2024#, Ram, 65, {New Object() {Shirt, 1.0, 100.0}})
        Ref(41, 64, 1, "RO/1", Shirt, 2, 200) : Ref(41, 64, 2, "RR/1", Shirt, -1, -100)
        Challan(MATERIAL_RECEIPT, "RI/1", #6/13/2024#, Shyam, 66, {New Object() {Trouser, 5.0, 50.0}})
        Challan(MATERIAL_ISSUE, "RRI/1", #6/21/2024#, Shyam, 66, {New Object() {Trouser, 2.0, 50.0}})
        Ref(51, 66, 1, "RI/1", Trouser, 5, 250) : Ref(51, 66, 2, "RRI/1", Trouser, -2, -100)
        Challan(MATERIAL_ISSUE, "NG/1", #6/14/2024#, Ram, 5, {New Object() {Shirt, 1.0, 450.0}})
        Challan(MATERIAL_RECEIPT, "NGR/1", #6/22/2024#, Shyam, 5, {New Object() {Trouser, 1.0, 800.0}})
        Challan(MATERIAL_RECEIPT, "PCR/1", #6/18/2024#, Shyam, 12, {New Object() {Shirt, 3.0, 450.0}})
        Ref(61, 25, 1, "PCR/1", Shirt, 3, 1350) : Ref(61, 25, 2, "PR/1", Shirt, -1, -450)
        ' Internal challans from Main Store to Shop and back, and a job worker's issue and receipt.
        Dim Store As Long = Co.Code("Main Store"), Shop As Long = Co.Code("Shop")
        Challan(INTERNAL_CHALLAN_OUT, "IC/1", #6/19/2024#, Shop, 19, {New Object() {Shirt, 2.0, 450.0}})
        Job(71, 801, 1, "IC/1", Shirt, 2, 900, Shop, Store)
        Challan(INTERNAL_CHALLAN_IN, "ICI/1", #6/24/2024#, Store, 19, {New Object() {Shirt, 1.0, 450.0}})
        Job(71, 801, 2, "ICI/1", Shirt, -1, -450, Shop, Store)
        ' Job work out to Shyam and Sons (JW/2, 3 of 5 Shirt back by JR/2) and job work in from Ram
        ' Traders (JWI/1, 2 of 4 Trouser returned by JWO/1); job charges challans for sale (12),
        ' purchase (29) and job work transfer (59), each partly billed.
        Challan(MATERIAL_ISSUE, "JW/2", #6/19/2024#, Shyam, 3, {New Object() {Shirt, 5.0, 450.0}})
        Job(81, 801, 1, "JW/2", Shirt, 5, 2250, Shyam, Store)
        Challan(MATERIAL_RECEIPT, "JR/2", #6/25/2024#, Shyam, 3, {New Object() {Shirt, 3.0, 450.0}})
        Job(81, 801, 2, "JR/2", Shirt, -3, -1350, Shyam, Store)
        Challan(MATERIAL_RECEIPT, "JWI/1", #6/20/2024#, Ram, 3, {New Object() {Trouser, 4.0, 800.0}})
        Job(82, 803, 1, "JWI/1", Trouser, 4, 3200, Ram, Store)
        Challan(MATERIAL_ISSUE, "JWO/1", #6/26/2024#, Ram, 3, {New Object() {Trouser, 2.0, 800.0}})
        Job(82, 803, 2, "JWO/1", Trouser, -2, -1600, Ram, Store)
        Challan(MATERIAL_ISSUE, "JCS/1", #6/21/2024#, Ram, 3, {New Object() {Shirt, 2.0, 50.0}})
        Ref(101, 12, 1, "JCS/1", Shirt, 2, 100) : Ref(101, 12, 2, "S/1", Shirt, -1, -50)
        Challan(MATERIAL_RECEIPT, "JCP/1", #6/21/2024#, Shyam, 3, {New Object() {Trouser, 3.0, 40.0}})
        Ref(102, 29, 1, "JCP/1", Trouser, 3, 120, 29) : Ref(102, 29, 2, "P/1", Trouser, -2, -80, 29)
        Challan(JOB_WORK_TRANSFER, "JT/1", #6/22/2024#, Shyam, 3, {New Object() {Shirt, 2.0, 30.0}})
        Ref(103, 59, 1, "JT/1", Shirt, 2, 60) : Ref(103, 59, 2, "P/1", Shirt, -1, -30)
        ' A sale and a purchase quotation, partly taken up by SO/1 and PO/1.
        Co.Code("SQ/1") = VoucherFixture.SaveInv(Co, SALE_QUOTATION, "SQ/1", #6/8/2024#, Ram, Co.Code("GST Sale"), {New Object() {Shirt, 10.0, 500.0}}, Nothing)
        Ref(91, 16, 1, "SQ/1", Shirt, 10, 5000) : Ref(91, 16, 2, "SO/1", Shirt, -4, -2000)
        Co.Code("PQ/1") = VoucherFixture.SaveInv(Co, PURCHASE_QUOTATION, "PQ/1", #6/9/2024#, Shyam, Co.Code("GST Purchase"), {New Object() {Trouser, 8.0, 700.0}}, Nothing)
        Ref(92, 16, 1, "PQ/1", Trouser, 8, 5600) : Ref(92, 16, 2, "PO/1", Trouser, -5, -3500)
        Challan(MATERIAL_RECEIPT, "PCR/2", #6/18/2024#, Shyam, 12, {New Object() {Trouser, 2.0, 800.0}})
        Ref(62, 10, 1, "PCR/2", Trouser, 2, 1600) : Ref(62, 10, 2, "PR/1", Trouser, -1, -800)
        ' A work order of Ram Traders for 6 Shirt (an output line, V6 1), 2 of them made by
        ' production PD/1 from 4 Trouser in Main Store by bill of material Shirt Kit (2 Pcs).
        Challan(WORK_ORDER, "WO/1", #6/15/2024#, Ram, 0, {New Object() {Shirt, 6.0, 500.0}})
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PRODUCTION, "PD/1", #6/23/2024#, Store, 0, {New Object() {Shirt, 2.0, 1700.0}}, Nothing, 0, {New Object() {Trouser, 4.0, 850.0}})
        H.BOMCode = Co.Code("Shirt Kit") : H.BOMQty = 2 : H.BomUnitCode = Co.Code("Pcs")
        Co.Code("PD/1") = New InventryVoucherUDT().SaveInvVoucher(H, PRODUCTION, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Ref(111, 41, 1, "WO/1", Shirt, 6, 3000, 0, 1) : Ref(111, 41, 2, "PD/1", Shirt, -2, -1000, 0, 1)
        ' The work order's process, Stitching (kept in V4 of its references).
        Dim Process As New MasterConfig.udtMasterGeneral
        Process.Name = "Stitching" : Process.PrintName = Process.Name : Process.MasterType = MasterConfig.eMasterType.ProcessMaster
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Process, "Admin"))
        Co.Code("Stitching") = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & " WHERE RefCode = 111")
        ' The company's own item parameters, as the parameter configuration screen keeps them.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (-1, 2, 'Colour', 'Size')")
        ' The party of each item line (tran2.V150), which the voucher screen writes beside V80.
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
    End Sub

    ''' <summary>An inventory voucher of kind MatIssRecType, saved as the voucher screen saves it.</summary>
    Public Function Challan(ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Party As Long, ByVal MatIssRecType As Integer, ByVal Items As Object()) As Long
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, VchType, VchNo, Dated, Party, 0, Items, Nothing)
        H.MatIssRecType = MatIssRecType
        Co.Code(VchNo) = New InventryVoucherUDT().SaveInvVoucher(H, VchType, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Return Co.Code(VchNo)
    End Function

    ''' <summary>
    ''' An item reference of voucher VchNo (its code, type, date and party from Tran1): Method 1
    ''' raises reference RefCode, Method 2 adjusts it; quantities out of a reference are negative.
    ''' </summary>
    Public Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal Item As Long, ByVal Qty As Double, ByVal Amount As Double,
                   Optional ByVal AdjRecType As Integer = 0, Optional ByVal V6 As Integer = 0)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, AdjRecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, SrNo, ItemSrNo, Dated, DueDate, RefNo, MainQty, Amount, MarkupPrice, V6, T3) " &
            "SELECT ?, ?, ?, ?, VchCode, VchNo, VchType, V1, ?, ?, 1, 1, Dated, Dated, ?, ?, ?, ?, ?, '' FROM Tran1 WHERE VchNo = ?",
            New Object() {RefCode, RecType, AdjRecType, Method, Item, Co.Code("Main Store"), "R" & RefCode, Qty, Amount, Amount, V6, VchNo})
    End Sub

    ''' <summary>
    ''' A job detail line of voucher VchNo (VchJobDetails, kept by the internal challan and job work
    ''' screens): item, main quantity (v3) and amount (v15), to MC2 (a centre or the job worker)
    ''' from MC3.
    ''' </summary>
    Public Sub Job(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal Item As Long, ByVal Qty As Double, ByVal Amount As Double, ByVal MC2 As Long, ByVal MC3 As Long)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, RecType, Method, VchCode, VchNo, VchType, Dated, DueDated, JobID, SrNo, ItemSrNo, MasterCode1, MasterCode2, MasterCode3, V2, V3, V15) " &
            "SELECT ?, ?, ?, VchCode, VchNo, VchType, Dated, Dated, ?, 1, 1, ?, ?, ?, ?, ?, ? FROM Tran1 WHERE VchNo = ?",
            New Object() {RefCode, RecType, Method, "J" & RefCode, Item, MC2, MC3, Co.Code("Pcs"), Qty, Amount, VchNo})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class ChallanAndJobWorkReportTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ' ---- Challans ----

    <Fact>
    Public Sub DeliveryNoteStatementShowsWhatIsPendingOfEachChallanLine()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadDeliveryNoteStatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("Delivery Note Statement", Labels("LableHading").Text)
        Assert.Equal("From : 01-06-2024 To : 30-06-2024", Labels("Lbl_Header5").Text)
        ' The price is the challan's amount over what is still pending (2,400 over 1 Shirt).
        Assert.Equal("10-06-2024|DN/2|Ram Traders|Shirt|Main Store|4.00|3.00|1.00|Pcs|2400|2400", Row(List, 0))
        Assert.Equal("|||Trouser|Main Store|2.00||2.00|Pcs|1000|2000", Row(List, 1))
        Assert.Equal({"6", "3", "3", "4400"}, {Footer(5), Footer(6), Footer(7), Footer(10)})

        List = Run("ChallanRepModule", "loadDeliveryNoteStatement", 0, "ONE", 2, "Shyam and Sons", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal(0, List.Items.Count)
        Assert.Equal("Account Name : Shyam and Sons", Labels("Lbl_Header2").Text)
    End Sub

    <Fact>
    Public Sub RgpAndMaterialReceiptStatementsShowTheirChallans()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "LoadRGPstatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("10-06-2024|DN/2|Ram Traders|Shirt|Main Store|4.00|3.00|1.00|Pcs|2,400.00|2,400.00", Row(List, 0))
        Assert.Equal("4,400.00", Footer(10))

        List = Run("ChallanRepModule", "loadMaterialReceiptNoteStatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("11-06-2024|MRN/2|Shyam and Sons|Shirt|Main Store|6.00|5.00|1.00|Pcs|2,700.00|2,700.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub SaleChallanStatementsShowTheChallanReference()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadSaleChallan", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N")
        Assert.Equal("Sales Challan Statement", Labels("LableHading").Text)
        Assert.Equal("12-06-2024|R31|Ram Traders|Trouser|Main Store|3.00|2.00|1.00|Pcs|1000|3,000.00", Row(List, 0))

        List = Run("ChallanRepModule", "loadSaleChallan1", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N")
        Assert.Equal("12-06-2024|R31|Ram Traders|Trouser|Main Store|3.00|2.00|1.00|Pcs|1,000.00|1,000.00", Row(List, 0))
        Assert.Equal({"3.00", "2.00", "1.00"}, {Footer(5), Footer(6), Footer(7)})
    End Sub

    <Fact>
    Public Sub RentOutAndRentInShowWhatIsStillOut()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadDeliveryRentOut", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("12-06-2024|RO/1|Ram Traders|Shirt|Main Store|2.00|1.00|1.00|Pcs|100.00|200.00", Row(List, 0))
        Assert.Equal("Ram Traders|1.00", Row(Run("ChallanRepModule", "loadDeliveryRentOutParty", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "N", 7, "N"), 0))
        Assert.Equal("Shirt|1.00", Row(Run("ChallanRepModule", "loadDeliveryRentOutItem", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "N", 7, "N"), 0))
        ' The older statement takes the rent-out challans kept as material issue type 23; its price
        ' is the amount over what was sent out, or, with the parameter column, over what is pending.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 23 WHERE VchNo = 'RO/1'")
        Try
            Assert.Equal("12-06-2024|RO/1|Ram Traders|Shirt|Main Store|2.00|1.00|1.00|Pcs|100.00|200.00", Row(Run("ChallanRepModule", "Old_loadDeliveryRentOut", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N"), 0))
            Assert.Equal({"2.00", "1.00", "1.00", "200.00"}, {Footer(5), Footer(6), Footer(7), Footer(10)})
            List = Run("ChallanRepModule", "Old_loadDeliveryRentOut", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Y")
            Assert.Equal("12-06-2024|RO/1|Ram Traders|Shirt|Main Store||2.00|1.00|1.00|Pcs|200.00|200.00", Row(List, 0))
            Assert.Equal(0, Run("ChallanRepModule", "Old_loadDeliveryRentOut", 0, "ONE", 2, "Shyam and Sons", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N").Items.Count)
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 64 WHERE VchNo = 'RO/1'")
        End Try

        List = Run("ChallanRepModule", "loadDeliveryRentIn", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("13-06-2024|RI/1|Shyam and Sons|Trouser|Main Store|5.00|2.00|3.00|Pcs|50.00|250.00", Row(List, 0))
        Assert.Equal("Shyam and Sons|3.00", Row(Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "N", 7, "N", 9, "All"), 0))
        Assert.Equal("Trouser|3.00", Row(Run("ChallanRepModule", "loadDeliveryRentInItem", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "N", 7, "N"), 0))
    End Sub

    <Fact>
    Public Sub NrgpRegistersAndSummaries()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadNonReturnableMaterialIssue", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("NRGP (Delivery) Register", Labels("LableHading").Text)
        Assert.Equal("14-06-2024|NG/1|Ram Traders|07AAACR1234A1Z5||Shirt|Main Store|1.00|Pcs|450.00|450.00", Row(List, 0))
        List = Run("ChallanRepModule", "loadNonReturnableMaterialRcv", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("22-06-2024|NGR/1|Shyam and Sons|||Trouser|Main Store|1|Pcs|800.00|800.00", Row(List, 0))

        ' The summaries take only the NRGP challans of the party and item, as their drill-down
        ' does: NG/1 issued 1 Shirt at 450 to Ram Traders, NGR/1 received 1 Trouser at 800 from
        ' Shyam and Sons; the parties' delivery notes, rent and job challans stay out.
        List = Run("ChallanRepModule", "LoadNRGPsummaryDeliver", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y")
        Assert.Equal("Ram Traders|Shirt|Pcs|1.00|450.00|||1.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("Shyam and Sons|Trouser|Pcs|||1.00|800.00||1.00", RowOf(List, "Shyam and Sons"))
        List = Run("ChallanRepModule", "LoadNRGPsummaryIssue", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name")
        Assert.Equal("Shyam and Sons|Trouser|Pcs|1.00|800.00|||1.00", Row(List, 0))
        List = Run("ChallanRepModule", "loadNRGPSummary_onEnter", 1, "Shirt", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y")
        Assert.Equal("14-06-2024|NG/1|Ram Traders|Shirt|Main Store|Pcs|1.00|450.00|||1.00|", Row(List, 0))
    End Sub

    <Fact>
    Public Sub PurchaseReturnChallansShowTheChallanAndWhatWasReturned()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadPurcReturnChallanold2", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N")
        Assert.Equal("18-06-2024|R62|Shyam and Sons|Trouser|Main Store|2.00|1.00|1.00|Pcs|800.00|800.00", Row(List, 0))

        ' The details of reference 61 (PCR/1, 1 of 3 Shirt returned by PR/1).
        List = Run("ChallanRepModule", "loadPurcReturnChallandet", 0, "Shyam and Sons", 1, "Y", 2, "Main Store", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Shirt", 8, "Y", 9, "61")
        Assert.Equal("17-06-2024|PR/1||Shyam and Sons|Shirt|Main Store||1.00|Pcs|450.00|450.00", Row(List, 0))
        Assert.Equal("18-06-2024|PCR/1||Shyam and Sons|Shirt|Main Store|3.00||Pcs|450.00|1,350.00", Row(List, 1))
        List = Run("ChallanRepModule", "loadPurcReturnChallanPartywisedet", 0, "Shyam and Sons", 1, "R61", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "61", 9, "25", 10, "Main Store", 11, "")
        Assert.Equal("R61|18-06-2024|18-06-2024|PCR/1||Shirt|Pcs|3.00|||450.00|1,350.00", Row(List, 1))
        Assert.Equal({"3.00", "1.00", "1,800.00"}, {Footer(7), Footer(8), Footer(11)})
        List = Run("ChallanRepModule", "loadPurcReturnChallanItemwisedet", 0, "Shyam and Sons", 1, "R61", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "61", 9, "25", 10, "Main Store", 11, "")
        Assert.Equal("R61|17-06-2024|17-06-2024|PR/1||Shyam and Sons|Pcs||1.00|2.00|450.00|450.00", Row(List, 0))
        Assert.Equal("R61|18-06-2024|18-06-2024|PCR/1||Shyam and Sons|Pcs|3.00|||450.00|1,350.00", Row(List, 1))

        ' With parameters, the columns of the item group's own parameter configuration.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (" & Co.Code("Garments") & ", 1, 'Fit')")
        Try
            List = Run("ChallanRepModule", "loadPurcReturnChallanParadet", 0, "Shyam and Sons", 1, "Y", 2, "Main Store", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Shirt", 8, "Y", 9, "61")
            Assert.Equal("17-06-2024|PR/1||Shyam and Sons|Shirt|Main Store||1.00|Pcs|450.00|450.00|", Row(List, 0))
            Assert.Equal("18-06-2024|PCR/1||Shyam and Sons|Shirt|Main Store|3.00||Pcs|450.00|1,350.00|", Row(List, 1))
            List = Run("ChallanRepModule", "loadPurcReturnChallanItemwiseParadet", 0, "Shyam and Sons", 1, "R61", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "61", 9, "25", 10, "Main Store")
            Assert.Equal("P1(Fit)", List.Columns(6).Text)
            Assert.Equal("R61|18-06-2024|18-06-2024|PCR/1||Shyam and Sons||Pcs|3.00|||450.00|1,350.00", Row(List, 1))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE P1 = 'Fit'")
        End Try
    End Sub

    <Fact>
    Public Sub InternalChallanReportsFollowTheChallanFromStoreToShop()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadInternalChallanConsumption", 0, "--All Series--", 1, F, 2, T, 3, "ALL", 6, "ALL", 9, "Summary")
        Assert.Equal("Main Store|Shop|Shirt|-2.00|Pcs|900.00", Row(List, 0))
        List = Run("ChallanRepModule", "loadInternalChallanConsumption", 0, "--All Series--", 1, F, 2, T, 3, "ALL", 6, "ALL", 9, "Voucher")
        Assert.Equal("19-06-2024|IC/1|Main Store|Shop|Shirt|-2.00|Pcs|900.00", Row(List, 0))
        Assert.Equal("Main Store|Shop|Shirt|-2.00|Pcs|900.00", Row(Run("ChallanRepModule", "loadInternalChallanSummary", 0, "--All Series--", 1, F, 2, T, 3, "ALL", 6, "ALL"), 0))

        Dim Common() As Object = {0, "--All Series--", 1, "ALL", 3, "ALL", 4, "ALL", 7, "ALL", 10, "ALL", 13, F, 14, T, 15, "Name", 16, "All", 17, "Y", 18, "Y", 19, "N", 20, "N", 21, "N", 22, "N", 23, "N", 24, "ALL"}
        List = Run("ChallanRepModule", "loadInternalChallanStatement", Common)
        Assert.Equal("Internal Challan Issue Statement", Labels("LableHading").Text)
        Assert.StartsWith("19-06-2024|IC/1|Main Store|Shop|Shirt|Pcs|2.00|1.00|1.00|", Row(List, 0))
        Assert.Contains("|24-06-2024|", Row(List, 1))
        Assert.Contains("ICI/1|1.00|", Row(List, 1))
        List = Run("ChallanRepModule", "JobIternalChallanParaStatement", Common)
        Assert.Equal("19-06-2024|IC/1|Shop|Shirt||||Pcs|2.00|1.00|1.00|0.00|0.00|0.00|450.00|450.00|||||||||", Row(List, 0))

        Dim Registers() As Object = {0, "--All Series--", 1, "ALL", 4, "ALL", 7, "ALL", 10, "ALL", 13, F, 14, T, 15, "Name", 16, "All", 17, "Y", 18, "Y", 19, "N", 20, "N", 21, "N", 22, "ALL"}
        Assert.Equal("19-06-2024|IC/1|Main Store|Shop|Shirt|||Pcs|2.00|0.00|0.00|900.00", Row(Run("ChallanRepModule", "loadInternalChallanStatementReg", Registers), 0))
        Assert.Equal("24-06-2024|ICI/1|Main Store|Shop|Shirt|||Pcs|1.00|0.00|0.00|-450.00", Row(Run("ChallanRepModule", "loadInternalChallanStatementOutReg", Registers), 0))

        ' The adjustment details of reference 71: the challan out and the one that brought 1 back.
        List = Run("ChallanRepModule", "loadIntChallanParaStatementdet", 0, "Shop", 1, "Shirt", 2, "Main Store", 3, "", 4, "71", 6, F, 7, T, 8, "J71", 9, "Y", 14, "Y", 15, "Y", 18, "", 19, "", 20, "", 21, "", 22, "")
        Assert.Equal("Internal Challan Statements - Adjustment Details", Labels("LableHading").Text)
        Assert.Equal("19-06-2024|IC/1 ; ||Shop|Shirt|Pcs|2.00||0.00||450.00|900.00||", Row(List, 0))
        Assert.Equal("24-06-2024|ICI/1 ; ||Shop|Shirt|Pcs||1.00|0.00|1.00|-450.00|-450.00||", Row(List, 1))
    End Sub

    <Fact>
    Public Sub PartyItemJobLedgerRunsTheBalanceOfTheJobWorker()
        Dim List As Windows.Forms.ListView = Run("ChallanRepModule", "loadPartyItemJobLeg", 0, "Shyam and Sons", 1, "Shirt", 2, F, 3, T, 4, "Y")
        Assert.Equal("Party Item Job Ledger(Out-Side)", Labels("LableHading").Text)
        Assert.Equal("19-06-2024|J81||JW/2|Shirt|5.00||5.00", Row(List, 0))
        Assert.Equal("25-06-2024|J81||JR/2|Shirt||3.00|2.00", Row(List, 1))
        Assert.Equal({"5.00", "3.00"}, {Footer(5), Footer(6)})
    End Sub

    ' ---- Quotations ----

    <Fact>
    Public Sub QuotationStatementsShowWhatIsPendingOfEachQuotation()
        Dim Filters() As Object = {0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "All", 17, "Y", 18, "Y", 19, "N", 20, "N", 22, "N", 23, "N"}
        Dim List As Windows.Forms.ListView = Run("QuotationRepModule", "loadSalesQuotation", Filters)
        Assert.Equal("Sale Quotation Statements", Labels("LableHading").Text)
        Assert.Equal("08-06-2024|SQ/1|Ram Traders|Shirt|Pcs|10.00|4.00|6.00|500.00|5000||||", Row(List, 0))
        Assert.Equal({"10.00", "4.00", "6.00", "5,000.00"}, {Footer(5), Footer(6), Footer(7), Footer(9)})
        ' The order that took 4 Shirt, under the clearing columns.
        Assert.Equal("||||||||||20-06-2024||4.00|2,000.00", Row(List, 1))
        List = Run("QuotationRepModule", "loadSalesQuotationpara", Filters.Concat(New Object() {2, "Shirt", 20, "Y"}).ToArray())
        Assert.Equal("P1(Colour)|P2(Size)", List.Columns(4).Text & "|" & List.Columns(5).Text)
        Assert.Equal("08-06-2024|SQ/1|Ram Traders|Shirt|||Pcs|10.00|4.00|6.00|500.00|5000||||", Row(List, 0))
        Assert.Equal("||||||||||||20-06-2024||4.00|2,000.00", Row(List, 1))

        ' With several branches, the branch chosen keeps the quotations of its series: SQ/1 put in
        ' series North Quotes stays, the order SO/1 of no series under it drops out; a branch of
        ' no series of its own lists nothing.
        Dim North As New MasterConfig.udtMasterGeneral
        North.Name = "North Quotes" : North.PrintName = North.Name : North.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(North, "Admin"))
        Dim Multi As Boolean = AppGlobals.InventorySettings.EnableMultiBranch
        AppGlobals.InventorySettings.EnableMultiBranch = True : AppGlobals.ReportBranchGroup = "ONE"
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET SeriesCode = " & Co.Config.AfterSaveMasterCode & " WHERE VchNo = 'SQ/1'")
        Try
            AppGlobals.ReportBranchName = "North Quotes"
            Assert.Equal({"08-06-2024|SQ/1|Ram Traders|Shirt|Pcs|10.00|4.00|6.00|500.00|5000||||"}, Rows(Run("QuotationRepModule", "loadSalesQuotation", Filters)))
            AppGlobals.ReportBranchName = "South Quotes"
            Assert.Empty(Rows(Run("QuotationRepModule", "loadSalesQuotation", Filters)))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET SeriesCode = 0 WHERE VchNo = 'SQ/1'")
            AppGlobals.InventorySettings.EnableMultiBranch = Multi : AppGlobals.ReportBranchName = "ALL"
        End Try

        List = Run("QuotationRepModule", "loadPurchaseQuotation", Filters)
        Assert.Equal("09-06-2024|PQ/1|Shyam and Sons|Trouser|Pcs|8.00|5.00|3.00|700.00|5600||||", Row(List, 0))
        ' The order that took 5 Trouser, on the row below.
        Assert.Equal({"20-06-2024", "5.00", "3,500.00"}, {List.Items(1).SubItems(10).Text, List.Items(1).SubItems(12).Text, List.Items(1).SubItems(13).Text})

        Dim Para() As Object = Filters.Concat(New Object() {2, "Trouser"}).ToArray()
        Assert.Equal("09-06-2024|PQ/1|Shyam and Sons|Trouser|Pcs|8.00|5.00|3.00|700.00|5600||||", Row(Run("QuotationRepModule", "loadPurchaseQuotationpara", Para), 0))
    End Sub

    <Fact>
    Public Sub QuotationComparisonsGiveTheBestPrice()
        Assert.Equal("Shyam and Sons|Trouser|8.00|700.00|PQ/1|09-06-2024", Row(Run("QuotationRepModule", "loadPartyWisecomparison", 0, "ALL", 3, F, 4, T), 0))
        Assert.Equal("Trouser|Shyam and Sons|8.00|700.00|PQ/1|09-06-2024", Row(Run("QuotationRepModule", "loadItemWisecomparison", 0, "ALL", 3, F, 4, T), 0))
    End Sub

    <Fact>
    Public Sub QuotationRegistersListTheQuotations()
        Dim List As Windows.Forms.ListView = Run("QuotationRepModule", "LoadSQ_Register", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 9, "Y", 10, "N", 11, "N", 12, "N", 13, "N", 14, "N", 15, "N", 16, "Y")
        Assert.Equal("08-06-2024|SQ/1|Ram Traders|Shirt|Main Store|GST Sale|-10.00|Pcs|0.00||0.00|", Row(List, 0))
        List = Run("QuotationRepModule", "LoadPQ_Register", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 9, "Y", 10, "N", 11, "N", 12, "N", 13, "N", 14, "N", 15, "N", 16, "N", 17, "Y")
        Assert.Equal("09-06-2024|PQ/1|Shyam and Sons|Trouser|Main Store|GST Purchase|8.00|Pcs", Row(List, 0))
    End Sub

    ' ---- Job work ----

    <Fact>
    Public Sub JobChargesChallansShowTheBillThatTookThem()
        Dim List As Windows.Forms.ListView = Run("JobWorkRepModule", "loadJobChargesChallansSaleSStatement", 0, "ALL", 3, F, 4, T, 7, "Y")
        Assert.Equal("JCS/1|21-06-2024||Shirt|2.00|100.00|S/1|16-06-2024||Shirt|1.00|50.00", Row(List, 0))
        List = Run("JobWorkRepModule", "loadJobChargesChallansPurchaseStatement", 0, "ALL", 3, F, 4, T, 7, "Y")
        Assert.Equal("JCP/1|21-06-2024||Trouser|3.00|120.00|P/1|15-06-2024||Trouser|2.00|80.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub JobWorkStatementsShowEachIssueAndWhatCameBack()
        Dim List As Windows.Forms.ListView = Run("JobWorkRepModule", "loadJobWorkOutStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 13, "N", 14, "N", 15, "N", 16, "ALL", 19, "N")
        Assert.Equal("Job Work Out Statements", Labels("LableHading").Text)
        Assert.Equal("19-06-2024|JW/2|Shyam and Sons|Shirt|Pcs|5.00|3.00|2.00|450.00|900.00||||||", Row(List, 0))
        Assert.StartsWith("||||||||||25-06-2024|", Row(List, 1))
        Assert.EndsWith("JR/2|3.00|-450.00|-1,350.00|", Row(List, 1))

        List = Run("JobWorkRepModule", "loadJobWorkInStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 13, "N", 14, "N", 15, "ALL")
        Assert.Equal("20-06-2024|JWI/1|J82|Ram Traders|Trouser|Pcs|4.00|2.00|0.00|2.00|800.00|1,600.00||||||", Row(List, 0))
        Assert.EndsWith("JWO/1|2.00|800.00|1,600.00||", Row(List, 1))

        List = Run("JobWorkRepModule", "JobWorkInParaStatement", 0, "ALL", 3, "ALL", 5, "Trouser", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 14, "N", 15, "ALL")
        Assert.Equal("P1(Colour)|P2(Size)", List.Columns(5).Text & "|" & List.Columns(6).Text)
        Assert.Equal("20-06-2024|JWI/1|J82|Ram Traders|Trouser|||Pcs|4.00|2.00|0.00|2.00|800.00|1,600.00||||||", Row(List, 0))
        List = Run("JobWorkRepModule", "JobWorkOutParaStatement", 0, "ALL", 3, "ALL", 5, "Shirt", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 14, "N", 15, "N", 16, "ALL", 19, "N")
        Assert.Equal("19-06-2024|JW/2|Shyam and Sons|Shirt||||Pcs|5.00|3.00|2.00|450.00|900.00|||||||", Row(List, 0))
    End Sub

    ' ---- Production ----

    <Fact>
    Public Sub PendingJobChargesShowsTheChallanNotYetBilled()
        Dim List As Windows.Forms.ListView = Run("ProdRepModule", "LoadPending_job_charges_statement", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "Main", 7, "Y", 8, "ALL", 11, "Dated", 12, "N")
        Assert.Equal("Pending Job Charges Statement(OUT)", Labels("LableHading").Text)
        Assert.Equal("21-06-2024|JCP/1||Shyam and Sons|Trouser|3.00|1.00|2.00|Pcs|120.00|R102", Row(List, 0))
        ' With the item parameters, their columns come after the item.
        List = Run("ProdRepModule", "LoadPending_job_charges_statement", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "Main", 7, "Y", 8, "ALL", 11, "Dated", 12, "Y")
        Assert.Equal("21-06-2024|JCP/1||Shyam and Sons|Trouser|||3.00|1.00|2.00|Pcs|120.00|R102", Row(List, 0))
        ' One account, or an account category (Job Workers, put in for this case, holds Shyam and
        ' Sons), named as the heading names it: the challan of Shyam and Sons, none of Ram Traders.
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = "Job Workers", .PrintName = "Job Workers", .MasterType = MasterConfig.eMasterType.AccountCategory}, "Admin"))
        Dim Category As Long = Co.Config.AfterSaveMasterCode
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code("Shyam and Sons") & ", 1, " & Category & ")")
        Try
            For Each Para As String In {"N", "Y"}
                For Each Scope As String() In {New String() {"ONE", "Shyam and Sons", "Account Name : Shyam and Sons"}, New String() {"CATEGORY", "Job Workers", "Account Category : Job Workers"}}
                    List = Run("ProdRepModule", "LoadPending_job_charges_statement", 0, Scope(0), 2, Scope(1), 3, F, 4, T, 5, "Name", 6, "Main", 7, "Y", 8, "ALL", 11, "Dated", 12, Para)
                    Assert.Equal(Scope(2), Labels("Lbl_Header4").Text)
                    Assert.Equal({"21-06-2024|JCP/1||Shyam and Sons|Trouser|" & If(Para = "Y", "||", "") & "3.00|1.00|2.00|Pcs|120.00|R102"}, Rows(List))
                Next
                Assert.Empty(Rows(Run("ProdRepModule", "LoadPending_job_charges_statement", 0, "ONE", 2, "Ram Traders", 3, F, 4, T, 5, "Name", 6, "Main", 7, "Y", 8, "ALL", 11, "Dated", 12, Para)))
            Next
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM MasterCategory WHERE CateCode = " & Category)
        End Try
    End Sub

    <Fact>
    Public Sub WorkOrderReportsShowWhatIsMadeAndWhatIsPending()
        Dim List As Windows.Forms.ListView = Run("ProdRepModule", "loadWorkOrderStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y", 12, "N", 13, "All", 14, "Y", 15, "Y", 16, "N", 17, "N", 28, "All")
        Assert.Equal("Work Order Statement", Labels("LableHading").Text)
        Assert.Equal("15-06-2024|WO/1|Stitching|Shirt|Pcs|6.00||2.00|4.00||||0.00", Row(List, 0))
        Assert.StartsWith("|||||||||23-06-2024|PD/1", Row(List, 1))

        List = Run("ProdRepModule", "loadWorkOrderReport", 0, "ALL", 3, "--All Series--", 4, "Date-Wise", 6, F, 8, T, 10, "Main", 11, "Dated", 12, "Output Goods", 13, "N", 14, "N", 16, "N", 17, "N")
        Assert.Equal("Work Order|Item Detail|Unit|Stitching|Adj. Qty|Pending. Qty|Type", String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text)))
        Assert.Equal("WO/1|Shirt|Pcs|6.00|2.00|4.00|Output Goods", Row(List, 0))
        ' In All units it counts in the main unit and names the item's main, alternate and sub unit
        ' (Pcs, Box, Box) under their own columns; the parameter and the work area follow them.
        For Each Para As String In {"N", "Y"}
            List = Run("ProdRepModule", "loadWorkOrderReport", 0, "ALL", 3, "--All Series--", 4, "Date-Wise", 6, F, 8, T, 10, "All", 11, "Dated", 12, "Output Goods", 13, Para, 14, "N", 16, "Y", 17, "N")
            Assert.Equal("WO/1|Shirt|Pcs|Box|Box|" & If(Para = "Y", "|", "") & "Open Area|6.00|2.00|4.00|Output Goods", Row(List, 0))
        Next

        List = Run("ProdRepModule", "loadWorkOrderNoWiseStatement", 0, "--All Series--", 1, "WO/1", 2, "ALL", 5, "N", 6, "N", 7, "N", 8, "N")
        Assert.Equal("Date : 15-06-2024", Labels("Lbl_Header2").Text)
        Assert.Equal("||Shirt|Pcs|6.00||", Row(List, 0))
        Assert.Equal("15-06-2024|WO/1||", Row(Run("ProdRepModule", "loadProcessWisePendency", 0, F, 1, T, 2, "N", 4, "N", 6, "N", 8, "N", 10, "N", 12, "N"), 0))
        Assert.Equal("15-06-2024|WO/1||", Row(Run("ProdRepModule", "loadProcessWisePendencyInOut", 0, F, 1, T), 0))
        Assert.Equal("Process Wise Pendency In/Out", Labels("LableHading").Text)
        ' WO/3 of 2-Jul, 2 Shirt by bill of material Shirt Kit (which produces Shirt): the item to produce is Shirt, not the bill's name.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, WORK_ORDER, "WO/3", #7/2/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 2.0, 500.0}}, Nothing)
        H.BOMCode = Co.Code("Shirt Kit") : H.BOMQty = 2 : H.BomUnitCode = Co.Code("Pcs")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, ItemCode, SrNo, ItemSrNo, Dated, DueDate, MainQty) VALUES (113, 41, 1, ?, 'WO/3', ?, ?, 1, 1, #7/2/2024#, #7/2/2024#, 2)",
            New Object() {New InventryVoucherUDT().SaveInvVoucher(H, WORK_ORDER, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True), WORK_ORDER, Co.Code("Shirt")})
        Assert.Equal("02-07-2024|WO/3|Shirt Kit|Shirt", Row(Run("ProdRepModule", "loadProcessWisePendencyInOut", 0, #7/1/2024#, 1, #7/31/2024#), 0))
        List = Run("ProdRepModule", "loadTrackingnoParameterwiseStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "All", 24, "Detailed")
        Assert.StartsWith("Stitching|||Shirt|||Pcs|6.00||2.00|4.00|", Row(List, 0))
    End Sub

    <Fact>
    Public Sub ProductionVarianceComparesTheProductionWithItsBillOfMaterial()
        Dim List As Windows.Forms.ListView = Run("ProdRepModule", "LoadProductionVariance", 0, "ALL", 2, F, 3, T, 4, "--All Series--", 5, "Y", 6, "Y", 7, "N")
        Assert.Equal("23-06-2024|PD/1|Shirt Kit|Pcs|2.00|||||||", Row(List, 0))
        Assert.Equal("||Shirt|Pcs||2.00|||1,700.00|3,400.00|0.00|0.00%", Row(List, 1))
        Assert.Equal("||Trouser||||4.00|4.00|850.00|3,400.00|0.00|0.00%", Row(List, 2))

        List = Run("ProdRepModule", "LoadProductionVariance_Summary", 0, "Shirt Kit", 1, F, 2, T, 3, "--All Series--", 4, "Y", 5, "Y")
        Assert.Equal("Shirt Kit|Pcs|2.00|||||||", Row(List, 0))
        Assert.Equal("Trouser||||4.00|4.00|850.00|3,400.00|0.00|0.00%", Row(List, 2))
    End Sub

    <Fact>
    Public Sub CostSheetPricesTheBillOfMaterial()
        Dim List As Windows.Forms.ListView = Run("ProdRepModule", "loadcostsheetbillmaterial", 0, "Shirt Kit", 1, T, 2, "Weighted Average", 3, "1", 4, "All Location", 5, "Y", 6, "Y")
        Assert.Equal("Cost Sheet (Bill Of Material)", Labels("LableHading").Text)
        Assert.Equal(" => Trouser|I/P|1.00|2.00|||667.00|1,334.00", Row(List, 1))
        Assert.Equal("Grand Total|||||||1,334.00", Row(List, 3))
    End Sub

    ' ---- Sale analysis ----

    <Fact>
    Public Sub ItemWiseSaleNetsTheReturnAgainstTheSale()
        Dim List As Windows.Forms.ListView = Run("SalePurchaseModule", "LoadSale_Analysis_Item_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 19, "Net Sale")
        Assert.Equal("Item Wise Sale (Date Range)", Labels("LableHading").Text)
        Assert.StartsWith("Shirt|6205|Garments|Pcs|4.00|2,400.00|600.00|", RowOf(List, "Shirt"))
        Assert.StartsWith("Trouser|6205|Garments|Pcs|2.00|2,000.00|1,000.00|", RowOf(List, "Trouser"))
        Assert.Equal({"6.00", "4,400.00"}, {Footer(4), Footer(5)})
        Assert.Equal("Shirt|6205|Garments|Pcs|4.00|2,400.00|600.00|288.00", RowOf(Run("SalePurchaseModule", "LoadSale_Analysis_Item_Date_VchNo_Wise_old", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 19, "Net Sale"), "Shirt"))

        List = Run("SalePurchaseModule", "loadSalesItemWiseStandardDateVoucherWise1", 1, "ALL", 4, "ALL", 7, "Date-Wise", 10, F, 11, T, 13, "Main", 14, "Y", 17, "Net Sale", 18, Co.Code("Shirt"))
        Assert.StartsWith("16-06-2024|Ram Traders|S/1|5.00|Pcs|600|3,000.00|", Row(List, 0))
        Assert.StartsWith("17-06-2024|Ram Traders|SR/1|-1.00|Pcs|600|-600.00|", Row(List, 1))

        List = Run("SalePurchaseModule", "loadItemWise_PartyWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "Main", 13, "ItemWise", 14, "Net Sale")
        Assert.Equal("********  Trouser  ********  ||||", Row(List, 3))
        Assert.Equal("Ram Traders|Pcs|2.00|2,000.00|1,000.00", Row(List, 4))
    End Sub

    <Fact>
    Public Sub MonthlySaleGivesEachMonthOfTheYear()
        Dim List As Windows.Forms.ListView = Run("SalePurchaseModule", "loadSalesItemWiseStandardMonthly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "March", 11, "Name", 12, "Main", 13, "Y", 14, "Item Basic Amount")
        Assert.Equal(28, List.Columns.Count)
        Assert.Equal("Shirt|Pcs|0.00|0.00|0.00|0.00|4.00|2,400.00", String.Join("|", RowOf(List, "Shirt").Split("|"c).Take(8)))
        Assert.EndsWith("|2.00|2,000.00", RowOf(List, "Trouser"))

        List = Run("SalePurchaseModule", "loadSalesItemWiseStandardMonthly1", 0, "ALL", 3, "ALL", 6, "ALL", 9, "June", 10, "June", 12, "Main", 13, "Y", 14, "Y", 15, "Y", 16, Co.Code("Shirt"))
        Assert.StartsWith("16-06-2024|Ram Traders|S/1|5.00|Pcs|600.00|3,000.00|", Row(List, 0))

        List = Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardMonthly12", 0, "April", 1, "March", 2, "Main", 3, "Y", 4, Co.Code("Ram Traders"))
        Assert.Equal("Ram Traders|Pcs|0.00|0.00|0.00|0.00|6.00|4,400.00", String.Join("|", Row(List, 0).Split("|"c).Take(8)))
        List = Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardMonthly", 0, "April", 1, "March", 2, "Y", 6, "Main")
        Assert.Equal("Local Debtors|Pcs|0.00|0.00|0.00|0.00|6.00|4,400.00", String.Join("|", Row(List, 0).Split("|"c).Take(8)))
        Assert.EndsWith("|6.00|4,400.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub GroupAndPartyWiseSaleSumTheBills()
        Dim List As Windows.Forms.ListView = Run("SalePurchaseModule", "loadSalesItemGroupWiseStandardDateRange", 0, "N", 1, "", 2, F, 3, T, 4, "Name", 5, "Y", 8, "Y", 9, "Net Sale", 10, "Y", 12, "Y", 13, "Y")
        Assert.Equal("Garments||Pcs|6.00|4,400.00|528.00|4,928.00|733.33|1.00|1", Row(List, 0))

        List = Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardDateRange", 0, "N", 1, "", 2, F, 3, T, 4, "Y", 5, "Y", 7, "Net Sale", 8, "Y", 9, "Y")
        ' GST is the sale's 600 less the return's 72.
        Assert.Equal("Ram Traders|6.00|4,400.00|528.00|2", Row(List, 0))
        Assert.Equal("Ram Traders|6.00|4,400.00|528.00|2", Row(Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardDateRange_69", 0, "N", 1, "", 2, F, 3, T, 4, "Y", 5, "Y", 7, "Net Sale", 8, "Y", 9, "Y"), 0))
        ' By party group: 7 sold less 1 returned.
        List = Run("SalePurchaseModule", "loadSale_Analysis_Party_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Y", 16, "Main", 17, "Y", 18, "N", 19, "Net Sale")
        Assert.Equal("Party Group Wise Sales (Date Range)", Labels("LableHading").Text)
        Assert.Equal("Local Debtors|Pcs|6.00|4,400.00", Row(List, 0))
        List = Run("SalePurchaseModule", "loadSale_Analysis_Party_Date_VchNo_Wise11", 1, "ALL", 4, "ALL", 7, "Date-Wise", 10, F, 11, T, 12, "Name", 13, "Y", 15, "Y", 16, "Y", 17, "Net Sale", 18, Co.Code("Local Debtors"))
        Assert.Equal("Ram Traders|Pcs|6.00|4,400.00|1", Row(List, 0))
    End Sub

    <Fact>
    Public Sub PartyWiseLastVisitGivesTheSalesOfEachParty()
        Dim List As Windows.Forms.ListView = Run("SalePurchaseModule", "loadPartyWiseSalesDetails", 0, F, 1, T, 2, "ALL", 5, "Y", 6, "N", 7, "Party Master")
        Assert.Equal("Party Wise Last Visit", Labels("LableHading").Text)
        Assert.StartsWith("Ram Traders||7.00|5,000.00|1|", Row(List, 0))
        List = Run("SalePurchaseModule", "loadPartyWiseSalesDetails2", 0, F, 1, T, 2, "N", 3, Co.Code("Ram Traders"), 4, "Party Master")
        Assert.Equal("16-06-2024|S/1|Ram Traders|7.00|5,000.00", Row(List, 0))
    End Sub

    ''' <summary>
    ''' Reports whose data the fixture has none of (job cards, labour charges, finished goods
    ''' tracking, blends, process bills of material): they run through and give their heading and
    ''' no rows. Spec is "index=value;...", F and T standing for the June dates.
    ''' </summary>
    <Theory>
    <InlineData("ProdRepModule", "loadOpenJobCardSatusReport", "0=F;1=T;2=Main", "Job Card Statement")>
    <InlineData("ProdRepModule", "loadOpenJobCardSatusReport1", "0=F;1=T;3=0;4=Y", "Job Card Statement")>
    <InlineData("ProdRepModule", "loadOpenJobCardSatusReport12", "0=F;1=T;2=Main", "Job Card Statement")>
    <InlineData("ProdRepModule", "loadOpenJobCardDetailed", "0=F;1=T;2=Main", "Job Card Status")>
    <InlineData("ProdRepModule", "LoadOpenJobCardDetailed2", "0=F;1=T;4=Main", "Job Card Status")>
    <InlineData("ProdRepModule", "LoadOpenJobCardDetailed3", "0=F;1=T;4=Main", "Job Card Status")>
    <InlineData("ProdRepModule", "LoadOpeningjobcardrefstatus", "0=F;1=T;2=Main;6=ALL", "Open job card Reference Status")>
    <InlineData("ProdRepModule", "LoadOpeningjobcardrefstatusProcessWise", "0=F;1=T;2=Main;6=ALL", "Open job card Reference Status")>
    <InlineData("ProdRepModule", "loadLabourChargesReport", "0=ALL;3=ALL;6=F;7=T", "Worker Wise Process Wise Report")>
    <InlineData("ProdRepModule", "loadVoucherLabourChargesReport", "0=ALL;3=ALL;6=F;7=T", "Voucher Wise Worker & Process Wise Report")>
    <InlineData("ProdRepModule", "loadTrackingnowiseStatement", "1=ALL;4=ALL;7=F;8=T;9=Name;10=All", "Tracking No. wise Work Order Statement")>
    <InlineData("ProdRepModule", "LoadPending_job_charges_statement2", "0=F;1=T;2=1;3=Main;4=Y", "Pending Job Charges Statement(OUT)")>
    <InlineData("ProdRepModule", "LoadPending_job_charges_statement3", "0=F;1=T;2=1;3=Main;4=Y", "Pending Job Charges Statement(OUT)")>
    <InlineData("ProdRepModule", "LoadPending_job_charges_statement_sale1", "0=Ram Traders;1=Shirt;2=F;3=T;5=Y;6=Y;7=J1", "Job Work Statement (In-house FG)")>
    <InlineData("ProdRepModule", "LoadPending_job_charges_statement_sale", "0=ALL;3=ALL;6=F;7=T;8=Name;9=Y;10=Y;11=Y", "Job Work Statement (In-house FG)")>
    <InlineData("ProdRepModule", "LoadBlendMasterlist", "", "Blend Production List")>
    <InlineData("ProdRepModule", "loadCostSheet", "0=Shirt Kit;1=T;2=Weighted Average;3=Main;4=All Location", "Cost Sheet - Process BOM Based")>
    <InlineData("JobWorkRepModule", "loadPendingfinishgoodsoutItemwise", "0=ALL;3=ALL;6=F;7=T;8=Name;9=Main;10=Dated;11=Y", "Pending FG Out (Item Wise)")>
    Public Sub ReportsWithoutTheirDataGiveNoRows(ByVal Cls As String, ByVal Proc As String, ByVal Spec As String, ByVal Heading As String)
        Dim Filters As New List(Of Object)
        For Each Part As String In Spec.Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim Value As String = Part.Split("="c)(1)
            Filters.Add(CInt(Part.Split("="c)(0)))
            Filters.Add(If(Value = "F", CObj(F), If(Value = "T", CObj(T), Value)))
        Next
        Assert.Equal(0, Run(Cls, Proc, Filters.ToArray()).Items.Count)
        Assert.Equal(Heading, Labels("LableHading").Text)
    End Sub

    ''' <summary>Runs report Proc of class Cls as a report window does (see ReportRunner), the unset filters "N".</summary>
    Private Function Run(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run(Cls, Proc, Filters) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

End Class

''' <summary>
''' Production reports on ChallanCompany with, in June 2024, job card JC/1 (27-Jun) of 3 Shirt for
''' Ram Traders through Stitching with one parameter line, before any status is given. Job cards,
''' their reference rows (OpenJobCardRef) and the entries that work them (Tran1.JCrdVchcode, JobCard)
''' are kept by screens outside this project, so they are put in here.
''' </summary>
Public Class JobCardTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran1 (VchCode, VchType, Dated, VchNo, V1, V5, V8, V10) SELECT MAX(VchCode) + 1, 42, ?, 'JC/1', ?, ?, ?, 3 FROM Tran1",
            New Object() {#6/27/2024#, Co.Code("Ram Traders"), Co.Code("Shirt"), Co.Code("Pcs")})
        AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran2 (VchCode, VchType, MasterCode1) SELECT VchCode, 42, ? FROM Tran1 WHERE VchNo = 'JC/1'", New Object() {Co.Code("Stitching")})
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, ItemCode, MainQty, Para1, Para2, Para3, Para4, Para5) SELECT VchCode, 42, ?, 3, 'Red', 'XL', '', '', '' FROM Tran1 WHERE VchNo = 'JC/1'", New Object() {Co.Code("Shirt")})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Tbl As String In {"ItemParameterDetails", "Tran2", "OpenJobCardRef", "JobCard", "Tran1"}
            DatabaseHandles.Connection2.Execute("DELETE FROM " & Tbl & " WHERE VchCode IN (SELECT VchCode FROM Tran1 WHERE VchNo IN ('JC/1', 'JP/1'))")
        Next
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub JobCardStatementShowsTheProcessesOfACardWithNoStatusYet()
        Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "loadOpenJobCardSatusReport12", 0, F, 1, T, 2, "Main", 7, "Y", 8, "Y")
        Assert.Equal({"27-06-2024|JC/1|Shirt|3.00|Pcs", "||Parameters : Red||", "||Stitching||"}, Rows(List))
    End Sub

    <Fact>
    Public Sub JobCardStatusIsCompleteOnceTheEntryThatWorksItIsDone()
        ' Reference 201 of JC/1, worked by production JP/1 (28-Jun), not yet done.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO OpenJobCardRef (Dated, RefCode, VchNo, VchCode, VchType, Srno, ItemCode, ProcessCode, MainQty, MainUnit) SELECT Dated, 201, VchNo, VchCode, 42, 1, V5, ?, V10, V8 FROM Tran1 WHERE VchNo = 'JC/1'", New Object() {Co.Code("Stitching")})
        AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran1 (VchCode, VchType, Dated, VchNo, JCrdVchcode, JCrdRequire) SELECT MAX(VchCode) + 1, ?, ?, 'JP/1', 201, 1 FROM Tran1", New Object() {PRODUCTION, #6/28/2024#})
        AccountingVoucherUDT.RunParamQuery("INSERT INTO JobCard (VchCode, VchNo, ItemCode, Status) SELECT VchCode, VchNo, ?, 0 FROM Tran1 WHERE VchNo = 'JP/1'", New Object() {Co.Code("Shirt")})
        Assert.Equal("27-06-2024|JC/1|Shirt|3.00|Pcs|Working", Row(Runner.Run("ProdRepModule", "loadOpenJobCardDetailed", 0, F, 1, T, 2, "Main"), 0))
        DatabaseHandles.Connection2.Execute("UPDATE JobCard SET Status = 1 WHERE VchNo = 'JP/1'")
        Assert.Equal("27-06-2024|JC/1|Shirt|3.00|Pcs|Complete", Row(Runner.Run("ProdRepModule", "loadOpenJobCardDetailed", 0, F, 1, T, 2, "Main"), 0))
    End Sub

    <Fact>
    Public Sub CostSheetWithSixParametersKeepsItsTotalUnderAmount()
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 6
            Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "loadcostsheetbillmaterial", 0, "Shirt Kit", 1, T, 2, "Weighted Average", 3, "1", 4, "All Location", 5, "Y", 6, "Y")
            Assert.Equal("Amount", List.Columns(12).Text)
            Assert.Equal("Grand Total||||||||||||1,334.00", Row(List, 3))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub
End Class

''' <summary>
''' The job charges and in-house finished goods job work statements on ChallanCompany. The
''' finished goods tracking rows (TrackFinishGoods), which screens outside this project write, are
''' put in by SQL for job FG-1 of Shyam and Sons: Shirts received on MRN/2 (6, tracking T-6) and
''' PCR/1 (3, T-3), of which JW/2 clears 2 of the first and RRI/1 1 of the second; each case takes
''' them out again.
''' </summary>
Public Class JobWorkStatementTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub JobChargesStatementListsAChallanDueAfterTheRange()
        ' JT/1 (22-Jun, 2 Shirt, charges 60) numbered 7, and its billing by P/1 (charges 30), both
        ' due 5-Jul: nothing of the reference falls due in June, so its quantities show 0.
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET VchNo = '7', DueDate = #05-Jul-2024# WHERE RefCode = 103")
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "LoadPending_job_charges_statement3", 0, F, 1, T, 2, "7", 3, "Main", 4, "Y")
            Assert.Equal({"22-06-2024|7||Shyam and Sons|Shirt|0.00|0.00|0.00|Pcs|60.00|R103", "15-06-2024|7||Shyam and Sons|Shirt|0.00|0.00|0.00|Pcs|-30.00|R103"}, Rows(List))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET VchNo = 'JT/1', DueDate = Dated WHERE RefCode = 103 AND Method = 1")
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET VchNo = 'P/1', DueDate = Dated WHERE RefCode = 103 AND Method = 2")
        End Try
    End Sub

    <Fact>
    Public Sub InHouseJobStatementListsEachDeliveryWithItsOwnClearings()
        Tracking()
        Try
            ' Each receipt is followed by its own clearing only, with that receipt's pending and tracking ID.
            Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "LoadPending_job_charges_statement_sale1", 0, "Shyam and Sons", 1, "Shirt", 2, F, 3, T, 5, "Y", 6, "Y", 7, "FG-1")
            Assert.Equal({"11-06-2024|MRN/2 ; |Shyam and Sons|Shirt|Pcs|6.00|2.00|4.00|T-6", "19-06-2024|JW/2 ; |Shyam and Sons|Shirt|Pcs|0.00|2.00|4.00|T-6",
                          "18-06-2024|PCR/1 ; |Shyam and Sons|Shirt|Pcs|3.00|1.00|2.00|T-3", "21-06-2024|RRI/1 ; |Shyam and Sons|Shirt|Pcs|0.00|1.00|2.00|T-3"}, Rows(List))
        Finally
            Untrack()
        End Try
    End Sub

    <Fact>
    Public Sub InHouseJobSummaryCountsDaysFromTheReceipt()
        ' Days runs from each receipt to 30-Jun, also where the regional settings put the month first.
        Tracking()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "LoadPending_job_charges_statement_sale", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Y", 10, "Y", 11, "Y")
            Assert.Equal({"11-06-2024|FG-1||Shyam and Sons|Shirt|Blue|M|Pcs|6.00|2.00|4.00|T-6|19", "18-06-2024|FG-1||Shyam and Sons|Shirt|Blue|M|Pcs|3.00|1.00|2.00|T-3|12"}, Rows(List))
        Finally
            Untrack()
        End Try
    End Sub

    <Fact>
    Public Sub PendingFGOutItemWiseTotalsEveryJobOfAnItem()
        ' JW/2 sends out Shirts under two jobs, FG-1 (2) and FG-2 (3): the item's row shows both.
        For Each R As Object() In {New Object() {"FG-1", 2}, New Object() {"FG-2", 3}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, VchCode, JobId, Method, RecType, Dated, DueDated, VchType, PartyCode, ItemCode, V1) SELECT 1, VchCode, ?, 1, 11, Dated, Dated, VchType, ?, ?, ? FROM Tran1 WHERE VchNo = 'JW/2'",
                New Object() {R(0), Co.Code("Shyam and Sons"), Co.Code("Shirt"), R(1)})
        Next
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("JobWorkRepModule", "loadPendingfinishgoodsoutItemwise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Dated", 11, "Y")
            Assert.Equal({"Shirt|5.00|Pcs"}, Rows(List))
            Assert.Equal("5.00", Runner.Footer(1))
        Finally
            Untrack()
        End Try
    End Sub

    <Fact>
    Public Sub PendingFGOutDetailShowsSixParametersOnEveryRow()
        ' Garments set up with six parameters; JW/2's Shirt line (FG-1 2, FG-2 3) carries all six.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2, P3, P4, P5, P6) VALUES (" & Co.Code("Garments") & ", 6, 'Colour', 'Size', 'Fit', 'Cloth', 'Collar', 'Sleeve')")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO FGParameterDetails (Vchcode, Vchtype, ItemCode, ItemSrno, Srno, Para1, Para2, Para3, Para4, Para5, Para6) SELECT VchCode, VchType, ?, 1, 1, 'Blue', 'M', 'Slim', 'Cotton', 'Round', 'Half' FROM Tran1 WHERE VchNo = 'JW/2'", New Object() {Co.Code("Shirt")})
        For Each R As Object() In {New Object() {"FG-1", 2}, New Object() {"FG-2", 3}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, VchCode, JobId, Method, RecType, Dated, DueDated, VchType, PartyCode, ItemCode, V1) SELECT 1, VchCode, ?, 1, 11, Dated, Dated, VchType, ?, ?, ? FROM Tran1 WHERE VchNo = 'JW/2'",
                New Object() {R(0), Co.Code("Shyam and Sons"), Co.Code("Shirt"), R(1)})
        Next
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("JobWorkRepModule", "loadPendingfinishgoodsoutItemwise", 0, "ONE", 2, "Shirt", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Dated", 11, "Y")
            Assert.Equal("Ref. No.|Date|Party|P1(Colour)|P2(Size)|P3(Fit)|P4(Cloth)|P5(Collar)|P6(Sleeve)|Total Qty.|Unit|Pending Qty.|Due Date", Columns(List))
            Assert.Equal({"FG-1|19-06-2024|Shyam and Sons|Blue|M|Slim|Cotton|Round|Half|2.00|Pcs|2.00|19-06-2024",
                          "FG-2|19-06-2024|Shyam and Sons|Blue|M|Slim|Cotton|Round|Half|3.00|Pcs|3.00|19-06-2024"}, Rows(List))
        Finally
            Untrack()
            DatabaseHandles.Connection2.Execute("DELETE FROM FGParameterDetails WHERE Para6 = 'Half'")
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE P6 = 'Sleeve'")
        End Try
    End Sub

    <Fact>
    Public Sub JobWorkOutStatementListsAnIssueWithNoDueDate()
        DatabaseHandles.Connection2.Execute("UPDATE VchJobDetails SET DueDated = NULL WHERE VchNo = 'JW/2'")
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("JobWorkRepModule", "loadJobWorkOutStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 13, "N", 14, "Y", 15, "N", 16, "ALL", 19, "N")
            Assert.Equal("19-06-2024|JW/2|J81||Shyam and Sons|Shirt|Pcs|5.00|3.00|2.00|450.00|900.00||||||", Row(List, 0))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE VchJobDetails SET DueDated = Dated WHERE VchNo = 'JW/2'")
        End Try
    End Sub

    <Fact>
    Public Sub JobWorkOutParaStatementShowsEveryColumnTogether()
        ' Job cards, tracking, parameters, prices, adjustments and the 20 optional fields: 43 cells a
        ' row. JW/2's optional fields 1 and 20 (kept by a voucher screen outside this project).
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchOtherInfo (Vchcode, Op1, Op20) SELECT VchCode, ?, ? FROM Tran1 WHERE VchNo = 'JW/2'", New Object() {"A", "Red"})
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("JobWorkRepModule", "JobWorkOutParaStatement", 0, "ALL", 3, "ALL", 5, "Shirt", 6, F, 7, T, 8, "Name", 10, "Y", 11, "Y", 12, "N", 14, "Y", 15, "Y", 16, "ALL", 19, "Y")
            Assert.Equal(43, List.Columns.Count)
            Assert.Equal("19-06-2024|JW/2|J81|||Shyam and Sons|Shirt||||Pcs|5.00|3.00|2.00|450.00|900.00" & New String("|"c, 8) & "A" & New String("|"c, 19) & "Red", Row(List, 0))
            ' JR/2 took back 3 of the 5 at 450: its row fills the adjustment cells only.
            Assert.Equal(New String("|"c, 16) & "25-06-2024| ; JR/2|3.00|0.00|-450.00|-1,350.00|" & New String("|"c, 20), Row(List, 1))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM VchOtherInfo WHERE Op20 = 'Red'")
        End Try
    End Sub

    Private Sub Tracking()
        For Each R As Object() In {New Object() {"MRN/2", 1, 201, 6, "T-6"}, New Object() {"PCR/1", 1, 202, 3, "T-3"}, New Object() {"JW/2", 2, 201, -2, ""}, New Object() {"RRI/1", 2, 202, -1, ""}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, VchCode, JobId, Method, Dated, DueDated, VchType, SeriesCode, PartyCode, ItemCode, V1, V4, RefCode, TrackID) " &
                "SELECT 1, VchCode, 'FG-1', ?, Dated, Dated, VchType, SeriesCode, ?, ?, ?, ?, ?, ? FROM Tran1 WHERE VchNo = ?",
                New Object() {R(1), Co.Code("Shyam and Sons"), Co.Code("Shirt"), R(3), Co.Code("Pcs"), R(2), R(4), R(0)})
            ' A receipt's item parameters (colour Blue, size M), kept by a screen outside this project.
            If R(1) = 1 Then AccountingVoucherUDT.RunParamQuery("INSERT INTO FGParameterDetails (Vchcode, Vchtype, ItemCode, ItemSrno, Srno, Para1, Para2, TrackingID) SELECT VchCode, VchType, ?, 1, 1, 'Blue', 'M', ? FROM Tran1 WHERE VchNo = ?", New Object() {Co.Code("Shirt"), R(4), R(0)})
        Next
    End Sub

    Private Sub Untrack()
        DatabaseHandles.Connection2.Execute("DELETE FROM TrackFinishGoods WHERE JobId IN ('FG-1', 'FG-2')")
        DatabaseHandles.Connection2.Execute("DELETE FROM FGParameterDetails WHERE TrackingID IN ('T-6', 'T-3')")
    End Sub
End Class

''' <summary>
''' Production reports on a company of their own (ChallanCompany again), so that what a case adds
''' changes no figure of ChallanAndJobWorkReportTests.
''' </summary>
Public Class ProductionReportTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Fixture As ChallanCompany
    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Me.Fixture = Fixture
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub OneWorkOrderReportInAllUnitsNamesEachUnit()
        ' WO/2 of 15-Jul-2024, numbered as the program numbers it (right-aligned in 20), orders 4
        ' Shirt in Stitching, none made yet: all 4 pending, counted in the main unit.
        Dim No As String = "WO/2".PadLeft(20)
        Fixture.Challan(WORK_ORDER, No, #7/15/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 4.0, 500.0}})
        Fixture.Ref(112, 41, 1, No, Co.Code("Shirt"), 4, 2000, 0, 1)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & " WHERE RefCode = 112")
        ' Main, alternate and sub unit Pcs, Box, Box (an item without a sub unit keeps its alternate
        ' unit there); the parameter (none given) and the work area follow.
        For Each Para As String In {"N", "Y"}
            Dim List As Windows.Forms.ListView = Runner.Run("MixReport", "loadOneWorkOrderReport", 0, "ALL", 3, "", 4, "WO/2", 5, #7/15/2024#, 7, "All", 8, "Dated", 9, "Output Goods", 10, Para, 11, "N", 13, "Y", 14, "N")
            Assert.Equal({"WO/2|Shirt|Pcs|Box|Box|" & If(Para = "Y", "|", "") & "Open Area|4.00||4.00|Output Goods"}, Rows(List))
        Next
    End Sub

    <Fact>
    Public Sub JobCardStatusShowsEachReceiptOnceUnderItsIssue()
        ' Entries made against job card reference 131 (the link and the item references are kept by
        ' screens outside this project, so they are put in here): issues JI/1 (2-Jul, 4 Shirt,
        ' reference 131, tracking T-131) and JI/2 (3-Jul, 2 Trouser, reference 132, T-132), and
        ' receipt JRC/1 (5-Jul, 3 Shirt back against 131), each in its item's unit. The Main Qty. total is 4 - 3 + 2 = 3.
        Fixture.Challan(MATERIAL_ISSUE, "JI/1", #7/2/2024#, Co.Code("Shyam and Sons"), 3, {New Object() {Co.Code("Shirt"), 4.0, 450.0}})
        Fixture.Challan(MATERIAL_ISSUE, "JI/2", #7/3/2024#, Co.Code("Shyam and Sons"), 3, {New Object() {Co.Code("Trouser"), 2.0, 800.0}})
        Fixture.Challan(MATERIAL_RECEIPT, "JRC/1", #7/5/2024#, Co.Code("Shyam and Sons"), 3, {New Object() {Co.Code("Shirt"), 3.0, 450.0}})
        Fixture.Ref(131, 3, 1, "JI/1", Co.Code("Shirt"), 4, 1800) : Fixture.Ref(132, 3, 1, "JI/2", Co.Code("Trouser"), 2, 1600)
        Fixture.Ref(131, 3, 2, "JRC/1", Co.Code("Shirt"), -3, -1350)
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET JCrdVchcode = 131, JCrdRequire = 1 WHERE VchNo IN ('JI/1', 'JI/2', 'JRC/1')")
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET T4 = 'T-131' WHERE RefCode = 131")
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET T4 = 'T-132' WHERE RefCode = 132")
        ' Without and with the two item parameters (Colour, Size; none given).
        For Each Para As String In {"N", "Y"}
            Dim P As String = If(Para = "Y", "||", "")
            Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "LoadOpenJobCardDetailed3", 0, #7/1/2024#, 1, #7/31/2024#, 2, 131, 3, Para, 4, "Main")
            Assert.Equal({"02-07-2024|R131||Shirt|" & P & "4.00|Pcs|T-131|02-07-2024", "05-07-2024|R131||Shirt|" & P & "-3.00|Pcs|T-131|05-07-2024", "03-07-2024|R132||Trouser|" & P & "2.00|Pcs|T-132|03-07-2024"}, Rows(List))
            Assert.Equal("3.00", Runner.Footer(If(Para = "Y", 6, 4)))
        Next
    End Sub

    <Fact>
    Public Sub ProductionVarianceSummaryCountsOnlyTheProductionOfTheRange()
        ' PD/2 of 2-Jul-2024 makes 3 Shirt from 6 Trouser by Shirt Kit; June still has only PD/1,
        ' 2 Shirt at 1,700 made from 4 Trouser at 850, just as the bill of material asks.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PRODUCTION, "PD/2", #7/2/2024#, Co.Code("Main Store"), 0, {New Object() {Co.Code("Shirt"), 3.0, 1700.0}}, Nothing, 0, {New Object() {Co.Code("Trouser"), 6.0, 850.0}})
        H.BOMCode = Co.Code("Shirt Kit") : H.BOMQty = 3 : H.BomUnitCode = Co.Code("Pcs")
        Co.Code("PD/2") = New InventryVoucherUDT().SaveInvVoucher(H, PRODUCTION, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "LoadProductionVariance_Summary", 0, "Shirt Kit", 1, F, 2, T, 3, "--All Series--", 4, "Y", 5, "Y")
        Assert.Equal("Shirt Kit|Pcs|2.00|||||||", Row(List, 0))
        Assert.Equal("Shirt|Pcs||2.00|||1,700.00|3,400.00|0.00|0.00%", Row(List, 1))
        Assert.Equal("Trouser||||4.00|4.00|850.00|3,400.00|0.00|0.00%", Row(List, 2))
    End Sub

End Class

''' <summary>
''' ChallanCompany plus labour charges and a job card, kept by screens outside this project and so
''' inserted: on production PD/1, worker Ramesh on 2 Shirt at 50 in Stitching and a line of 1 at
''' 30 in Washing with no worker, neither with a unit; job card JC/1 (27-Jun, 3 Shirt) with
''' reference 121, against which PD/1 was made and its job card marked done.
''' </summary>
Public Class JobCardCompany
    Inherits ChallanCompany

    Public Sub New()
        For Each M As Object() In {New Object() {"Ramesh", 210}, New Object() {"Washing", MasterConfig.eMasterType.ProcessMaster}}
            Dim Master As New MasterConfig.udtMasterGeneral
            Master.Name = M(0) : Master.PrintName = Master.Name : Master.MasterType = M(1)
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Master, "Admin"))
            Co.Code(Master.Name) = Co.Config.AfterSaveMasterCode
        Next
        For Each L As Object() In {New Object() {1, Co.Code("Ramesh"), Co.Code("Stitching"), 2.0, 50.0, 100.0}, New Object() {2, 0, Co.Code("Washing"), 1.0, 30.0, 30.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO LabourCharges (VchCode, VchType, VchNo, ItemSrno, SrNo, MasterCode, Dated, v1, v2, v3, v5, v6) SELECT VchCode, VchType, VchNo, ?, 1, ?, Dated, ?, ?, ?, ?, ? FROM Tran1 WHERE VchNo = 'PD/1'",
                New Object() {L(0), Co.Code("Shirt"), L(1), L(2), L(3), L(4), L(5)})
        Next
        Challan(Job_Card_No, "JC/1", #6/27/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 3.0, 500.0}})
        DatabaseHandles.Connection2.Execute("INSERT INTO OpenJobCardRef (Dated, RefCode, VchNo, VchCode, VchType) VALUES (#27-Jun-2024#, 121, 'JC/1', " & Co.Code("JC/1") & ", 42)")
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET JCrdVchcode = 121, JCrdRequire = 1 WHERE VchNo = 'PD/1'")
        DatabaseHandles.Connection2.Execute("INSERT INTO JobCard (Vchcode, VchNo, ItemSrNo, ItemCode, Status) VALUES (" & Co.Code("PD/1") & ", 'PD/1', 1, " & Co.Code("Shirt") & ", True)")
    End Sub
End Class

Public Class LabourAndLinkedJobCardTests
    Implements IClassFixture(Of JobCardCompany)

    Private ReadOnly Runner As New ReportRunner()

    <Fact>
    Public Sub LabourChargesShowALineWithoutUnitOrWorker()
        Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "loadVoucherLabourChargesReport", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#)
        Assert.Equal({"23-06-2024|PD/1|Shirt||1.00|30.00|30.00", "||Shirt||2.00|50.00|100.00"}, Rows(List))
        List = Runner.Run("ProdRepModule", "loadLabourChargesReport", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#)
        Assert.Equal("||||Washing|1.00|30.00|30.00|", Row(List, 1))
    End Sub

    <Fact>
    Public Sub AJobCardWhoseLinkedCardIsDoneIsComplete()
        Dim List As Windows.Forms.ListView = Runner.Run("ProdRepModule", "loadOpenJobCardSatusReport", 0, #6/1/2024#, 1, #6/30/2024#, 2, "Main", 9, "Y")
        Assert.StartsWith("27-06-2024|JC/1|", Row(List, 0))
        Assert.EndsWith("|Complete", Row(List, 0))
    End Sub
End Class

''' <summary>
''' The quotation registers on ChallanCompany with the item parameters of Garments, its own
''' parameter configuration (one parameter, Fit, put in as the configuration screen keeps it), and
''' a purchase quotation PQ/2 and a sale quotation SQ/2 of 12-Jun, each of 3 pieces at 650 with one
''' parameter line (Fit Slim), saved through InventryVoucherUDT.
''' </summary>
Public Class QuotationRegisterTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub QuotationRegistersShowTheParametersOfTheItemsOwnGroup()
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (" & Co.Code("Garments") & ", 1, 'Fit')")
        For Each Q As Object() In {New Object() {PURCHASE_QUOTATION, "PQ/2", "Shyam and Sons", "GST Purchase", "Trouser"}, New Object() {SALE_QUOTATION, "SQ/2", "Ram Traders", "GST Sale", "Shirt"}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, Q(0), Q(1), #6/12/2024#, Co.Code(Q(2)), Co.Code(Q(3)), {New Object() {Co.Code(Q(4)), 3.0, 650.0}}, Nothing)
            H.GridInfo(0).udtVchItemMCBinRef(0).udtItmParameterRef = {New NewMasterService.udtItmParameterDetails With {.Para1 = "Slim", .MainQty = 3}}
            Co.Code(Q(1)) = New InventryVoucherUDT().SaveInvVoucher(H, Q(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next

        Dim List As Windows.Forms.ListView = Runner.Run("QuotationRepModule", "LoadPQ_Register", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 9, "Y", 13, "Y", 17, "Y")
        Assert.Equal({"09-06-2024|PQ/1|Shyam and Sons|Trouser|Main Store|GST Purchase|8.00|Pcs", "12-06-2024|PQ/2|Shyam and Sons|Trouser|Main Store|GST Purchase|3.00|Pcs",
                      "|||***** Parameter wise details *****||||", "|||P1(Fit) : Slim , Qty : 3.00(Pcs)||||"}, Rows(List))
        ' The detail rows of the sale register leave the voucher's alternate and sub quantities out.
        List = Runner.Run("QuotationRepModule", "LoadSQ_Register", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 9, "Y", 13, "Y", 16, "Y")
        Assert.Equal({"08-06-2024|SQ/1|Ram Traders|Shirt|Main Store|GST Sale|-10.00|Pcs|0.00||0.00|", "12-06-2024|SQ/2|Ram Traders|Shirt|Main Store|GST Sale|-3.00|Pcs|0.00||0.00|",
                      "|||***** Parameter wise details *****|| ||||||", "|||P1(Fit) : Slim , Qty : 3.00(Pcs)|| ||||||"}, Rows(List))
    End Sub

    <Fact>
    Public Sub PurchaseQuotationRegisterOfOneSeriesShowsTheBillUnderItsHeaders()
        ' Series Quotes of purchase quotations with two optional fields, as the series screen keeps
        ' it, and PQ/3 in it on 1-Jul on supplier bill B-77 of 28-Jun.
        DatabaseHandles.Connection2.Execute("INSERT INTO Master1 (Code, MasterType, Name, V1, V14) VALUES (4127, 21, 'Quotes', 27, 2)")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (4127, 1, 'Mode', 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterOptional (MasterCode, SrNo, Caption, Type) VALUES (4127, 2, 'Terms', 1)")
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE_QUOTATION, "PQ/3", #7/1/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 3.0, 650.0}}, Nothing)
        H.SeriesCode = 4127 : H.udtVchPurchaseGst.PurchaseBillNo = "B-77" : H.udtVchPurchaseGst.Dated = #6/28/2024#
        Co.Code("PQ/3") = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE_QUOTATION, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)

        Dim List As Windows.Forms.ListView = Runner.Run("QuotationRepModule", "LoadPQ_Register", 0, "ALL", 3, "ALL", 5, "Quotes", 6, #7/1/2024#, 7, #7/31/2024#, 8, "Name", 9, "Y", 15, "Y", 16, "Y", 17, "Y")
        Assert.Equal("Date|Vch No|Party Name|Item Name|Location|Purchases Type|Quantity|Unit|Mode|Terms|Purchase Bill Date|Purchase Bill No.|Desc. Of Goods", Columns(List))
        Assert.Equal({"01-07-2024|PQ/3|Shyam and Sons|Trouser|Main Store|GST Purchase|3.00|Pcs|||||", "||||||||||28-06-2024|B-77|"}, Rows(List))
    End Sub
End Class

''' <summary>
''' The sale analysis reports on ChallanCompany's June sales: S/1 to Ram Traders (5 Shirt at 600
''' and 2 Trouser at 1,000, GST 12%, with 100 of packing charges) and SR/1 (1 Shirt back at 600).
''' The items have no alternate unit.
''' </summary>
Public Class ItemAndGroupWiseSaleTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub ItemWiseSaleOfAVoucherRangeShowsOnlyItsItems()
        ' S/1 to SR/1 without the packing charges line: 5 less 1 Shirt, 3,000 less 600.
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "LoadSale_Analysis_Item_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Voucher-Wise", 10, "S/1", 12, "SR/1", 14, "Name", 15, "Main", 16, "Y", 19, "Net Sale")
        Assert.Equal({"Shirt|6205|Garments|Pcs|4.00|2,400.00|600.00", "Trouser|6205|Garments|Pcs|2.00|2,000.00|1,000.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub ItemWiseSaleInAnAlternateUnitTheItemsLackShowsTheirAmounts()
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "LoadSale_Analysis_Item_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Alternate", 16, "Y", 19, "Sales Only")
        Assert.Equal({"Shirt|6205|Garments||0.00|3,000.00|0.00", "Trouser|6205|Garments||0.00|2,000.00|0.00"}, Rows(List))
        ' Without a quantity in that unit, the price of each bill is 0.
        List = Runner.Run("SalePurchaseModule", "loadSalesItemWiseStandardDateVoucherWise1", 1, "ALL", 4, "ALL", 7, "Date-Wise", 10, F, 11, T, 13, "Alternate", 14, "Y", 17, "Net Sale", 18, Co.Code("Shirt"))
        Assert.StartsWith("16-06-2024|Ram Traders|S/1|0.00||0|3,000.00|", Row(List, 0))
    End Sub

    <Fact>
    Public Sub ItemWiseSaleOfOnePartyNetsItsReturn()
        Runner.Run("SalePurchaseModule", "LoadSale_Analysis_Item_Date_VchNo_Wise_old", 0, "ALL", 3, "ONE", 5, "Ram Traders", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 19, "Net Sale")
        ' 7 sold less 1 returned; 5,000 less 600; GST 600 less 72.
        Assert.Equal({"6.00", "4,400.00", "528.00"}, {Runner.Footer(4), Runner.Footer(5), Runner.Footer(7)})
    End Sub

    <Fact>
    Public Sub GroupWiseSaleWithReturnsTotalsTheAmountWithItsTax()
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSalesItemGroupWiseStandardDateRange", 0, "N", 1, "", 2, F, 3, T, 4, "Name", 5, "Y", 8, "Y", 9, "Sales And Sales Return", 13, "Y")
        ' Net 4,400 and GST 528.
        Assert.StartsWith("Garments||Pcs|7.00|1.00|6.00|5,000.00|600.00|4,400.00|528.00|4,928.00|", Row(List, 0))
        Assert.Equal("4,928.00", Runner.Footer(10))
    End Sub
End Class

''' <summary>
''' ChallanCompany plus two sales saved through InventryVoucherUDT: S/2 to Shyam and Sons, the
''' other party of Local Debtors, on 18-Jun (3 Shirt at 500 in Pcs and 1 Shirt at 4,000 in Box) and
''' S/3 to Ram Traders on 5-Jul (2 Trouser at 900), a month without returns after June's SR/1.
''' </summary>
Public Class PartySalesCompany
    Inherits ChallanCompany

    Public Sub New()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/2", #6/18/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 3.0, 500.0}, New Object() {Co.Code("Shirt"), 1.0, 4000.0}}, Nothing)
        H.GridInfo(1).MainUnit = Co.Code("Box") : H.GridInfo(1).PerUnitSelection = Co.Code("Box")
        Co.Code("S/2") = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Co.Code("S/3") = VoucherFixture.SaveInv(Co, SALE, "S/3", #7/5/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Co.Code("Trouser"), 2.0, 900.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
    End Sub
End Class

''' <summary>The party-wise sale reports on PartySalesCompany: two parties of one group, two units of one party, two months of one party.</summary>
Public Class PartySalesTests
    Implements IClassFixture(Of PartySalesCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As PartySalesCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub SalesOnlyWithoutTheAmountColumnListsEachParty()
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardDateRange_69", 2, F, 3, T, 5, "N", 7, "Sales Only", 8, "N", 9, "N")
        Assert.Equal({"Ram Traders|7.00", "Shyam and Sons|4.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub PartyWiseLastVisitOfAGroupGivesEachPartyItsOwnSales()
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadPartyWiseSalesDetails", 0, F, 1, T, 2, "GROUP", 3, "Local Debtors", 5, "Y", 6, "N", 7, "Party Master")
        Assert.StartsWith("Ram Traders||7.00|5,000.00|1|", Row(List, 0))
        Assert.StartsWith("Shyam and Sons||4.00|5,500.00|1|", Row(List, 1))
        Assert.Equal({"11.00", "10,500.00"}, {Runner.Footer(2), Runner.Footer(3)})
    End Sub

    <Fact>
    Public Sub APartySellingInTwoUnitsCountsEachSaleOnce()
        ' S/2 is 3 Shirt in Pcs for 1,500 and 1 Shirt in Box for 4,000; Ram Traders nets 6 for 4,400.
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSale_Analysis_Party_Date_VchNo_Wise11", 1, "ALL", 4, "ALL", 7, "Date-Wise", 10, F, 11, T, 12, "Name", 13, "Y", 15, "Y", 16, "Y", 17, "Net Sale", 18, Co.Code("Local Debtors"))
        Assert.Equal({"Ram Traders|Pcs|6.00|4,400.00|1", "Shyam and Sons|Pcs|3.00|1,500.00|1", "Shyam and Sons|Box|1.00|4,000.00|1"}, Rows(List))
        Assert.Equal({"10.00", "9,900.00"}, {Runner.Footer(2), Runner.Footer(3)})
        List = Runner.Run("SalePurchaseModule", "loadSale_Analysis_Party_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 16, "Main", 17, "Y", 18, "N", 19, "Net Sale")
        Assert.Equal({"Local Debtors|10.00|9,900.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub GroupSaleOfAVoucherRangeInANepaliDateCompanyShowsTheRange()
        ' S/1 to S/9 in text order: S/1 and S/3 of Ram Traders (9 for 6,800) and S/2 (4 for 5,500).
        AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD
        Try
            Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSale_Analysis_Party_Date_VchNo_Wise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Voucher-Wise", 10, "S/1", 12, "S/9", 14, "Name", 16, "Main", 17, "Y", 19, "Net Sale")
            Assert.Equal("Vch No. From : S/1 To : S/9", Runner.Labels("Lbl_Header5").Text)
            Assert.Equal({"Local Debtors|13.00|12,300.00"}, Rows(List))
        Finally
            AppGlobals.Comp_CompanyDateType = ""
        End Try
    End Sub

    <Fact>
    Public Sub MonthlySaleOfAGroupAddsEachPartyOnce()
        ' June: Ram Traders 6 for 4,400 and Shyam and Sons 4 for 5,500 (in two units); July: Ram
        ' Traders 2 for 1,800.
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardMonthly", 0, "April", 1, "March", 2, "Y", 6, "Main")
        Dim Cells() As String = Assert.Single(Rows(List)).Split("|"c)
        Assert.Equal({"Local Debtors", "10.00", "9,900.00", "2.00", "1,800.00", "12.00", "11,700.00"}, {Cells(0), Cells(6), Cells(7), Cells(8), Cells(9), Cells(26), Cells(27)})
        Assert.Equal({"10.00", "9,900.00", "12.00", "11,700.00"}, {Runner.Footer(6), Runner.Footer(7), Runner.Footer(26), Runner.Footer(27)})
    End Sub

    <Fact>
    Public Sub MonthlySaleOfAPartyKeepsEachMonthToItself()
        ' July has no return, June's SR/1 stays in June.
        Dim List As Windows.Forms.ListView = Runner.Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardMonthly12", 0, "April", 1, "March", 2, "Main", 3, "Y", 4, Co.Code("Ram Traders"))
        Assert.Equal("6.00|4,400.00|2.00|1,800.00", String.Join("|", Row(List, 0).Split("|"c).Skip(6).Take(4)))
        List = Runner.Run("SalePurchaseModule", "loadSalesPartyGroupWiseStandardMonthly12", 0, "April", 1, "March", 2, "Main", 3, "Y", 4, Co.Code("Shyam and Sons"))
        Assert.Equal("4.00|5,500.00", String.Join("|", Row(List, 0).Split("|"c).Skip(6).Take(2)))
    End Sub
End Class

''' <summary>
''' The sale challan statement on ChallanCompany with a second sale challan, SC/2 to Ram Traders
''' on 13-Jun (2 Trouser at 1000, reference 32, nothing adjusted), of the same item and material
''' centre as SC/1 just before it.
''' </summary>
Public Class SaleChallanStatementTests
    Implements IClassFixture(Of ChallanCompany)

    Private ReadOnly Fixture As ChallanCompany

    Public Sub New(ByVal Fixture As ChallanCompany)
        Me.Fixture = Fixture
    End Sub

    <Fact>
    Public Sub EachChallanShowsItsQuantitiesWithOrWithoutAMaterialCentre()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            Fixture.Challan(MATERIAL_ISSUE, "SC/2", #6/13/2024#, Fixture.Co.Code("Ram Traders"), 8, {New Object() {Fixture.Co.Code("Trouser"), 2.0, 1000.0}})
            Fixture.Ref(32, 8, 1, "SC/2", Fixture.Co.Code("Trouser"), 2, 2000)
            Dim R As New ReportRunner()
            Dim Filters() As Object = {0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N"}
            Assert.Equal("13-06-2024|R32|Ram Traders|Trouser|Main Store|2.00||2.00|Pcs|1,000.00|2,000.00", Row(R.Run("ChallanRepModule", "loadSaleChallan1", Filters), 1))
            ' Challan 3 + 2 = 5, pending 1 + 2 = 3, amount 1,000 + 2,000 = 3,000.
            Assert.Equal({"5.00", "2.00", "3.00", "3,000.00"}, {R.Footer(5), R.Footer(6), R.Footer(7), R.Footer(10)})
            ' The same challan without a material centre.
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET MCCode = 0 WHERE RefCode = 32")
            Assert.Equal("13-06-2024|R32|Ram Traders|Trouser||2.00||2.00|Pcs|1,000.00|2,000.00", Row(R.Run("ChallanRepModule", "loadSaleChallan1", Filters), 1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class

''' <summary>
''' Challan statements on a ChallanCompany of their own, with the references that a case adds:
''' DN/2's 2 Trouser fully taken by S/1, and a second reference of PCR/2 (1 Trouser at 800).
''' </summary>
Public Class ChallanLinesTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Fixture As ChallanCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Me.Fixture = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub DeliveryNoteLineFullyAdjustedShowsNoPrice()
        ' Trouser: 2 ordered, 2 adjusted, 2 - 2 = 0 pending; the price (2,000 over 0) stays blank.
        Fixture.Ref(12, 6, 2, "S/1", Fixture.Co.Code("Trouser"), -2, -2000)
        Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "loadDeliveryNoteStatement", 0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("|||Trouser|Main Store|2.00|2.00|0.00|Pcs||2000", Row(List, 1))
    End Sub

    <Fact>
    Public Sub PurchaseReturnChallanShowsEachReferenceOfOneItem()
        ' References 62 (2 Trouser at 1,600, 1 returned) and 63 (1 at 800) of Shyam and Sons:
        ' ordered 2 + 1 = 3, pending 1 + 1 = 2, amount 800 + 800 = 1,600.
        Fixture.Ref(63, 10, 1, "PCR/2", Fixture.Co.Code("Trouser"), 1, 800)
        Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "loadPurcReturnChallanold2", 0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "N", 10, "N")
        Assert.Equal("18-06-2024|R63|Shyam and Sons|Trouser|Main Store|1.00||1.00|Pcs|800.00|800.00", Row(List, 1))
        Assert.Equal({"3.00", "2.00", "1,600.00"}, {Runner.Footer(5), Runner.Footer(7), Runner.Footer(10)})
    End Sub
End Class

''' <summary>
''' The internal challan reports of ChallanCompany (IC/1, 19-Jun, 2 Shirt at 450 from Main Store
''' to Shop, job J71, 1 back by ICI/1 on 24-Jun) with every column they can add, on a company of
''' their own, as the cases change its job lines.
''' </summary>
Public Class InternalChallansTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()
    ' All quantities, price, adjustments, job and tracking columns and the twenty other-info columns.
    Private ReadOnly Every() As Object = {0, "--All Series--", 1, "ALL", 3, "ALL", 4, "ALL", 7, "ALL", 10, "ALL", 13, F, 14, T, 15, "Name", 16, "All", 17, "Y", 18, "Y", 19, "N", 20, "N", 21, "Y", 22, "Y", 23, "Y", 24, "ALL"}
    ' The registers' filters, with the job columns.
    Private ReadOnly Registers() As Object = {0, "--All Series--", 1, "ALL", 4, "ALL", 7, "ALL", 10, "ALL", 13, F, 14, T, 15, "Name", 16, "All", 17, "Y", 18, "Y", 19, "Y", 20, "N", 21, "N", 22, "ALL"}

    Public Sub New(ByVal Fixture As ChallanCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub StatementsWithEveryColumnFillEachRow()
        ' IC/1's other information (kept by the voucher screen), Op20 "Rack 7".
        DatabaseHandles.Connection2.Execute("INSERT INTO VchOtherInfo (Vchcode, Op20) SELECT VchCode, 'Rack 7' FROM Tran1 WHERE VchNo = 'IC/1'")
        Try
            ' 48 columns: the issue of 2, 1 cleared by ICI/1, 1 pending; no alternate quantity; the
            ' amount 900 less the 450 brought back, so 450 over 1 pending; 9 adjustment and 20 Op cells.
            Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "JobIternalChallanParaStatement", Every)
            Assert.Equal("19-06-2024|IC/1|J71|||Shop|Shirt||||Pcs|2.00|1.00|1.00|0.00|0.00|0.00|450.00|450.00" & New String("|"c, 29) & "Rack 7", Row(List, 0))
            Assert.Equal("All Accounts", Runner.Labels("Lbl_Header2").Text)
            ' 44 columns, the same challan with its due date.
            List = Runner.Run("ChallanRepModule", "loadInternalChallanStatement", Every)
            Assert.StartsWith("19-06-2024|IC/1|J71|19-06-2024||Main Store|Shop|Shirt|Pcs|2.00|1.00|1.00|", Row(List, 0))
            Assert.EndsWith("||Rack 7", Row(List, 0))
            Assert.Equal("All Accounts", Runner.Labels("Lbl_Header2").Text)
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM VchOtherInfo")
        End Try
    End Sub

    <Fact>
    Public Sub ReportsOfAJobLineWithoutDueDateShowItBlank()
        DatabaseHandles.Connection2.Execute("UPDATE VchJobDetails SET DueDated = NULL")
        Try
            Assert.StartsWith("19-06-2024|IC/1|J71|||Main Store|Shop|Shirt|Pcs|2.00|", Row(Runner.Run("ChallanRepModule", "loadInternalChallanStatement", Every), 0))
            Assert.Equal("19-06-2024|IC/1|J71||Main Store|Shop|Shirt|||Pcs|2.00|0.00|0.00|900.00", Row(Runner.Run("ChallanRepModule", "loadInternalChallanStatementReg", Registers), 0))
            Assert.Equal("24-06-2024|ICI/1|J71||Main Store|Shop|Shirt|||Pcs|1.00|0.00|0.00|-450.00", Row(Runner.Run("ChallanRepModule", "loadInternalChallanStatementOutReg", Registers), 0))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE VchJobDetails SET DueDated = Dated")
        End Try
    End Sub

    <Fact>
    Public Sub AProcessFilterLeavesOutTheChallansOfNoProcess()
        Dim Stitching() As Object = {10, "ONE", 12, "Stitching"}
        Assert.Equal(0, Runner.Run("ChallanRepModule", "JobIternalChallanParaStatement", Every.Concat(Stitching).ToArray()).Items.Count)
        Assert.Equal(0, Runner.Run("ChallanRepModule", "loadInternalChallanStatement", Every.Concat(Stitching).ToArray()).Items.Count)
        Assert.Equal(0, Runner.Run("ChallanRepModule", "loadInternalChallanStatementOutReg", Registers.Concat(Stitching).ToArray()).Items.Count)
    End Sub

    <Fact>
    Public Sub AdjustmentDetailsShowTrackingOnlyWithItsOwnFilter()
        ' Filter 14 carries the statement's Job Id flag, 15 its Tracking flag (the row's Tag). The
        ' challan of 2 at 900 (450 each), no wastage, its pending left to the adjustment rows.
        Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "loadIntChallanParaStatementdet", 0, "Shop", 1, "Shirt", 2, "Main Store", 3, "", 4, "71", 6, F, 7, T, 8, "J71", 9, "Y", 14, "Y", 15, "N", 18, "", 19, "", 20, "", 21, "", 22, "")
        Assert.Equal("19-06-2024|IC/1 ; |Shop|Shirt|Pcs|2.00||0.00||450.00|900.00||", Row(List, 0))
    End Sub
End Class

''' <summary>
''' The NRGP receipt register on ChallanCompany with NGR/2, an NRGP receipt (type 5) from Shyam
''' and Sons on 23-Jun of 2 Trouser at 800, saved without a material centre as a company keeping
''' none saves it.
''' </summary>
Public Class NrgpReceiptTests
    Implements IClassFixture(Of ChallanCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New(ByVal Fixture As ChallanCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub NrgpReceiptRegisterShowsALineWithoutAMaterialCentre()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, MATERIAL_RECEIPT, "NGR/2", #6/23/2024#, Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Trouser"), 2.0, 800.0}}, Nothing)
        H.MatIssRecType = 5 : H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0
        Call New InventryVoucherUDT().SaveInvVoucher(H, MATERIAL_RECEIPT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Dim Runner As New ReportRunner()
        Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "loadNonReturnableMaterialRcv", 0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name")
        ' 2 at 800 is 1,600; with NGR/1's 1 at 800, 3 and 2,400 in all.
        Assert.Equal("23-06-2024|NGR/2|Shyam and Sons|Trouser||2|Pcs|800.00|1,600.00", Row(List, 1))
        Assert.Equal({"3.00", "2,400.00"}, {Runner.Footer(5), Runner.Footer(8)})
    End Sub
End Class

''' <summary>
''' The RGP statement on ChallanCompany with RGP/1, a challan to Ram Traders on 16-Jun of 2 Shirt
''' (1,000), of which S/1 took 3, one more than was sent.
''' </summary>
Public Class RgpOverTakenTests
    Implements IClassFixture(Of ChallanCompany)

    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Fixture.Challan(MATERIAL_ISSUE, "RGP/1", #6/16/2024#, Co.Code("Ram Traders"), 12, {New Object() {Co.Code("Shirt"), 2.0, 500.0}})
        Fixture.Ref(121, 6, 1, "RGP/1", Co.Code("Shirt"), 2, 1000) : Fixture.Ref(121, 6, 2, "S/1", Co.Code("Shirt"), -3, -1000)
    End Sub

    <Fact>
    Public Sub ALineTakenPastItsQuantityKeepsItsColumns()
        ' 2 - 3 leaves -1, shown as 1 pending at 1,000 / 1; pending 1 + 2 + 1 and amount 2,400 + 2,000 + 1,000.
        Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "LoadRGPstatement", 0, "ALL", 3, "--All Series--", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Name", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("16-06-2024|RGP/1|Ram Traders|Shirt|Main Store|2.00|3.00|1.00|Pcs|1,000.00|1,000.00", Row(List, 2))
        Assert.Equal({"4.00", "", "5,400.00"}, {Runner.Footer(7), Runner.Footer(8), Runner.Footer(10)})
    End Sub
End Class

''' <summary>
''' Challan reports on ChallanCompany: a company with six item parameters, the job worker's
''' ledger from a date after his issue and return, lines kept without a material centre, rent
''' reports of an account category or one party, and party-wise rent in by unit.
''' </summary>
Public Class ChallanMendsTests
    Implements IClassFixture(Of ChallanCompany)

    Private ReadOnly Fixture As ChallanCompany
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As ChallanCompany)
        Me.Fixture = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub MaterialReceiptStatementTakesSixParameters()
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 6
            Dim List As Windows.Forms.ListView = Runner.Run("ChallanRepModule", "loadMaterialReceiptNoteStatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Y")
            Assert.Equal("11-06-2024|MRN/2|Shyam and Sons|Shirt|Main Store|||||||6.00|5.00|1.00|Pcs|2,700.00|2,700.00", Row(List, 0))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub

    <Fact>
    Public Sub RentReportsOfAnAccountCategoryOrOnePartyListOnlyItsChallans()
        ' Category Renters holds Ram Traders (RO/1 rents 2 Shirt at 100 out, RR/1 brings 1 back),
        ' Lenders holds Shyam and Sons (RI/1 rents 5 Trouser at 50 in, RRI/1 sends 2 back); up to
        ' 22-Jun, before the lines of 23-Jun.
        Dim Co As MastersFixture.MastersCompany = Fixture.Co, T2 As Date = #6/22/2024#
        For Each C As String() In {New String() {"Renters", "Ram Traders"}, New String() {"Lenders", "Shyam and Sons"}}
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = C(0), .PrintName = C(0), .MasterType = MasterConfig.eMasterType.AccountCategory}, "Admin"))
            DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code(C(1)) & ", 1, " & Co.Config.AfterSaveMasterCode & ")")
        Next
        Assert.Equal({"12-06-2024|RO/1|Ram Traders|Shirt|Main Store|2.00|1.00|1.00|Pcs|100.00|200.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentOut", 0, "CATEGORY", 2, "Renters", 3, "--All Series--", 4, F, 5, T2, 6, "Name", 7, "Y", 8, "Y", 9, "N")))
        Assert.Equal("Account Category : Renters", Runner.Labels("Lbl_Header2").Text)
        Assert.Empty(Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentOut", 0, "CATEGORY", 2, "Lenders", 3, "--All Series--", 4, F, 5, T2, 6, "Name", 7, "Y", 8, "Y", 9, "N")))
        Assert.Equal({"Ram Traders|1.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentOutParty", 0, "CATEGORY", 2, "Renters", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N")))
        Assert.Empty(Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentOutParty", 0, "CATEGORY", 2, "Lenders", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N")))
        Assert.Equal({"13-06-2024|RI/1|Shyam and Sons|Trouser|Main Store|5.00|2.00|3.00|Pcs|50.00|250.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentIn", 0, "CATEGORY", 2, "Lenders", 3, "--All Series--", 4, F, 5, T2, 6, "Name", 7, "Y", 8, "Y", 9, "N")))
        Assert.Empty(Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentIn", 0, "CATEGORY", 2, "Renters", 3, "--All Series--", 4, F, 5, T2, 6, "Name", 7, "Y", 8, "Y", 9, "N")))
        ' The party-wise rent in of a category or of one party.
        Assert.Equal({"Shyam and Sons|3.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "CATEGORY", 2, "Lenders", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N", 9, "All")))
        Assert.Empty(Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "CATEGORY", 2, "Renters", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N", 9, "All")))
        Assert.Equal({"Shyam and Sons|3.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "ONE", 2, "Shyam and Sons", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N", 9, "All")))
        Assert.Empty(Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "ONE", 2, "Ram Traders", 3, F, 4, T2, 5, "Name", 6, "N", 7, "N", 9, "All")))
    End Sub

    <Fact>
    Public Sub PartyWiseRentInShowsThePendingOfTheChosenUnit()
        ' RI/1's 5 Trouser are 0.5 in the alternate and 20 in the sub quantity, RRI/1's 2 back are
        ' 0.2 and 8: pending 3 Pcs, 0.3 and 12 Box (Trouser has no sub unit of its own, so the item
        ' keeps its alternate unit, Box, as its sub unit too).
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET AltQty = MainQty / 10, SubQty = MainQty * 4 WHERE RefCode = 51")
        Try
            Dim T2 As Date = #6/22/2024#
            For Each U As String() In {New String() {"Main", "Shyam and Sons|Trouser|3.00|Pcs", "3.00"}, New String() {"Alternate", "Shyam and Sons|Trouser|0.30|Box", "0.30"}, New String() {"Sub", "Shyam and Sons|Trouser|12.00|Box", "12.00"}}
                Assert.Equal({U(1)}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "ALL", 3, F, 4, T2, 5, "Name", 6, "N", 7, "Y", 8, "N", 9, U(0))))
                Assert.Equal(U(2), Runner.Footer(2))
            Next
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET AltQty = 0, SubQty = 0 WHERE RefCode = 51")
        End Try
    End Sub

    <Fact>
    Public Sub PartyItemJobLedgerOpensWithWhatIsStillOut()
        ' JW/2 issued 5 Shirt on 19-Jun and JR/2 brought 3 back on 25-Jun: 2 are out on 26-Jun,
        ' and over June the Balance total is that closing 2, not 5 + 2.
        Runner.Run("ChallanRepModule", "loadPartyItemJobLeg", 0, "Shyam and Sons", 1, "Shirt", 2, #6/26/2024#, 3, T, 4, "Y")
        Assert.Equal("Opening Balance : 2.00", Runner.Labels("Lbl_Header5").Text)
        Runner.Run("ChallanRepModule", "loadPartyItemJobLeg", 0, "Shyam and Sons", 1, "Shirt", 2, F, 3, T, 4, "Y")
        Assert.Equal("2.00", Runner.Footer(7))
    End Sub

    <Fact>
    Public Sub ChallanReportsShowALineWithoutAMaterialCentre()
        ' RO/2 rents 3 Shirt at 100 out to Ram Traders, RI/2 rents 4 Trouser at 50 in from Shyam and
        ' Sons and NG/2 issues 2 Shirt at 450 to Ram Traders, none from a material centre.
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        For Each V As Object() In {New Object() {MATERIAL_ISSUE, "RO/2", "Ram Traders", 64, "Shirt", 3.0, 100.0}, New Object() {MATERIAL_RECEIPT, "RI/2", "Shyam and Sons", 66, "Trouser", 4.0, 50.0}, New Object() {MATERIAL_ISSUE, "NG/2", "Ram Traders", 5, "Shirt", 2.0, 450.0}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), #6/23/2024#, Co.Code(V(2)), 0, {New Object() {Co.Code(V(4)), V(5), V(6)}}, Nothing)
            H.MatIssRecType = V(3) : H.MatCent = 0 : H.GridInfo(0).MatCentCode = 0 : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = 0
            Call New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Fixture.Ref(131, 64, 1, "RO/2", Co.Code("Shirt"), 3, 300) : Fixture.Ref(132, 66, 1, "RI/2", Co.Code("Trouser"), 4, 200)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET MCCode = 0 WHERE RefCode IN (131, 132)")
        Dim Filters() As Object = {0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "N"}
        Assert.Equal("23-06-2024|RO/2|Ram Traders|Shirt||3.00|0.00|3.00|Pcs|100.00|300.00", Row(Runner.Run("ChallanRepModule", "loadDeliveryRentOut", Filters), 1))
        Assert.Equal("23-06-2024|RI/2|Shyam and Sons|Trouser||4.00|0.00|4.00|Pcs|50.00|200.00", Row(Runner.Run("ChallanRepModule", "loadDeliveryRentIn", Filters), 1))
        Assert.Equal({"Ram Traders||3.00", "|Main Store|1.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentOutParty", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "Y", 7, "N")))
        Assert.Equal({"Shyam and Sons||4.00", "|Main Store|3.00"}, Rows(Runner.Run("ChallanRepModule", "loadDeliveryRentInParty", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "Y", 7, "N", 9, "All")))
        Assert.Equal("23-06-2024|NG/2|Ram Traders|Shirt||Pcs|2.00|900.00|||2.00|", Row(Runner.Run("ChallanRepModule", "loadNRGPSummary_onEnter", 1, "Shirt", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y"), 1))
    End Sub
End Class
