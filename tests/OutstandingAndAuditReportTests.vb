Imports GALRAZO

''' <summary>
''' The company the outstanding, gate pass, audit and approval reports run on:
''' VoucherFixture's company with June 2024 vouchers, plus the company record (financial year
''' and books from 1-Apr-2024, currency Rs. with two decimals, English dates), which screens
''' outside this project write and so is inserted, as AccountSummaryAndRegisterTests does; the outstanding reports'
''' own party groups under their fixed codes, Debtors (116, holding Sundry Debtors) and
''' Sundry Creditors (117); under Sundry Creditors, Gopal Suppliers (bill by bill, credit limit
''' 5000) with purchase P/2 of 10-Jun-2024 (1120, series Purchase Bills) and payment PY/2 of 25-Jun-2024 settling 400
''' of it; under Sundry Debtors, Hari Stores (bill by bill, credit limit 900) with sale S/2 of
''' 5-Jun-2024 (1680), receipt R/2 of 20-Jun-2024 settling 500 of it and receipt R/3 of
''' 28-Jun-2024 of 200 on account; journals J/2 (12-Jun, Hari owes 300) and J/3 (14-Jun, 150
''' owed to Gopal), their bills carrying salesman Mohan; and the parties' Master2 rows.
''' </summary>
Public Module OutstandingFixture
    Public Function NewCompany() As MastersFixture.MastersCompany
        Dim Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        For Each G As Object() In {New Object() {116L, "Debtors"}, New Object() {117L, "Sundry Creditors"}}
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.MasterCode = G(0) : Grp.Name = G(1) : Grp.PrimaryGrp = True
            Save(Co, Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        Next
        Dim Debtors As New MasterConfig.udtMasterAccGrp
        Debtors.MasterCode = Co.Code("Sundry Debtors") : Debtors.Name = "Sundry Debtors" : Debtors.UnderGrp = 116
        Save(Co, Debtors.Name, Co.Config.SetAccountGrpMaster(Debtors, "Admin"))
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Gopal Suppliers" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 117 : Acc.MobileNo = "9811100022"
        Acc.BillByBill = True : Acc.MaintainCr = True : Acc.MaxCrLmt = 5000
        Save(Co, Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Gopal As Long = Co.Code("Gopal Suppliers")

        Dim Bills As New MasterConfig.udtMasterGeneral
        Bills.Name = "Purchase Bills" : Bills.PrintName = Bills.Name : Bills.MasterType = MasterConfig.eMasterType.Voucher_Type
        Save(Co, Bills.Name, Co.Config.SetGeneralMaster(Bills, "Admin"))
        Dim P2 As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #6/10/2024#, Gopal, Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 2.0, 500.0}}, Nothing)
        P2.SeriesCode = Co.Code("Purchase Bills")
        Co.Code("P/2") = New InventryVoucherUDT().SaveInvVoucher(P2, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Dim Bill As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Gopal, "Adj. Ref.", "P/2", 1, 400.0)
        Bill.DebitAmt = 400 : Bill.CreditAmt = 0 : Bill.Amount = 400 : Bill.DC_Nature = 1 : Bill.Dated = #6/25/2024# : Bill.DueDate = #6/25/2024#
        Co.Code("PY/2") = VoucherFixture.SaveAcc(Co, PAYMENT, "PY/2", #6/25/2024#, {New Object() {Gopal, -400.0}, New Object() {Co.Code("Bank"), 400.0}}, {Bill})

        Acc = New MasterConfig.udtMasterAcc
        Acc.Name = "Hari Stores" : Acc.PrintName = "Hari Stores Pvt" : Acc.UnderGrp = Co.Code("Sundry Debtors") : Acc.MobileNo = "9822200033"
        Acc.BillByBill = True : Acc.MaintainCr = True : Acc.MaxCrLmt = 900
        Save(Co, Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Hari As Long = Co.Code("Hari Stores")
        Co.Code("S/2") = VoucherFixture.SaveInv(Co, SALE, "S/2", #6/5/2024#, Hari, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 1.0, 1500.0}}, Nothing)
        Bill = VoucherFixture.NewBill(Hari, "Adj. Ref.", "S/2", 2, 500.0)
        Bill.Dated = #6/20/2024# : Bill.DueDate = #6/20/2024#
        Co.Code("R/2") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/2", #6/20/2024#, {New Object() {Co.Code("Cash"), -500.0}, New Object() {Hari, 500.0}}, {Bill})
        Co.Code("R/3") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/3", #6/28/2024#, {New Object() {Co.Code("Cash"), -200.0}, New Object() {Hari, 200.0}}, Nothing)

        ' Bills raised by journal, with salesman Mohan on them: 300 due from Hari, 150 due to Gopal.
        For Each J As Object() In {New Object() {"J/2", #6/12/2024#, Hari, Co.Code("Sales"), 300.0}, New Object() {"J/3", #6/14/2024#, Co.Code("Purchase"), Gopal, 150.0}}
            Dim Party As Long = If(J(2) = Hari, Hari, Gopal)
            Bill = VoucherFixture.NewBill(Party, "New Ref.", J(0), If(Party = Hari, 1, 2), J(4))
            If Party = Hari Then Bill.DebitAmt = J(4) : Bill.CreditAmt = 0 : Bill.Amount = J(4) : Bill.DC_Nature = 1
            Bill.Dated = J(1) : Bill.DueDate = J(1) : Bill.SaleMan1 = Co.Code("Mohan") : Bill.SaleManEnable1 = True
            Co.Code(J(0)) = VoucherFixture.SaveAcc(Co, JOURNAL, J(0), J(1), {New Object() {J(2), -J(4)}, New Object() {J(3), J(4)}}, {Bill})
        Next

        ' The parties' further details, kept in their Master2 rows by the account screen outside
        ' this project (SetAccountMaster writes the rows, not this column): V12 the enterprise size,
        ' 1 (MSME) for Gopal, 0 (other) for the rest.
        For Each Name As String In {"Ram Traders", "Shyam and Sons", "Gopal Suppliers", "Hari Stores"}
            DatabaseHandles.Connection2.Execute("UPDATE Master2 SET V12 = " & If(Name = "Gopal Suppliers", 1, 0) & " WHERE Code = " & Co.Code(Name))
        Next

        ' Contra 1001 (27-Jun, 30 from Bank to Cash), numbered in figures.
        VoucherFixture.SaveAcc(Co, CONTRA, "1001", #6/27/2024#, {New Object() {Co.Code("Cash"), -30.0}, New Object() {Co.Code("Bank"), 30.0}}, Nothing)

        ' The audit trail, the user log and the blocked masters, which the program's screens write
        ' and nothing here does: Hari Stores added, S/2 added then modified, two log entries of
        ' Admin, and Gopal Suppliers blocked for payments.
        For Each C As String In {"1, 2, " & Hari & ", '', 1, NULL, '05-06-2024 10:15', #05-Jun-2024#", "2, 9, " & Co.Code("S/2") & ", 'S/2', 1, #05-Jun-2024#, '05-06-2024 10:20', #05-Jun-2024#",
                                 "2, 9, " & Co.Code("S/2") & ", 'S/2', 2, #05-Jun-2024#, '07-06-2024 16:40', #07-Jun-2024#"}
            DatabaseHandles.Connection2.Execute("INSERT INTO CheckList (Type, TranMastType, Vchcode, Vchno, Method, VchDate, EntryDate, EntryDate1, UserName, ComputerName, VchAmount) VALUES (" & C & ", 'Admin', 'DESK-1', 1680)")
        Next
        For Each L As String In {"#10-Jun-2024#, '10:05', 'DESK-1', 'Login', 'Company Opened'", "#12-Jun-2024#, '18:30', 'DESK-1', 'Report', 'Bills Payable'"}
            DatabaseHandles.Connection2.Execute("INSERT INTO UserLog (UserName, Dated, C1, C2, C3, C4) VALUES ('Admin', " & L & ")")
        Next
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterHelp (Mastercode, Mastertype, BlockMaster, BlockNotes, BlockVchType) VALUES (" & Gopal & ", 2, -1, 'Bills in dispute', '19')")

        ' Gate passes in, series Gate Pass: GP/1 (8-Jun, 5 Trouser) and GP/4 (12-Jun, 3), with
        ' GP/2 numbered twice (9 and 11-Jun) and one left without a number (13-Jun, for the voucher
        ' number reports). An indent IN/1 (7-Jun, 10 Shirt) and weighment WB/1 (9-Jun, 500 Trouser).
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Gate Pass" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Save(Co, Series.Name, Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim Trouser As Long = Co.Code("Trouser"), Shirt As Long = Co.Code("Shirt"), Store As Long = Co.Code("Main Store")
        For Each G As Object() In {New Object() {"GP/1", #6/8/2024#, 5.0}, New Object() {"GP/2", #6/9/2024#, 2.0}, New Object() {"GP/2", #6/11/2024#, 1.0},
                                   New Object() {"GP/4", #6/12/2024#, 3.0}, New Object() {"", #6/13/2024#, 1.0}}
            Dim GP As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, GATE_PASS_IN, G(0), G(1), Gopal, 0, {New Object() {Trouser, G(2), 500.0}}, Nothing)
            GP.SeriesCode = Co.Code("Gate Pass")
            Co.Code(G(0) & "@" & Format(G(1), "dd")) = New InventryVoucherUDT().SaveInvVoucher(GP, GATE_PASS_IN, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Co.Code("IN/1") = VoucherFixture.SaveInv(Co, INDENT, "IN/1", #6/7/2024#, 0, 0, {New Object() {Shirt, 10.0, 450.0}}, Nothing)
        Co.Code("WB/1") = VoucherFixture.SaveInv(Co, Weigh_Bridge, "WB/1", #6/9/2024#, Gopal, 0, {New Object() {Trouser, 500.0, 2.0}}, Nothing)

        ' Their references, which the gate pass, indent and weighment screens keep outside this
        ' project: GP/1 partly cleared by P/2 (2 of 5), GP/4 open, and the gate pass line of sale
        ' S/2 (1 Shirt); IN/1 partly cleared by MR/1 (3 of 10); WB/1 open.
        Dim GP1 As Long = Co.Code("GP/1@08"), GP4 As Long = Co.Code("GP/4@12"), P2Code As Long = Co.Code("P/2")
        For Each R As String In {GP1 & ", 1, 'GP/1', 'GP/1', 28, 1, " & Gopal & ", " & Store & ", #08-Jun-2024#, 'Trouser 5 Pcs'",
                                 P2Code & ", 1, 'GP/1', 'P/2', 2, 2, " & Gopal & ", " & Store & ", #10-Jun-2024#, ''",
                                 GP4 & ", 2, 'GP/4', 'GP/4', 28, 1, " & Gopal & ", " & Store & ", #12-Jun-2024#, 'Trouser 3 Pcs'"}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchGatePassRef (Vchcode, RefCode, RefNo, VchNo, VchType, Method, PartyCode, MCCode, Dated, ItemDesc) VALUES (" & R & ")")
        Next
        For Each R As String In {"1, 13, 1, " & GP1 & ", 'GP/1', 28, " & Gopal & ", " & Trouser & ", #08-Jun-2024#, 'GP/1', 5, 2500",
                                 "1, 13, 2, " & P2Code & ", 'P/2', 2, " & Gopal & ", " & Trouser & ", #10-Jun-2024#, 'GP/1', -2, -1000",
                                 "2, 13, 1, " & GP4 & ", 'GP/4', 28, " & Gopal & ", " & Trouser & ", #12-Jun-2024#, 'GP/4', 3, 1500",
                                 "3, 14, 1, " & Co.Code("S/2") & ", 'S/2', 9, " & Hari & ", " & Shirt & ", #05-Jun-2024#, 'S/2', 1, 1500"}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef_GatePass (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, Dated, RefNo, MainQty, Amount, MCCode) VALUES (" & R & ", " & Store & ")")
        Next
        For Each R As String In {"1, 39, 1, " & Co.Code("IN/1") & ", 'IN/1', 31, " & Shirt & ", #07-Jun-2024#, #17-Jun-2024#, 'IN/1', 10, 4500",
                                 "1, 39, 2, " & Co.Code("MR/1") & ", 'MR/1', 4, " & Shirt & ", #18-Jun-2024#, #18-Jun-2024#, 'IN/1', -3, -1350"}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, ItemCode, Dated, DueDate, RefNo, MainQty, Amount, MCCode, PartyCode) VALUES (" & R & ", " & Store & ", " & Co.Code("Shop") & ")")
        Next
        DatabaseHandles.Connection2.Execute("INSERT INTO VchWeighBridgeRef (RefCode, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, Dated, RefNo, MainQty) VALUES (1, 1, " & Co.Code("WB/1") & ", 'WB/1', 43, " & Gopal & ", " & Trouser & ", #09-Jun-2024#, 'WB/1', 500)")
        ' Quality check of P/2 (series Purchase Bills, QC on): both Trousers received and
        ' accepted. Job work: DN/1 sent Ram Traders 2 Shirts to finish (job JW-1, due
        ' 25-Jun), one back on MR/1.
        DatabaseHandles.Connection2.Execute("INSERT INTO SeriesConfig (Code, B87) VALUES (" & Co.Code("Purchase Bills") & ", 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO VchQCItems (SrNo, ItemCode, MCCode, Vchcode, V1, V11, V14, V17) VALUES (1, " & Trouser & ", " & Store & ", " & P2Code & ", 2, 0, 0, 2)")
        For Each R As String In {"1, " & Co.Code("DN/1") & ", 'JW-1', 1, #25-Jun-2024#, #18-Jun-2024#, 11, " & Co.Code("Ram Traders") & ", " & Shirt & ", 2, 2, " & Co.Code("Pcs") & ", 1, 'JW-1'",
                                 "1, " & Co.Code("MR/1") & ", 'JW-1', 2, #25-Jun-2024#, #18-Jun-2024#, 4, " & Co.Code("Ram Traders") & ", " & Shirt & ", -1, 1, " & Co.Code("Pcs") & ", 1, 'JW-1'"}
            DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, vchtype, PartyCode, ItemCode, v1, v3, v4, RefCode, TrackID) VALUES (" & R & ")")
        Next
        ' Packing list PL/1 of Hari Stores (15-Jun), which the packing screen outside this project
        ' writes: one carton line (packing material Trouser, 1 Pcs, packed 2 Pcs, 3.5 kg, box
        ' BOX-1, marka HS-01, store Main Store) holding 2 Shirts worth 3000 (lot LOT-7).
        DatabaseHandles.Connection2.Execute("INSERT INTO Tran1 (vchcode, VchType, Dated, VchNo, V1) VALUES (900, 35, #15-Jun-2024#, 'PL/1', " & Hari & ")")
        DatabaseHandles.Connection2.Execute("INSERT INTO Tran2 (vchcode, VchType, Dated, VchNo, TranType, SrNo, Mastercode1, Mastercode2, V1, V4, V33, V34, V39, T24, T25) VALUES (900, 35, #15-Jun-2024#, 'PL/1', 1, 1, " & Trouser & ", " & Store & ", 1, " & Co.Code("Pcs") & ", 2, " & Co.Code("Pcs") & ", 3.5, 'BOX-1', 'HS-01')")
        DatabaseHandles.Connection2.Execute("INSERT INTO Tran2 (vchcode, VchType, Dated, VchNo, TranType, SrNo, Mastercode1, V1, V4, V19, V153, T25) VALUES (900, 35, #15-Jun-2024#, 'PL/1', 8, 1, " & Shirt & ", 2, " & Co.Code("Pcs") & ", 3000, 1, 'LOT-7')")
        For Each Grp As Long In {-1, Co.Code("Garments")}
            DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter) VALUES (" & Grp & ", 0)")
        Next
        Return Co
    End Function

    Private Sub Save(ByVal Co As MastersFixture.MastersCompany, ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub
End Module

''' <summary>The fixture company, shared by the tests of a class and closed after them.</summary>
Public Class OutstandingCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = OutstandingFixture.NewCompany()

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

''' <summary>
''' Shared by this file's test classes: runs a report of class Cls with dates shown as the
''' program's users see them (en-IN, dd-MM-yyyy) and the ageing slabs a report window sets from
''' the company's time slabs (0-10, 11-20, 21-30 days and over).
''' </summary>
Public MustInherit Class OutstandingReportBase
    Implements IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Protected ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Protected ReadOnly R As New ReportRunner

    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.NoOfSlab = 3
        AppGlobals.StartSlab1 = 0 : AppGlobals.EndSlab1 = 10
        AppGlobals.StartSlab2 = 11 : AppGlobals.EndSlab2 = 20
        AppGlobals.StartSlab3 = 21 : AppGlobals.EndSlab3 = 30
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    Protected MustOverride ReadOnly Property Cls As String

    ''' <summary>Runs report Proc with the filters given by index (see ReportRunner); returns its list.</summary>
    Protected Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Return R.Run(Cls, Proc, Filters)
    End Function

    Protected Function Label(ByVal Name As String) As String
        Return R.Labels(Name).Text
    End Function

    ''' <summary>The footer totals from index First to Last, joined by "|".</summary>
    Protected Function Footer(ByVal First As Integer, ByVal Last As Integer) As String
        Return String.Join("|", R.Footer.Skip(First).Take(Last - First + 1))
    End Function
End Class

''' <summary>
''' The outstanding reports (OutStandRepModule) on the fixture: as on 30-Jun-2024, Gopal owes 720
''' on P/2 and 150 on J/3 (ledger 870 Cr), Hari 1180 on S/2 and 300 on J/2 with 200 paid on
''' account (ledger 1280 Dr, over its limit of 900), Shyam and Sons 19240 on P/1 (ledger 13794
''' Cr) and Ram Traders 1700 on S/1 (ledger 2378 Dr).
''' </summary>
Public Class OutstandingTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Public Sub New(ByVal Fixture As OutstandingCompany)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "OutStandRepModule"
        End Get
    End Property

    <Fact>
    Public Sub AmountPayableListsCreditBalancesOfTheCreditorGroups()
        Dim List As Windows.Forms.ListView = Run("LoadAmountPayable", 0, "ALL", 3, T, 4, "name", 5, "Y", 6, "Y", 9, "N")
        Assert.Equal("AccountName|Account Group|Balance|Mob. No.", Columns(List))
        Assert.Equal("Gopal Suppliers|Sundry Creditors|870.00|9811100022", Row(List, 0))
        Assert.Equal("Shyam and Sons|Local Debtors|13,794.00|", Row(List, 1))
        Assert.Equal("14,664.00", R.Footer(2))

        List = Run("LoadAmountPayable", 0, "ONE", 2, "Nobody", 3, T, 4, "name", 5, "N", 6, "N", 9, "N")
        Assert.Equal("AccountName : Nobody", Label("Lbl_Header3"))
        Assert.Equal(0, List.Items.Count)
    End Sub

    <Fact>
    Public Sub AmountReceivableListsDebitBalances()
        Dim List As Windows.Forms.ListView = Run("LoadAmountReceivables", 0, "ALL", 3, T, 4, "name", 5, "Y", 6, "Y", 9, "N")
        Assert.Equal("Hari Stores|Sundry Debtors|1,280.00|9822200033", Row(List, 0))
        Assert.Equal("Ram Traders|Local Debtors|2,378.00|", Row(List, 1))
        Assert.Equal("3,658.00", R.Footer(2))

        List = Run("LoadAmountReceivables", 0, "GROUP", 1, "Local Debtors", 3, T, 4, "name", 5, "N", 6, "N", 9, "N")
        Assert.Equal({"Ram Traders|2,378.00"}, {Row(List, 0)})
        Assert.Equal(1, List.Items.Count)

        ' The older form works from master1 and tran2.
        List = Run("LoadAmountReceivables_69", 0, "ONE", 2, "Hari Stores", 3, T, 4, "name", 5, "Y", 6, "Y", 7, "N")
        Assert.Equal("Hari Stores|Sundry Debtors|1,280.00|9822200033", Row(List, 0))
    End Sub

    <Fact>
    Public Sub AgeingPayableSpreadsPendingCreditBillsOverTheSlabs()
        ' All accounts, aged from the bill date, with each account's bills under it.
        Dim List As Windows.Forms.ListView = Run("LoadAgeingPayable", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "name", 8, "Y", 9, "N", 10, "Y")
        Assert.Equal("Account|Mobile No|Ref No.|Date|Total Amt.|(0-10) Days|(11-20) Days|(21-30) Days|(>= 31) Days", Columns(List))
        Assert.Equal("Gopal Suppliers|9811100022|||870.00|0.00|870.00|0.00|0.00", Row(List, 0))
        Assert.Equal("||P/2|10-06-2024|||720.00||", Row(List, 1))
        Assert.Equal("||J/3|14-06-2024|||150.00||", Row(List, 2))
        Assert.Equal("Shyam and Sons||||19,240.00|0.00|19,240.00|0.00|0.00", RowOf(List, "Shyam and Sons"))

        ' One account, aged from the due date.
        List = Run("LoadAgeingPayable", 0, "ONE", 2, "Gopal Suppliers", 3, "D", 4, F, 5, T, 6, T)
        Assert.Equal("P/2||10-06-2024|10-06-2024|1,120.00|720.00||720.00||", Row(List, 0))
        Assert.Equal("J/3||14-06-2024|14-06-2024|150.00|150.00||150.00||", Row(List, 1))
        Assert.Equal("1,270.00|870.00||870.00", Footer(4, 7))

        ' For the bills of one series (branch) alone: P/2 of Purchase Bills, 720 left after PY/2.
        AppGlobals.ReportBranchName = "Purchase Bills" : AppGlobals.ReportBranchGroup = "ONE"
        Try
            Assert.Equal({"Gopal Suppliers|||720.00|0.00|720.00|0.00|0.00", "|P/2|10-06-2024|||720.00||", "|||||||"}, Rows(Run("LoadAgeingPayable", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "name", 8, "N", 9, "N", 10, "Y")))
            Assert.Equal({"P/2||10-06-2024|10-06-2024|1,120.00|720.00||720.00||"}, Rows(Run("LoadAgeingPayable", 0, "ONE", 2, "Gopal Suppliers", 3, "D", 4, F, 5, T, 6, T)))
        Finally
            AppGlobals.ReportBranchName = "ALL"
        End Try

        ' Opened from an account row, with the row's filters (name, basis, from, to, as on).
        List = Run("LoadOnEnterAgeingPayable", 0, "Gopal Suppliers", 1, "B", 2, "01-06-2024", 3, "30-06-2024", 4, "30-06-2024", 5, "name", 6, "Y")
        Assert.Equal("P/2||10-06-2024|10-06-2024|1,120.00|720.00| |720.00| | ", Row(List, 0))
        Assert.Equal(2, List.Items.Count)
        ' The same on a machine that reads dates month first: J/3 of the 14th is aged from the 14th.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Assert.Equal("J/3||14-06-2024|14-06-2024|150.00|150.00| |150.00| | ", Row(Run("LoadOnEnterAgeingPayable", 0, "Gopal Suppliers", 1, "B", 2, F, 3, T, 4, T, 5, "name", 6, "Y"), 1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        End Try
    End Sub

    <Fact>
    Public Sub AgeingReceivablesSpreadsPendingDebitBillsOverTheSlabs()
        Dim List As Windows.Forms.ListView = Run("LoadAgeingReceivables", 0, "ALL", 3, "D", 4, F, 5, T, 6, T, 7, "name", 8, "N", 9, "N", 10, "N")
        Assert.Equal("Account|Total Amt.|(0-10) Days|(11-20) Days|(21-30) Days|(>= 31) Days", Columns(List))
        Assert.Equal("Hari Stores|1,480.00|0.00|300.00|1,180.00|0.00", Row(List, 0))
        Assert.Equal("Shyam and Sons|896.00|0.00|896.00|0.00|0.00", RowOf(List, "Shyam and Sons"))

        List = Run("LoadAgeingReceivables", 0, "ONE", 2, "Hari Stores", 3, "B", 4, F, 5, T, 6, T)
        Assert.Equal("S/2||05-06-2024|05-06-2024|1,680.00|1,180.00|||1,180.00|", Row(List, 0))
        Assert.Equal("J/2||12-06-2024|12-06-2024|300.00|300.00||300.00||", Row(List, 1))

        List = Run("LoadOnEnterAgeingReceivables", 0, "Hari Stores", 1, "B", 2, "01-06-2024", 3, "30-06-2024", 4, "30-06-2024", 5, "name", 6, "Y")
        Assert.Equal("S/2||05-06-2024|05-06-2024|1,680.00|1,180.00| | |1,180.00| ", Row(List, 0))
        Assert.Equal("1,980.00|1,480.00||300.00|1,180.00", Footer(4, 8))
        ' The one-account form on a machine that reads dates month first: S/2 of 5 June is 25 days old, J/2 of the 12th 18.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Run("AgeingReceivablesOne", 2, "Hari Stores", 3, "B", 4, F, 5, T, 6, T)
            Assert.Equal("1,980.00|1,480.00||300.00|1,180.00", Footer(4, 8))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        End Try
    End Sub

    <Fact>
    Public Sub BillReferenceDetailsListsABillAndWhatSettledIt()
        Dim List As Windows.Forms.ListView = Run("loadBillRefernceDetails", 0, "N", 2, "S/2", 3, "Y")
        Assert.Equal("Bill Reference Number : S/2", Label("Lbl_Header2"))
        Assert.Equal("Hari Stores|S/2||05-06-2024|05-06-2024|1,680.00||Voucher S/2", Row(List, 0))
        Assert.Equal(" |R/2||20-06-2024|20-06-2024||500.00|Voucher R/2", Row(List, 1))

        ' For one account: its closing on the bill.
        List = Run("loadBillRefernceDetails", 0, "Y", 1, "Hari Stores", 2, "S/2", 3, "N")
        Assert.Equal("Vch No.|Type|Dated|Due Date|Total Amt.|Amt. Adjusted", Columns(List))
        Assert.Equal(" Closing Balance  :  Rs. 1,180.00", Label("Lbl_Footer4"))
        Assert.Equal("1,680.00|500.00", Footer(4, 5))
    End Sub

    <Fact>
    Public Sub BillWiseStatementShowsEachBillsPendingAndAge()
        Dim List As Windows.Forms.ListView = Run("loadBillWiseStatement", 0, "ONE", 2, "Hari Stores", 3, F, 4, T, 5, T, 6, "Y", 7, "N", 8, "Y", 9, "N", 10, "N")
        Assert.Equal("S/2||05-06-2024|1,680.00|1,180.00||05-06-2024|25", Row(List, 0))
        Assert.Equal("J/2||12-06-2024|300.00|300.00||12-06-2024|18", Row(List, 1))
        Assert.Equal("(Ledger Balance : 1,280.00 Dr)", Label("Lbl_Footer3"))
        Assert.Equal("1,980.00|1,480.00", Footer(3, 4))
    End Sub

    <Fact>
    Public Sub BillsSummaryNetsBillsAgainstOnAccountAmounts()
        ' Only accounts kept bill by bill.
        Dim List As Windows.Forms.ListView = Run("loadBillsSummary", 0, "ALL", 3, T, 4, "name", 5, "Y")
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("Gopal Suppliers|9811100022|0.00|870.00|870.00 Cr|0.00|870.00 Cr", Row(List, 0))
        Assert.Equal("Hari Stores|9822200033|1,480.00|0.00|1,480.00 Dr|200.00 Cr|1,280.00 Dr", Row(List, 1))
    End Sub

    <Fact>
    Public Sub OnAccountEntriesListsWhatNoBillHolds()
        Dim List As Windows.Forms.ListView = Run("LoadOnAccountEntries", 0, "ALL", 3, F, 4, T, 5, "name")
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("Hari Stores|0.00|200.00", Row(List, 0))
        Assert.Equal("0.00|200.00", Footer(1, 2))
    End Sub

    <Fact>
    Public Sub PartyWiseCreditLimitComparesBalancesWithLimits()
        Dim List As Windows.Forms.ListView = Run("LoadPartyWiseCreditLimit", 0, "ALL", 3, T, 4, "N")
        Assert.Equal("Gopal Suppliers|5,000.00|870.00 Cr|5,870.00", Row(List, 0))
        Assert.Equal("Hari Stores|900.00|1,280.00 Dr|-380.00", Row(List, 1))

        ' Only the accounts over their limit.
        List = Run("LoadPartyWiseCreditLimit", 0, "ALL", 3, T, 4, "Y")
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("Hari Stores", List.Items(0).Text)
    End Sub

    ''' <summary>
    ''' The in-period movement these two read counts approved vouchers only (tran1.v40 not 0), so
    ''' here the overdue bills are what they show.
    ''' </summary>
    <Fact>
    Public Sub PaymentFollowupAndReminderShowOverdueBills()
        Dim List As Windows.Forms.ListView = Run("LoadPaymentFollowup", 0, "ALL", 3, F, 4, T, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Normal", 10, "N")
        Assert.Equal("Name|Group|Mobile No.|Acc Ledger Bal.|Over Due Bal.|Followup Date|Remarks|Last Followup Date", Columns(List))
        Assert.StartsWith("Ram Traders|Local Debtors|", RowOf(List, "Ram Traders"))
        Assert.EndsWith("|1,700.00 Dr.|||", RowOf(List, "Ram Traders"))
        Assert.EndsWith("|896.00 Dr.|||", RowOf(List, "Shyam and Sons"))

        List = Run("LoadPaymentReminder", 0, "ONE", 2, "Ram Traders", 3, F, 4, T, 5, "Name", 6, "Y")
        Assert.Equal("Name|Group|Mobile No.|Acc Ledger Bal.", Columns(List))
        Assert.StartsWith("Ram Traders|Local Debtors||", Row(List, 0))
    End Sub

    <Fact>
    Public Sub BillsReceivableSummaryTotalsEachPartysDebitBills()
        Dim List As Windows.Forms.ListView = Run("LoadBillsReceivableSummary", 0, "ALL", 3, F, 4, T, 5, T, 6, "name", 7, "Y", 8, "Y", 9, "N", 10, "N", 11, "N", 12, "N")
        Assert.Equal("Party|Reference Amt.|Pending Amt.|Over Due Amt.|Undue  Amt.", Columns(List))
        Assert.Equal("Hari Stores|1,980.00|1,480.00|1,480.00|0.00", Row(List, 0))
        Assert.Equal("Shyam and Sons|896.00|896.00|896.00|0.00", RowOf(List, "Shyam and Sons"))

        ' The earlier form, for one account.
        List = Run("LoadBillsReceivableSummary_070224", 0, "ONE", 2, "Hari Stores", 3, F, 4, T, 5, T, 6, "name", 7, "Y", 8, "Y", 9, "N", 10, "N", 11, "N")
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("Hari Stores|1,980.00|1,480.00|1,480.00|0.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub BillsPayableSummaryTotalsEachPartysCreditBills()
        Dim List As Windows.Forms.ListView = Run("LoadBillsPayableSummary", 0, "ALL", 3, F, 4, T, 5, T, 6, "name", 7, "Y", 8, "Y", 9, "N", 10, "N", 11, "N")
        Assert.Equal("Gopal Suppliers|1,270.00|870.00|870.00|0.00", RowOf(List, "Gopal Suppliers"))
        Assert.Equal("Shyam and Sons|19,240.00|19,240.00|19,240.00|0.00", RowOf(List, "Shyam and Sons"))
        Assert.Equal("Ram Traders|672.00|672.00|672.00|0.00", RowOf(List, "Ram Traders"))
        Assert.Equal("21,182.00|20,782.00", Footer(1, 2))
    End Sub

    <Fact>
    Public Sub BillsReceivableFifoMatchesTheBalanceWithTheLatestBills()
        ' Accounts whose oldest open bill is at least 16 days old.
        Dim List As Windows.Forms.ListView = Run("loadBillsReceivableFIFO", 0, "ALL", 3, F, 4, T, 5, "All", 6, 16)
        Assert.Equal("Account|Vch. No.|Type|Date|Bill Amt.|Pending Amt.|Days", Columns(List))
        Assert.Equal("Hari Stores|S/2||05-06-2024|1,680.00|980.00|25", Row(List, 0))
        Assert.Equal("|J/2||12-06-2024|300.00|300.00|18", Row(List, 1))
        Assert.Equal("|||      Total|1,980.00|1,280.00|", Row(List, 2))
        Assert.Equal("1,980.00|1,280.00", Footer(4, 5))
    End Sub

    <Fact>
    Public Sub BillsPayableFifoTakesTheSizeFilterFromMaster2()
        Dim List As Windows.Forms.ListView = Run("loadBillsPayableFIFO", 0, "ALL", 3, F, 4, T, 5, "MSME", 6, 0)
        Assert.Equal("Gopal Suppliers|P/2||10-06-2024|1,120.00|720.00|20", Row(List, 0))
        Assert.Equal("|J/3||14-06-2024|150.00|150.00|16", Row(List, 1))
        Assert.Equal(4, List.Items.Count)
    End Sub

    <Fact>
    Public Sub AgeingFifoReportsSpreadEachClosingBalance()
        Dim List As Windows.Forms.ListView = Run("loadAgeingReceivableFIFO", 0, "ALL", 3, F, 4, T, 5, "All")
        Assert.Equal("Account|Closing Amt.|(0-10) Days|(11-20) Days|(21-30) Days|(>= 31) Days", Columns(List))
        Assert.Equal("Hari Stores|1,280.00|0.00|300.00|980.00|0.00", Row(List, 0))
        Assert.Equal("Ram Traders|2,378.00|0.00|2,378.00|0.00|0.00", Row(List, 1))

        List = Run("loadAgeingPayableFIFO", 0, "ALL", 3, F, 4, T, 5, "All")
        Assert.Equal("Gopal Suppliers|870.00|0.00|870.00|0.00|0.00", Row(List, 0))
        Assert.Equal("Shyam and Sons|13,794.00|0.00|13,794.00|0.00|0.00", Row(List, 1))
        Assert.Equal("14,664.00|0.00|14,664.00", Footer(1, 3))
    End Sub

    <Fact>
    Public Sub SalesmanReportsTotalTheBillsOfEachSalesman()
        Dim List As Windows.Forms.ListView = Run("loadSalesmanReceivables", 0, "ALL", 2, F, 3, T, 4, T, 5, "Due", 7, "Y", 8, "SaleMan 1", 9, "N")
        Assert.Equal("Salesman|Mobile No.|Pending Amt.", Columns(List))
        Assert.Equal("Mohan|9810012345|300.00", Row(List, 0))

        List = Run("loadSalesmanPayable", 0, "ALL", 2, F, 3, T, 4, T, 5, "Due", 7, "Y", 8, "SaleMan 1", 9, "N")
        Assert.Equal("Mohan|9810012345|150.00", Row(List, 0))
        Assert.Equal("150.00", R.Footer(2))

        Assert.Equal(0, Run("loadSalesmanReceivables", 0, "ONE", 1, "Nobody", 2, F, 3, T, 4, T, 5, "Due", 7, "N", 8, "SaleMan 1", 9, "N").Items.Count)
    End Sub

    <Fact>
    Public Sub AgeingCountsDaysFromTheRightDateOnAMonthFirstMachine()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            ' From the bill date: P/2 of 10 June is 20 days old, J/3 of the 14th 16, both 11-20, for
            ' one account and for all.
            Run("AgeingPayableOne", 2, "Gopal Suppliers", 3, "B", 4, F, 5, T, 6, T)
            Assert.Equal("1,270.00|870.00||870.00", Footer(4, 7))
            Dim List As Windows.Forms.ListView = Run("LoadAgeingPayable", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "name", 8, "Y", 9, "N", 10, "Y")
            Assert.Equal("Gopal Suppliers|9811100022|||870.00|0.00|870.00|0.00|0.00", Row(List, 0))
            Assert.Equal("||J/3|14-06-2024|||150.00||", Row(List, 2))
            ' From 29 June Hari Stores has no bill in range: its 1280 is on the opening row, aged
            ' from the books' start, 1 April, 90 days.
            List = Run("loadBillsReceivableFIFO", 0, "ONE", 2, "Hari Stores", 3, #6/29/2024#, 4, T, 5, "All", 6, 0)
            Assert.Equal({"Hari Stores||Opn|01-04-2024|1,280.00|1,280.00|90"}, Rows(List))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        End Try
    End Sub
End Class

''' <summary>
''' The audit and approval reports (AuditApproveRepModule) on the fixture: gate passes GP/1,
''' GP/2 twice, GP/4 and one without a number in series Gate Pass, contra 1001, the audit trail
''' of Hari Stores and S/2, Admin's log and Gopal Suppliers blocked; run by a user with account
''' and item rights, under the Enterprise edition the program runs as.
''' </summary>
Public Class AuditAndApprovalTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
        AppGlobals.CurrentEdition = 4
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AuditApproveRepModule"
        End Get
    End Property

    <Fact>
    Public Sub VoucherNumberReportsFindRepeatedMissingAndBlankNumbers()
        Dim List As Windows.Forms.ListView = Run("LoadDuplicateVoucherNos", 0, "Gate Pass In", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal("Date|Vch Series|Vch No.|Party|Amount|Reason", Columns(List))
        Assert.Equal("09-06-2024|Gate Pass|GP/2|Gopal Suppliers|1,120.00|Used on : 09-06-2024", Row(List, 0))
        Assert.Equal("11-06-2024|Gate Pass|GP/2|Gopal Suppliers|560.00|Used on : 11-06-2024", Row(List, 1))
        Assert.Equal(2, List.Items.Count)

        List = Run("LoadMissingVoucherNos", 0, "Gate Pass In", 1, "--All Series--", 2, "GP/", 3, "", 4, F, 5, T)
        Assert.Equal({"Gate Pass|GP/3|Voucher No is Missing GP/3 Previous Vch Date : 09-06-2024"}, {Row(List, 0)})
        Assert.Equal(1, List.Items.Count)
        ' To 7 June no gate pass is dated on or before the end, so the series has no last number:
        ' counted from GP/1 to 1, nothing is missing.
        Assert.Equal(0, Run("LoadMissingVoucherNos", 0, "Gate Pass In", 1, "--All Series--", 2, "GP/", 3, "", 4, F, 5, #6/7/2024#).Items.Count)

        List = Run("LoadBlankVoucherNos", 0, "Gate Pass In", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal("Gate Pass|13-06-2024|Gopal Suppliers", Row(List, 0))

        ' Numbers in figures sort before 3333333333, the mark the report compares them with.
        List = Run("LoadUnsequencedVoucherNos", 0, "Contra", 1, "--All Series--", 4, F, 5, T)
        Assert.Equal("|27-06-2024|1001|Due to Vch No. 1001 on Date 27-06-2024", Row(List, 1))

        ' Nothing in this project cancels a voucher.
        Assert.Equal(0, Run("LoadCancelledVoucherNos", 0, "Gate Pass In", 1, "--All Series--", 2, F, 3, T).Items.Count)
    End Sub

    <Fact>
    Public Sub HistoryReportsReadTheAuditTrail()
        Dim List As Windows.Forms.ListView = Run("loadVchodehistory", 0, Co.Code("S/2"))
        Assert.Equal("Voucher No. : S/2", Label("Lbl_Header2"))
        Assert.Equal("DESK-1|Admin|05-06-2024 10:20|Add|Voucher", Row(List, 0))
        Assert.Equal("DESK-1|Admin|07-06-2024 16:40|Modify|Voucher", Row(List, 1))

        List = Run("loadMastercodehistory", 0, Co.Code("Hari Stores"))
        Assert.Equal("AccountName : Hari Stores", Label("Lbl_Header2"))
        Assert.Equal("DESK-1|Admin|05-06-2024 10:15|Add|Master", Row(List, 0))

        List = Run("LoadUserAuditLog", 0, "ALL", 1, "Admin", 2, F, 3, T)
        Assert.Equal("Admin|10-06-2024|10:05|DESK-1|Login|Company Opened", Row(List, 0))
        Assert.Equal("Admin|12-06-2024|18:30|DESK-1|Report|Bills Payable", Row(List, 1))
    End Sub

    <Fact>
    Public Sub AuditTrailReportsListAddedAndChangedEntries()
        Dim List As Windows.Forms.ListView = Run("loadAuditTrailRepMasters", 0, "ALL", 1, "Admin", 2, F, 3, T, 4, "Added Entries")
        Assert.Equal("Hari Stores||DESK-1|Admin|05-06-2024 10:15|Add", Row(List, 0))

        ' Each voucher entry, then its ledger lines.
        List = Run("loadAuditTrailRepAcc", 0, "ALL", 1, "Admin", 2, "All Entries", 3, F, 4, T, 5, "Y", 6, "Sales")
        Assert.Equal("DESK-1|Admin|05-06-2024 10:20|Add|||S/2|05-06-2024||||1,680.00|1,680.00", Row(List, 0))
        Assert.Equal("||||||||Hari Stores|1,680.00|||", Row(List, 1))
        Assert.Equal("||||||||Sales||1,500.00||", Row(List, 2))
        Assert.StartsWith("DESK-1|Admin|07-06-2024 16:40|Modify|", Row(List, 5))
    End Sub

    <Fact>
    Public Sub HoldAndApprovalReportsListVouchersByStatus()
        ' No voucher is held, and none waits for verification or approval.
        Dim List As Windows.Forms.ListView = Run("loadHoldVoucher", 0, F, 1, T, 2, "All Vouchers")
        Assert.Equal("Count : 0", Label("Lbl_Header2"))
        Assert.Equal(0, List.Items.Count)
        Assert.Equal(0, Run("loadMasterApproval3", 0, F, 1, T, 2, "All Vouchers", 3, "ALL", 5, "Y").Items.Count)
        Assert.Equal(0, Run("loadMasterApproval4", 0, F, 1, T, 2, "All Vouchers", 3, "ALL", 5, "Y").Items.Count)
        Assert.Equal(0, Run("loadMasterApproval1", 0, "All Masters").Items.Count)
        Assert.Equal(0, Run("loadMasterApproval2", 0, "All Masters").Items.Count)
        Assert.Equal(0, Run("loadMasterApproval5", 0, "All Masters", 1, "Approved").Items.Count)
        Assert.Equal("Type : Approved", Label("Lbl_Header3"))

        ' The voucher status report lists every voucher with its status.
        List = Run("loadMasterApproval6", 0, F, 1, #6/12/2024#, 2, "Gate Pass In", 3, "All Status", 4, "ALL")
        Assert.Equal("08-06-2024|GP/1||Gopal Suppliers|2,800.00|Not Required||", Row(List, 0))
        Assert.Equal(4, List.Items.Count)
        Assert.Equal("6,160.00", R.Footer(4))
    End Sub

    <Fact>
    Public Sub StatisticsCountMastersAndVouchers()
        AppGlobals.UserRights.MasterDetails.Account = True
        AppGlobals.UserRights.MasterDetails.Item = True
        Dim List As Windows.Forms.ListView = Run("loadMasterStatistic")
        Assert.Equal("Master Type|Total Master", Columns(List))
        Assert.Equal("Account|12", RowOf(List, "Account"))
        Assert.Equal("Item|2", RowOf(List, "Item"))

        ' One row a voucher type of the edition, counted by month of the year.
        List = Run("loadVouchersStatistics", 0, #4/1/2024#, 1, #3/31/2025#)
        Assert.Equal("Voucher Type|Total|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec|Jan|Feb|Mar", Columns(List))
        Assert.Equal("Sales|2|0|0|2|0|0|0|0|0|0|0|0|0", RowOf(List, "Sales"))
        Assert.Equal("Contra|2|0|0|2|0|0|0|0|0|0|0|0|0", RowOf(List, "Contra"))
        ' Gate passes count only where the company keeps them (EnableGatePassSystem).
        Assert.Null(RowOf(List, "Gate Pass In"))
        Assert.Equal("Receipt|3|0|0|3|0|0|0|0|0|0|0|0|0", RowOf(List, "Receipt"))
    End Sub

    <Fact>
    Public Sub BlockedAndDeactivatedMastersAreListed()
        Dim List As Windows.Forms.ListView = Run("loadListofBlockedMasters", 0, "Account")
        Assert.Equal("Gopal Suppliers||Bills in dispute", Row(List, 0))
        Assert.Equal(1, List.Items.Count)
        Assert.Equal(0, Run("loadListofDeActivatedMasters", 0, "Account").Items.Count)
    End Sub
End Class

''' <summary>
''' The gate pass, indent, weighment, quality check, packing and job work reports
''' (AdvInvRepModule) on the fixture.
''' </summary>
Public Class AdvancedInventoryReportTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub GatePassInStatementsShowPendingAndClearedGatePasses()
        Dim List As Windows.Forms.ListView = Run("loadPendingGatePassInlist1", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "All")
        Assert.Equal("Date|Gate Pass No.|Party Name|Item Description|Qty.|Unit|Amount|Location|Adj. Date|Adj. Vchno.|Adj. Vchtype", Columns(List))
        Assert.Equal("08-06-2024|GP/1|Gopal Suppliers|Trouser 5 Pcs|5.00|Pcs|2,500.00|Main Store|10-06-2024|P/2|", Row(List, 0))
        Assert.Equal("12-06-2024|GP/4|Gopal Suppliers|Trouser 3 Pcs|3.00|Pcs|1,500.00|Main Store|||", Row(List, 1))
        ' Pending only: GP/4 alone.
        List = Run("loadPendingGatePassInlist1", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Pending Only")
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("GP/4", List.Items(0).SubItems(1).Text)

        List = Run("loadPendingGatePassInlist", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "All", 10, "Y", 11, "Name")
        Assert.Equal("08-06-2024|GP/1|Gopal Suppliers|Trouser|5.00|Pcs|2,500.00|Main Store|10-06-2024|P/2||2.00|3.00|2,800.00", Row(List, 0))
        Assert.Equal("12-06-2024|GP/4|Gopal Suppliers|Trouser|3.00|Pcs|1,500.00|Main Store|||||3.00|1,680.00", Row(List, 1))

        ' Opened from GP/1's row: the gate pass and what cleared it.
        List = Run("loadPendingGatePassInlist_OnEnter", 0, F, 1, T, 2, "Y", 3, Co.Code("Gopal Suppliers"), 4, 1)
        Assert.Equal("08-06-2024|GP/1||Gate Pass|Gopal Suppliers|Trouser|5.00|Pcs|2,500.00", Row(List, 0))
        Assert.Equal("10-06-2024|P/2||New Ref.|Gopal Suppliers|Trouser|2.00|Pcs|1,000.00", Row(List, 1))
    End Sub

    <Fact>
    Public Sub GatePassOutAndStatementListGatePassLines()
        Dim List As Windows.Forms.ListView = Run("loadPendingGatePassOutlist", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("08-06-2024|GP/1||Gopal Suppliers|Trouser|5.00|2.00|3.00|Trouser|2,500.00|Main Store||||", RowOf(List, "08-06-2024"))
        Assert.Equal("|||||||||||10-06-2024|P/2|2.00|", RowOf(List, ""))
        Assert.Equal("9.00|2.00|7.00", Footer(5, 7))

        ' The statement of gate-passed sales lines.
        List = Run("loadGatePassStatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal("05-06-2024|S/2|Hari Stores|Shirt|Main Store|1.00|0.00|1.00|Pcs|1500|1,500.00||||", Row(List, 0))
        Assert.Equal(1, List.Items.Count)
    End Sub

    <Fact>
    Public Sub IndentAndProductionOrderStatementsShowClearedQuantities()
        Dim List As Windows.Forms.ListView = Run("loadIndentwiseStatementReport", 0, "ALL", 3, "ALL", 6, "--All Series--", 7, F, 8, T, 9, "Name", 10, "Main", 11, "Y", 12, "Y", 14, "Y", 15, "Y", 16, "Y")
        Assert.Equal("|07-06-2024|IN/1|Main Store|Shirt|Pcs|10.00|0.00|4,500.00|3.00|7.00|0.00||||||", Row(List, 0))
        Assert.Equal("||||||||||||18-06-2024|MR/1/|IN/1|3.00|1,350.00|", Row(List, 1))
        ' An item with no indent.
        Assert.Equal(0, Run("loadIndentwiseStatementReport", 0, "ALL", 3, "ONE", 5, "Trouser", 6, "--All Series--", 7, F, 8, T, 9, "Name", 10, "Main", 11, "Y", 12, "Y", 14, "Y", 15, "Y", 16, "Y").Items.Count)

        List = Run("loadIndentwiseStatementReportPrdOrd", 0, "ALL", 3, "ALL", 7, F, 8, T, 9, "Name", 10, "Main", 12, "Y", 13, "Y")
        Assert.Equal("07-06-2024|IN/1|Shirt|Main Store|Shop|Pcs|10.00|3.00|7.00|||||", Row(List, 0))
        Assert.Equal("10.00|3.00|7.00", Footer(6, 8))
    End Sub

    <Fact>
    Public Sub PendingBillingListsOpenReferences()
        Dim List As Windows.Forms.ListView = Run("ReportOfSaleView_f", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "N")
        Assert.Equal("07-06-2024|IN/1||Shop|Shirt|10.00||4,500.00|17-06-2024|", Row(List, 0))
        Assert.Equal("|MR/1|||||3.00||18-06-2024|1,350.00", Row(List, 1))
        ' Only references nothing has adjusted.
        Assert.Equal(0, Run("ReportOfSaleView_f", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Y").Items.Count)
    End Sub

    <Fact>
    Public Sub WeighBridgeStatementsListWeighments()
        Dim List As Windows.Forms.ListView = Run("loadWeighBridgeInlist", 0, "ALL", 3, F, 4, T, 5, "--All Series--", 6, "Name", 7, "Y", 8, "Y", 9, "All")
        Assert.Equal("09-06-2024|WB/1|Gopal Suppliers|Trouser|0.00|0.00|500.00|Pcs|||||", Row(List, 0))
        Assert.Equal(0, Run("loadWeighBridgeInlist", 0, "ONE", 2, "Hari Stores", 3, F, 4, T, 5, "--All Series--", 6, "Name", 7, "Y", 8, "Y", 9, "All").Items.Count)

        List = Run("loadWeighBridgeInlist_OnEnter", 0, F, 1, T, 2, Co.Code("Gopal Suppliers"), 3, 1)
        Assert.Equal("09-06-2024|WB/1||Gopal Suppliers|Trouser|500.00||Pcs", Row(List, 0))
    End Sub

    <Fact>
    Public Sub QualityCheckReportsShowThePurchasesChecked()
        Dim List As Windows.Forms.ListView = Run("LoadQualityCheckStatus", 0, "--All Series--", 1, F, 2, #6/12/2024#, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Purchase")
        Assert.Equal("10-06-2024|Purchase Bills|P/2|Gopal Suppliers|Main Store|Trouser|2.00|Pcs|Done||", Row(List, 0))

        List = Run("LoadQualityCheckStatement", 0, "--All Series--", 1, F, 2, #6/12/2024#, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Purchase")
        Assert.Equal("10-06-2024|P/2||Gopal Suppliers|Main Store|Trouser|Pcs|2.00|0.00|0.00|2.00|Done", Row(List, 0))
        Assert.Equal(1, List.Items.Count)
    End Sub

    <Fact>
    Public Sub PackingStatusListsSalesWithTheirPackingState()
        Dim List As Windows.Forms.ListView = Run("loadVoucherWisePackingStatus", 0, F, 1, T, 2, "BOTH", 3, "ALL")
        Assert.Equal("Date|Vch No.|Party Name|Pack Status", Columns(List))
        Assert.Equal("05-06-2024|S/2|Hari Stores|UnPacked", Row(List, 0))
        Assert.Equal("16-06-2024|S/1|Ram Traders|UnPacked", Row(List, 1))
        Assert.Equal(0, Run("loadVoucherWisePackingStatus", 0, F, 1, T, 2, "SALE", 3, "PACKED").Items.Count)
    End Sub

    <Fact>
    Public Sub PackingStatementListsCartonsAndWhatTheyHold()
        Dim List As Windows.Forms.ListView = Run("loadVoucherWisePackingStatement", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "Y", 7, "Y", 8, "Main")
        Assert.Equal("Dated|Vch No.|Party Name|MC|Packing Material|Main Qty.|Main Unit|Packed Qty.|Packed Unit|Gross weight|Packed Number|Marka No.|Packed Item Name|Packed Item Main Qty.|Packed Item Main Unit|Packed Item Amount", Columns(List))
        Assert.Equal("15-06-2024|PL/1|Hari Stores|Main Store|Trouser|1.00|Pcs|2.00|Pcs|3.50|BOX-1|HS-01||||", Row(List, 0))
        Assert.Equal("||||||||||||Shirt(Parameters : )|2.00|Pcs|3,000.00", Row(List, 1))
        Assert.Equal("1.00||2.00||3.50||||2.00||3,000.00", Footer(5, 15))

        ' One party: the voucher's, not the line's packing material.
        List = Run("loadVoucherWisePackingStatement", 0, "ONE", 2, "Hari Stores", 3, F, 4, T, 5, "N", 6, "N", 7, "N", 8, "Alternate")
        Assert.Equal("Party Name : Hari Stores", Label("Lbl_Header2"))
        Assert.Equal("15-06-2024|PL/1|Hari Stores|0.00||2.00|Pcs|3.50|BOX-1|", Row(List, 0))
        Assert.Equal(0, Run("loadVoucherWisePackingStatement", 0, "ONE", 2, "Gopal Suppliers", 3, F, 4, T, 5, "N", 6, "N", 7, "N", 8, "Main").Items.Count)
    End Sub

    <Fact>
    Public Sub JobWorkStatementsTrackGoodsSentAndReturned()
        Dim List As Windows.Forms.ListView = Run("Loadjob_work_statementfg", 0, "ALL", 3, "ALL", 6, F, 7, T, 9, "Y", 10, "Y", 11, "N", 12, "Y", 13, "Both")
        Assert.Equal("Date|Vch. No.|Type|Party Name|Item Name|Unit|Qty.|Cleared Qty.|Pending Qty.|Tracking ID", Columns(List))
        Assert.Equal("18-06-2024|JW-1||Ram Traders|Shirt|Pcs|2.00|1.00|1.00|JW-1", Row(List, 0))

        ' Opened from that row, with its filters.
        List = Run("Loadjob_work_statementfg2", 0, "Ram Traders", 1, "Shirt", 2, "01-06-2024", 3, "30-06-2024", 4, "N", 5, "Y", 6, "Y", 7, "JW-1", 8, "Y", 9, "Both", 10, "Both")
        Assert.Equal("18-06-2024|DN/1 ; |Ram Traders|Shirt|Pcs|2.00|0.00|0.00|JW-1", Row(List, 0))
    End Sub
End Class

''' <summary>
''' The library example's company (CompanyFixture.MakeWorking) with, through MasterConfig, unit Pcs,
''' item group Garments, item Kurta (GST 5%), account Cash (Cash-in-Hand) and debtor Ram Traders
''' (bill by bill, 30 days' credit); through the voucher saves, in the Local Sale type: sale
''' S/201 of 18-Apr-2024 (97 Kurta at 100: 9700 + 242.50 + 242.50 = 10185, due 18-May), receipt
''' R/201 of 25-Apr settling 4000 of it (its adjusting row due that day and in the company's
''' currency, as the Tally import gives one), sale S/202 of 25-Jun (10 at 100: 1050, due 25-Jul); journals J/1 (10-May) and J/2
''' (15-May), 200 from Cash to Purchases, and J/3 (20-May), 300 to Purchases from Cash (200) and
''' Sales (100); creditor Gopal Suppliers (bill by bill, 30 days' credit) with purchase P/201 of 18-Apr
''' (Local Purchase, 20 Kurta at 100: 2000 + 50 + 50 = 2100, due 18-May) and payment PY/201 of 25-Apr
''' settling 1500 of it (its adjusting row due that day), purchase P/202 of 25-Jun (10 at 100: 1050). Then, by SQL, J/2's cash line cut to 150 and J/3's cash line pointed at an account
''' that does not exist: the damage the mismatch list is there to find, which no save makes.
''' </summary>
Public Class MismatchedVouchersCompany
    Inherits CompanyFixture
    Public ReadOnly Co As New MastersFixture.MastersCompany

    Public Sub New()
        Co.Config = Config : Co.Code = MakeWorking()
        Save("Pcs", Config.SetUnitMaster(New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}, "Admin"))
        Save("Garments", Config.SetItemGrpMaster(New MasterConfig.udtMasterItemGrp With {.Name = "Garments", .PrimaryGrp = True}, "Admin"))
        Save("Kurta", Config.SetItemMaster(New MasterConfig.udtMasterItem With {.Name = "Kurta", .PrintName = "Kurta", .UnderGrp = Co.Code("Garments"), .MainUnit = Co.Code("Pcs"),
                                                                               .TaxCategory = Co.Code("GST 5%"), .MaintainStk = True}, "Admin"))
        Save("Cash", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Cash", .PrintName = "Cash", .UnderGrp = 111}, "Admin"))
        Save("Ram Traders", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116, .BillByBill = True, .CreditDaySale = 30}, "Admin"))
        Dim Ram As Long = Co.Code("Ram Traders"), Cash As Long = Co.Code("Cash"), Purchases As Long = Co.Code("Purchases")

        VoucherFixture.SaveInv(Co, SALE, "S/201", #4/18/2024#, Ram, Co.Code("Local Sale"), {New Object() {Co.Code("Kurta"), 97.0, 100.0}}, Nothing)
        Dim Bill As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Ram, "Adj. Ref.", "S/201", 2, 4000.0)
        Bill.DueDate = #4/25/2024# : Bill.CurrencyCode = AccountingVoucherUDT.CompanyCurrency()
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/201", #4/25/2024#, {New Object() {Cash, -4000.0}, New Object() {Ram, 4000.0}}, {Bill})
        VoucherFixture.SaveInv(Co, SALE, "S/202", #6/25/2024#, Ram, Co.Code("Local Sale"), {New Object() {Co.Code("Kurta"), 10.0, 100.0}}, Nothing)
        Save("Gopal Suppliers", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Gopal Suppliers", .PrintName = "Gopal Suppliers", .UnderGrp = 117, .BillByBill = True, .CreditDayPur = 30}, "Admin"))
        Dim Gopal As Long = Co.Code("Gopal Suppliers")
        VoucherFixture.SaveInv(Co, PURCHASE, "P/201", #4/18/2024#, Gopal, Co.Code("Local Purchase"), {New Object() {Co.Code("Kurta"), 20.0, 100.0}}, Nothing)
        Bill = VoucherFixture.NewBill(Gopal, "Adj. Ref.", "P/201", 1, 1500.0)
        Bill.DebitAmt = 1500 : Bill.CreditAmt = 0 : Bill.Amount = 1500 : Bill.DC_Nature = 1 : Bill.DueDate = #4/25/2024# : Bill.CurrencyCode = AccountingVoucherUDT.CompanyCurrency()
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/201", #4/25/2024#, {New Object() {Gopal, -1500.0}, New Object() {Cash, 1500.0}}, {Bill})
        VoucherFixture.SaveInv(Co, PURCHASE, "P/202", #6/25/2024#, Gopal, Co.Code("Local Purchase"), {New Object() {Co.Code("Kurta"), 10.0, 100.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/1", #5/10/2024#, {New Object() {Purchases, -200.0}, New Object() {Cash, 200.0}}, Nothing)
        Dim J2 As Long = VoucherFixture.SaveAcc(Co, JOURNAL, "J/2", #5/15/2024#, {New Object() {Purchases, -200.0}, New Object() {Cash, 200.0}}, Nothing)
        Dim J3 As Long = VoucherFixture.SaveAcc(Co, JOURNAL, "J/3", #5/20/2024#, {New Object() {Purchases, -300.0}, New Object() {Cash, 200.0}, New Object() {Co.Code("Sales"), 100.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V2 = 150, V3 = 150, V7 = 150, V8 = 150 WHERE TranType = 0 AND VchCode = " & J2 & " AND Mastercode1 = " & Cash)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET Mastercode1 = 999999 WHERE TranType = 0 AND VchCode = " & J3 & " AND Mastercode1 = " & Cash)
        ' S/203, the last voucher: freight of 30 + 10 (V1 + V2) to Cash, whose posting names no account.
        Save("Freight", Config.SetBillSundryMaster(New MasterConfig.udtMasterBillSundry With {.Name = "Freight", .PrintName = "Freight", .SubTotalHeading = "Total", .SaleAffectAccounting = True, .SaleSpcAccHere = True, .SaleAccHeadPost = Co.Code("Sales")}, "Admin"))
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/203", #6/28/2024#, Cash, Co.Code("Local Sale"), {}, {New Object() {Co.Code("Freight"), 40.0}})
        H.GridBSInfo(0).V1 = 30 : H.GridBSInfo(0).V2 = 10
        Dim S203 As Long = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET Mastercode1 = 999999 WHERE TranType = 0 AND VchCode = " & S203 & " AND Mastercode1 = " & Cash)
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Config.AfterSaveMasterCode
    End Sub
End Class

''' <summary>The bills receivable summary and the mismatched vouchers on MismatchedVouchersCompany, April to June 2024.</summary>
Public Class BillsSummaryAndMismatchTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of MismatchedVouchersCompany)
    Private ReadOnly April As Date = #4/1/2024#

    Public Sub New(ByVal Fixture As MismatchedVouchersCompany)
        AppGlobals.ReportBranchName = "ALL"
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "OutStandRepModule"
        End Get
    End Property

    <Fact>
    Public Sub BillsSummariesJudgeAnAdjustmentByTheDueDateOfTheBillItSettles()
        ' As on 30-Apr: S/201 10185 less R/201's 4000 is pending, all of it due on 18-May, so none
        ' over due; S/202 is billed in the range (11235 in all) but not yet on that day.
        Dim List As Windows.Forms.ListView = Run("LoadBillsReceivableSummary", 0, "ALL", 3, April, 4, T, 5, #4/30/2024#, 6, "name", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N", 12, "N")
        Assert.Equal({"Ram Traders|11,235.00|6,185.00|0.00|6,185.00"}, Rows(List))
        List = Run("LoadBillsReceivableSummary_070224", 0, "ALL", 3, April, 4, T, 5, #4/30/2024#, 6, "name", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N")
        Assert.Equal({"Ram Traders|11,235.00|6,185.00|0.00|6,185.00"}, Rows(List))
        ' P/201 2100 less PY/201's 1500 = 600 pending, due 18-May: none over due; P/202 as S/202 (3150 in all).
        List = Run("LoadBillsPayableSummary", 0, "ALL", 3, April, 4, T, 5, #4/30/2024#, 6, "name", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N")
        Assert.Equal({"Gopal Suppliers|3,150.00|600.00|0.00|600.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub MismatchListingShowsOnlyTheVouchersThatDoNotBalanceOrLackAnAccount()
        ' S/201, R/201, J/1 and S/202 balance and are left out. J/2: 200 debit against 150 credit.
        ' J/3 balances but its second line names no account: all its lines, that one blank. S/203,
        ' the last, likewise with its first line, and its freight line shows V1 + V2 as the others do.
        Dim List As Windows.Forms.ListView = R.Run("MisRepModule", "Load_MisMatchAccVch_FullVoucher", 0, April, 1, T, 2, "Name", 3, "Y", 4, "Y", 5, "Y", 6, "Y",
                                                   "Columns", {"Date", "Series", "Vch No.", "Account", "Debit", "Credit", "Short"})
        Assert.Equal("From : 01-04-2024 To : 30-06-2024", Label("Lbl_Header2"))
        Assert.Equal({"15-05-2024||J/2|Purchases|200.00||", "|||Cash||150.00|", "|||Voucher J/2|||",
                      "20-05-2024||J/3|Purchases|300.00||", "||| ||200.00|", "|||Sales||100.00|", "|||Voucher J/3|||",
                      "28-06-2024||S/203| |40.00||", "|||Sales||40.00|", "|||Voucher S/203|||", "|||Freight  =  40.00|||",
                      "|||New Ref. :S/203     Amt. 40.00 Dr.     Due Date : 28-06-2024|||"}, Rows(List))
        Assert.Equal("540.00|490.00", Footer(4, 5))
    End Sub
End Class

''' <summary>
''' The ageing reports' bill rows on OutstandingCompany: with bill details, each account's bills
''' are listed under it (Hari Stores S/2 1180 and J/2 300, Ram Traders S/1 1700, Shyam and Sons
''' PR/1 896, as on 30-Jun-2024) and counted once in the footer; and on a machine that reads dates
''' month first.
''' </summary>
Public Class AgeingBillRowTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Public Sub New(ByVal Fixture As OutstandingCompany)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "OutStandRepModule"
        End Get
    End Property

    <Fact>
    Public Sub AgeingReceivablesWithBillDetailsCountsEachBillOnceUnderAnyNameShown()
        ' Accounts shown by print name: Hari Stores is "Hari Stores Pvt", its bills still found.
        Dim List As Windows.Forms.ListView = Run("LoadAgeingReceivables", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "printname", 8, "N", 9, "N", 10, "Y")
        Assert.Equal({"Hari Stores Pvt|||1,480.00|0.00|300.00|1,180.00|0.00", "|S/2|05-06-2024||||1,180.00|", "|J/2|12-06-2024|||300.00||", "|||||||"}, Rows(List).Take(4).ToArray())
        ' 1480 + 1700 + 896; S/2 alone is 21-30 days old.
        Assert.Equal("4,076.00|0.00|2,896.00|1,180.00|0.00", Footer(3, 7))
    End Sub

    <Fact>
    Public Sub AgeingReportsAgeEachBillFromItsDateOnAMonthFirstMachine()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            ' S/2 of 5 June is 25 days old, J/2 of the 12th 18, Ram Traders' S/1 of the 16th 14.
            Dim List As Windows.Forms.ListView = Run("LoadAgeingReceivables", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "name", 8, "N", 9, "N", 10, "N")
            Assert.Equal({"Hari Stores|1,480.00|0.00|300.00|1,180.00|0.00", "Ram Traders|1,700.00|0.00|1,700.00|0.00|0.00"}, Rows(List).Take(2).ToArray())
            Assert.Equal("S/2||05-06-2024|05-06-2024|1,680.00|1,180.00| | |1,180.00| ", Row(Run("LoadOnEnterAgeingReceivables", 0, "Hari Stores", 1, "B", 2, F, 3, T, 4, T, 5, "name", 6, "Y"), 0))
            ' Gopal Suppliers' P/2 of 10 June is 20 days old, J/3 of the 14th 16.
            List = Run("LoadAgeingPayable", 0, "ALL", 3, "B", 4, F, 5, T, 6, T, 7, "name", 8, "N", 9, "N", 10, "N")
            Assert.Equal("Gopal Suppliers|870.00|0.00|870.00|0.00|0.00", Row(List, 0))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        End Try
    End Sub
End Class

''' <summary>
''' A company (the library example's) whose bills come in parts, June 2024: journal J/1 (10-Jun)
''' debits Ram Traders 300 and 200 on two lines, receipt R/1 (20-Jun) takes 100 on account;
''' journal J/2 (12-Jun) credits Gopal Suppliers 300 and 200, payment PY/1 (20-Jun) pays 100 on
''' account. Hari Stores has bill J/3 of 1000 (5-Jun), to which J/4 (8-Jun) appends 200; Shyam
''' and Sons bill J/5 of 1000 (5-Jun), to which J/6 (8-Jun) appends 200; each bill due on its day.
''' </summary>
Public Class BillPartsCompany
    Inherits CompanyFixture
    Public ReadOnly Co As New MastersFixture.MastersCompany

    Public Sub New()
        Co.Config = Config : Co.Code = MakeWorking()
        Save("Cash", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Cash", .PrintName = "Cash", .UnderGrp = 111}, "Admin"))
        For Each P As Object() In {New Object() {"Ram Traders", 116}, New Object() {"Hari Stores", 116}, New Object() {"Gopal Suppliers", 117}, New Object() {"Shyam and Sons", 117}}
            Save(P(0), Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = P(0), .PrintName = P(0), .UnderGrp = P(1), .BillByBill = True}, "Admin"))
        Next
        Dim Cash As Long = Co.Code("Cash"), Sales As Long = Co.Code("Sales"), Purchases As Long = Co.Code("Purchases")
        Dim Ram As Long = Co.Code("Ram Traders"), Gopal As Long = Co.Code("Gopal Suppliers")
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/1", #6/10/2024#, {New Object() {Ram, -300.0}, New Object() {Ram, -200.0}, New Object() {Sales, 500.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/1", #6/20/2024#, {New Object() {Cash, -100.0}, New Object() {Ram, 100.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/2", #6/12/2024#, {New Object() {Purchases, -500.0}, New Object() {Gopal, 300.0}, New Object() {Gopal, 200.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, PAYMENT, "PY/1", #6/20/2024#, {New Object() {Gopal, -100.0}, New Object() {Cash, 100.0}}, Nothing)
        ' A bill and an addition appended to it, which joins the bill's reference (its RefCode).
        For Each B As Object() In {New Object() {"Hari Stores", Sales, "J/3", "J/4", 1}, New Object() {"Shyam and Sons", Purchases, "J/5", "J/6", -1}}
            Dim RefCode As Long = 0
            For Each Part As Object() In {New Object() {B(2), #6/5/2024#, 1000.0, "New Ref."}, New Object() {B(3), #6/8/2024#, 200.0, "Append Ref."}}
                Dim Party As Long = Co.Code(B(0)), Sign As Integer = B(4)
                Dim Bill As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Party, Part(3), B(2), If(Sign = 1, 1, 2), Part(2))
                If Sign = 1 Then Bill.DebitAmt = Part(2) : Bill.CreditAmt = 0 : Bill.Amount = Part(2) : Bill.DC_Nature = 1
                Bill.DueDate = Part(1) : Bill.RefCode = RefCode
                VoucherFixture.SaveAcc(Co, JOURNAL, Part(0), Part(1), {New Object() {If(Sign = 1, Party, B(1)), -Part(2)}, New Object() {If(Sign = 1, B(1), Party), Part(2)}}, {Bill})
                RefCode = MastersFixture.ReadValue("SELECT RefCode FROM MasterOpening WHERE Method = 'New Ref.' AND MasterCode = " & Party)
            Next
        Next
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Config.AfterSaveMasterCode
    End Sub
End Class

''' <summary>The FIFO reports and the bills summaries on BillPartsCompany, as on 30-Jun-2024.</summary>
Public Class BillPartsTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of BillPartsCompany)

    Public Sub New(ByVal Fixture As BillPartsCompany)
        AppGlobals.ReportBranchName = "ALL"
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "OutStandRepModule"
        End Get
    End Property

    <Fact>
    Public Sub FifoReportsTakeAVoucherOfSeveralLinesAsOneBill()
        ' The 400 left is all on J/1 (J/2), 20 (18) days old: 11-20 days.
        Assert.Equal({"Ram Traders|400.00|0.00|400.00|0.00|0.00"}, Rows(Run("loadAgeingReceivableFIFO", 0, "ONE", 2, "Ram Traders", 3, F, 4, T, 5, "All")))
        Assert.Equal({"Gopal Suppliers|400.00|0.00|400.00|0.00|0.00"}, Rows(Run("loadAgeingPayableFIFO", 0, "ONE", 2, "Gopal Suppliers", 3, F, 4, T, 5, "All")))
        Assert.Equal({"Gopal Suppliers|J/2|Jrnl|12-06-2024|500.00|400.00|18"}, Rows(Run("loadBillsPayableFIFO", 0, "ONE", 2, "Gopal Suppliers", 3, F, 4, T, 5, "All", 6, 0)))
    End Sub

    <Fact>
    Public Sub BillsSummariesCountAnAppendedBillOnce()
        ' J/3's 1000 and J/4's 200: 1200 billed, all pending and over due.
        Dim Filters As Object() = {0, "ONE", 2, "Hari Stores", 3, F, 4, T, 5, T, 6, "name", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N", 12, "N"}
        Assert.Equal({"Hari Stores|1,200.00|1,200.00|1,200.00|0.00"}, Rows(Run("LoadBillsReceivableSummary", Filters)))
        Assert.Equal({"Hari Stores|1,200.00|1,200.00|1,200.00|0.00"}, Rows(Run("LoadBillsReceivableSummary_070224", Filters)))
        Filters(3) = "Shyam and Sons"
        Assert.Equal({"Shyam and Sons|1,200.00|1,200.00|1,200.00|0.00"}, Rows(Run("LoadBillsPayableSummary", Filters)))
    End Sub
End Class

''' <summary>
''' The library example's company (CompanyFixture.MakeWorking) with account Cash (Cash-in-Hand)
''' and debtor Ram Traders (bill by bill), and receipt R/1 of 10-Jun-2024, 100 from Ram Traders,
''' whose bills adjust references no bill of Ram's holds: X/1 by 0, then X/2 by 100.
''' </summary>
Public Class OnAccountReceiptCompany
    Inherits CompanyFixture
    Public ReadOnly Co As New MastersFixture.MastersCompany

    Public Sub New()
        Co.Config = Config : Co.Code = MakeWorking()
        Save("Cash", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Cash", .PrintName = "Cash", .UnderGrp = 111}, "Admin"))
        Save("Ram Traders", Config.SetAccountMaster(New MasterConfig.udtMasterAcc With {.Name = "Ram Traders", .PrintName = "Ram Traders", .UnderGrp = 116, .BillByBill = True}, "Admin"))
        Dim Ram As Long = Co.Code("Ram Traders")
        Dim X1 As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Ram, "Adj. Ref.", "X/1", 2, 0.0)
        Dim X2 As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Ram, "Adj. Ref.", "X/2", 2, 100.0)
        X2.SrNo = 2
        VoucherFixture.SaveAcc(Co, RECEIPT, "R/1", #6/10/2024#, {New Object() {Co.Code("Cash"), -100.0}, New Object() {Ram, 100.0}}, {X1, X2})
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Config.AfterSaveMasterCode
    End Sub
End Class

''' <summary>The on-account entries on OnAccountReceiptCompany, June 2024.</summary>
Public Class OnAccountEntryTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OnAccountReceiptCompany)

    Public Sub New(ByVal Fixture As OnAccountReceiptCompany)
        AppGlobals.ReportBranchName = "ALL"
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "OutStandRepModule"
        End Get
    End Property

    <Fact>
    Public Sub OnAccountEntriesListAnAdjustmentAfterAZeroOne()
        ' R/1's bills net its ledger line, so Ram has no summary row; X/2 is listed under him,
        ' the zero X/1 is not.
        Dim List As Windows.Forms.ListView = Run("LoadOnAccountEntries", 0, "ALL", 3, F, 4, T, 5, "name")
        Assert.Equal({"Ram Traders||", "X/2||100.00"}, Rows(List))
    End Sub
End Class

''' <summary>
''' OutstandingFixture's company and two purchases of Gopal Suppliers in series Purchase Bills (quality
''' check on), two item lines each, saved through the voucher class with no material centre on
''' the voucher: P/8 (20-Jun, 1 Shirt and 2 Trousers) and P/9 (22-Jun, 3 Shirts and 4 Trousers).
''' </summary>
Public Class QualityCheckCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = OutstandingFixture.NewCompany()

    Public Sub New()
        For Each P As Object() In {New Object() {"P/8", #6/20/2024#, 1.0, 2.0}, New Object() {"P/9", #6/22/2024#, 3.0, 4.0}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, P(0), P(1), Co.Code("Gopal Suppliers"), Co.Code("GST Purchase"),
                                                                                                 {New Object() {Co.Code("Shirt"), P(2), 450.0}, New Object() {Co.Code("Trouser"), P(3), 500.0}}, Nothing)
            H.SeriesCode = Co.Code("Purchase Bills") : H.MatCent = 0
            Co.Code(P(0)) = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

''' <summary>The quality check reports (AdvInvRepModule.LoadQualityCheckStatus and LoadQualityCheckStatement) on QualityCheckCompany, 15 to 30 June 2024.</summary>
Public Class QualityCheckTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of QualityCheckCompany)

    Public Sub New(ByVal Fixture As QualityCheckCompany)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub QualityCheckReportsKeepTheLinesOfEachVoucherTogether()
        ' Item-wise status: each voucher's second line follows its first, its voucher cells blank.
        Dim List As Windows.Forms.ListView = Run("LoadQualityCheckStatus", 0, "--All Series--", 1, #6/20/2024#, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Purchase")
        Assert.Equal({"20-06-2024|Purchase Bills|P/8|Gopal Suppliers|Main Store|Shirt|1.00|Pcs|Pending||", "|||| |Trouser|2.00|Pcs|||",
                      "22-06-2024|Purchase Bills|P/9|Gopal Suppliers|Main Store|Shirt|3.00|Pcs|Pending||", "|||| |Trouser|4.00|Pcs|||"}, Rows(List))
        ' The statement without the status column blanks them too.
        List = Run("LoadQualityCheckStatement", 0, "--All Series--", 1, #6/20/2024#, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "N", 7, "Purchase")
        Assert.Equal({"20-06-2024|P/8||Gopal Suppliers|Main Store|Shirt|Pcs||||", "|||| |Trouser|Pcs||||",
                      "22-06-2024|P/9||Gopal Suppliers|Main Store|Shirt|Pcs||||", "|||| |Trouser|Pcs||||"}, Rows(List))
    End Sub

    <Fact>
    Public Sub QualityCheckStatusListsAVoucherWithoutAMaterialCentre()
        Dim List As Windows.Forms.ListView = Run("LoadQualityCheckStatus", 0, "--All Series--", 1, #6/20/2024#, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "N", 7, "Y", 8, "Purchase")
        Assert.Equal({"20-06-2024|Purchase Bills|P/8|Gopal Suppliers||Pending||", "22-06-2024|Purchase Bills|P/9|Gopal Suppliers||Pending||"}, Rows(List))
    End Sub
End Class

''' <summary>The packing statement in sub units, on OutstandingCompany's packing list PL/1.</summary>
Public Class PackingSubUnitTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub PackingStatementInSubUnitsShowsThePackedItemsSubQuantity()
        ' The packing screen also counts PL/1's 2 packed Shirts as 1 Box, their sub unit.
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V8 = 1, V10 = " & Co.Code("Box") & " WHERE VchCode = 900 AND TranType = 8")
        Dim List As Windows.Forms.ListView = Run("loadVoucherWisePackingStatement", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Sub")
        Assert.EndsWith("|Packed Item Name|Packed Item sub Qty.|Packed Item Sub Unit|Packed Item Amount", Columns(List))
        Assert.Equal("||||||||||Shirt(Parameters : )|1.00|Box|3,000.00", Row(List, 1))
        Assert.Equal("1.00||3,000.00", Footer(11, 13))
    End Sub
End Class

''' <summary>
''' The gate pass reports on OutstandingFixture's company with, as the gate pass screens outside this
''' project keep them, GP/2 of 9-Jun referenced with no location (centre 0) and an opening gate
''' pass line OP/1 of 3-Jun (voucher type 0) for Hari Stores, 2 Shirts worth 900, with no location.
''' </summary>
Public Class GatePassNoLocationTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        If Val("" & MastersFixture.ReadValue("SELECT COUNT(*) FROM VchItemRef_GatePass WHERE RefCode = 4")) = 0 Then
            DatabaseHandles.Connection2.Execute("INSERT INTO VchGatePassRef (Vchcode, RefCode, RefNo, VchNo, VchType, Method, PartyCode, MCCode, Dated, ItemDesc) VALUES (" & Co.Code("GP/2@09") & ", 3, 'GP/2', 'GP/2', 28, 1, " & Co.Code("Gopal Suppliers") & ", 0, #09-Jun-2024#, 'Trouser 2 Pcs')")
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef_GatePass (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, Dated, RefNo, MainQty, Amount, MCCode) VALUES (4, 14, 1, 0, 'OP/1', 0, " & Co.Code("Hari Stores") & ", " & Co.Code("Shirt") & ", #03-Jun-2024#, 'OP/1', 2, 900, 0)")
        End If
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub GatePassesWithNoLocationAreListedWithTheLocationBlank()
        Dim List As Windows.Forms.ListView = Run("loadPendingGatePassInlist1", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "All")
        Assert.Equal(3, List.Items.Count)
        Assert.Equal("09-06-2024|GP/2|Gopal Suppliers|Trouser 2 Pcs|2.00|Pcs|1,000.00||||", Row(List, 1))
        List = Run("loadPendingGatePassOutlist", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("03-06-2024|OP/1|Opng|Hari Stores|Shirt|2.00||2.00|Shirt|900.00|||||", Row(List, 0))
    End Sub

    <Fact>
    Public Sub GatePassStatementLeavesThePriceOfALineNoChallanClearedBlank()
        ' OP/1 has no challan quantity to divide its amount by; the amounts add up to 900 + 1500.
        Dim List As Windows.Forms.ListView = Run("loadGatePassStatement", 0, "ALL", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal("03-06-2024|OP/1|Hari Stores|Shirt|||0.00|2.00|Pcs||900.00||||", Row(List, 0))
        Assert.Equal("2,400.00", R.Footer(10))
    End Sub
End Class

''' <summary>
''' The indent and production order statements on OutstandingFixture's company, where item group
''' Garments (its own parameter configuration) takes one parameter, Size, in its ParameterConfig
''' row, which the configuration screen outside this project writes.
''' </summary>
Public Class IndentParameterTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Public Sub New(ByVal Fixture As OutstandingCompany)
        DatabaseHandles.Connection2.Execute("UPDATE ParameterConfig SET NumberOfParameter = 1, P1 = 'Size' WHERE ItemGrpCode = " & Fixture.Co.Code("Garments"))
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub OneItemsStatementsTakeItsGroupsParametersWhateverTheCentreFilter()
        Dim List As Windows.Forms.ListView = Run("loadIndentwiseStatementReport", 0, "ALL", 3, "ONE", 5, "Shirt", 6, "--All Series--", 7, F, 8, T, 9, "Name", 10, "Main", 12, "Y", 14, "Y")
        Assert.StartsWith("Date|Vch. No.|Location|Item|P1(Size)|", Columns(List))
        List = Run("loadIndentwiseStatementReportPrdOrd", 0, "ALL", 3, "ONE", 5, "Shirt", 7, F, 8, T, 9, "Name", 10, "Main", 12, "Y", 13, "Y")
        Assert.Equal("Date|Vch. No.|Item Detail|Source MC|Target MC|P1(Size)", String.Join("|", Columns(List).Split("|"c).Take(6)))
    End Sub
End Class

''' <summary>
''' OutstandingCompany with a second job, JW-2, sent on a job work transfer (vchtype 39): JT/9 of
''' 20-Jun-2024 sends Ram Traders 10 Shirts, MR/9 of 22-Jun brings 3 back. Their tracking rows,
''' which the job work screens outside this project write, share refcode 2 and rectype 1.
''' </summary>
Public Class JobTransferCompany
    Inherits OutstandingCompany

    Public Sub New()
        Dim Ram As Long = Co.Code("Ram Traders"), Shirt As Long = Co.Code("Shirt")
        Dim JT As Long = VoucherFixture.SaveInv(Co, JOB_WORK_TRANSFER, "JT/9", #6/20/2024#, Ram, 0, {New Object() {Shirt, 10.0, 100.0}}, Nothing)
        Dim MR As Long = VoucherFixture.SaveInv(Co, MATERIAL_RECEIPT, "MR/9", #6/22/2024#, Ram, 0, {New Object() {Shirt, 3.0, 100.0}}, Nothing)
        For Each R As String In {"1, " & JT & ", 'JW-2', 1, #30-Jun-2024#, #20-Jun-2024#, 1, 39, " & Ram & ", " & Shirt & ", 10, 10, " & Co.Code("Pcs") & ", 2, 'JW-2'",
                                 "1, " & MR & ", 'JW-2', 2, #30-Jun-2024#, #22-Jun-2024#, 1, 4, " & Ram & ", " & Shirt & ", -3, -3, " & Co.Code("Pcs") & ", 2, 'JW-2'"}
            DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, RecType, vchtype, PartyCode, ItemCode, v1, v3, v4, RefCode, TrackID) VALUES (" & R & ")")
        Next
    End Sub
End Class

''' <summary>The job work statement (FG) of job JW-2 on JobTransferCompany.</summary>
Public Class JobTransferTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of JobTransferCompany)

    Public Sub New(ByVal Fixture As JobTransferCompany)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub ReturnAgainstAJobWorkTransferLeavesItsIssuedQuantityPending()
        ' 10 sent on JT/9, 3 back on MR/9: 7 pending, with and without parameter columns.
        For Each Params As String In {"Y", "N"}
            Dim List As Windows.Forms.ListView = Run("Loadjob_work_statementfg2", 0, "Ram Traders", 1, "Shirt", 2, "01-06-2024", 3, "30-06-2024", 4, "N", 5, "N", 6, "Y", 7, "JW-2", 8, Params, 9, "Both", 10, "Both")
            Assert.Equal({"20-06-2024|JT/9 ; |Ram Traders|Shirt|10.00|0.00|0.00|JW-2", "22-06-2024|MR/9 ; |Ram Traders|Shirt|0.00|3.00|7.00|JW-2"}, Rows(List))
        Next
    End Sub
End Class

''' <summary>
''' OutstandingCompany with job JW-3 of an item with no main unit (v4 0 on its tracking rows, which the
''' job work screens outside this project write): DN/1's second line sends Ram Traders 12 Shirts
''' (v1; 1 in v3) on 19-Jun-2024, MR/1 brings 6 back (v1 -6; v3 -0.5) on 20-Jun, refcode 3.
''' </summary>
Public Class JobNoUnitCompany
    Inherits OutstandingCompany

    Public Sub New()
        For Each R As String In {"2, " & Co.Code("DN/1") & ", 'JW-3', 1, #19-Jun-2024#, 11, 12, 1", "2, " & Co.Code("MR/1") & ", 'JW-3', 2, #20-Jun-2024#, 4, -6, -0.5"}
            DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, Dated, vchtype, v1, v3, DueDated, RecType, PartyCode, ItemCode, v4, RefCode, TrackID) VALUES (" & R & ", #25-Jun-2024#, 1, " & Co.Code("Ram Traders") & ", " & Co.Code("Shirt") & ", 0, 3, 'JW-3')")
        Next
    End Sub
End Class

''' <summary>
''' The job work statement (FG) and its drill-down of job JW-3 on JobNoUnitCompany, and the
''' statement with twelve item parameters.
''' </summary>
Public Class JobNoUnitTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of JobNoUnitCompany)

    Public Sub New(ByVal Fixture As JobNoUnitCompany)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub JobOfAnItemWithNoUnitListsWithABlankUnitAndItsPendingInTheQuantitysUnit()
        ' Parameter layout, all in v3: 1 sent, 1 - 0.5 = 0.5 pending, 1 - 0.5 = 0.5 cleared.
        Dim List As Windows.Forms.ListView = Run("Loadjob_work_statementfg", 0, "ALL", 3, "ALL", 6, F, 7, T, 9, "Y", 10, "Y", 11, "Y", 12, "N", 13, "Both")
        Assert.Equal("19-06-2024|JW-3||Ram Traders|Shirt||1.00|0.50|0.50|JW-3", RowOf(List, "19-06-2024"))
        ' Fixed layout, main unit, in v1: 12 sent, 6 back, 12 - 6 = 6 pending.
        List = Run("Loadjob_work_statementfg", 0, "ALL", 3, "ALL", 6, F, 7, T, 9, "Y", 10, "Y", 11, "N", 12, "N", 13, "Both", 14, "Main")
        Assert.Equal("19-06-2024|JW-3||Ram Traders|Shirt||12.00|6.00|6.00|JW-3", RowOf(List, "19-06-2024"))
        List = Run("Loadjob_work_statementfg2", 0, "Ram Traders", 1, "Shirt", 2, "01-06-2024", 3, "30-06-2024", 4, "N", 5, "Y", 6, "Y", 7, "JW-3", 8, "N", 9, "Both", 10, "Both")
        Assert.Equal({"19-06-2024|DN/1 ; |Ram Traders|Shirt||12.00|0.00|0.00|JW-3", "20-06-2024|MR/1 ; |Ram Traders|Shirt||0.00|6.00|6.00|JW-3"}, Rows(List))
    End Sub

    <Fact>
    Public Sub JobWithTwelveParametersListsEachLinesOwnValues()
        ' With twelve parameters, JW-1's line (DN/1, line 1) has Navy as its twelfth and JW-3's
        ' line (DN/1, line 2) has none: JW-3's row shows twelve blank parameters and its own figures.
        DatabaseHandles.Connection2.Execute("UPDATE ParameterConfig SET NumberOfParameter = 12, P12 = 'Shade' WHERE ItemGrpCode = -1")
        DatabaseHandles.Connection2.Execute("INSERT INTO FGParameterDetails (Vchcode, Vchtype, ItemSrno, Para12) SELECT VchCode, 11, 1, 'Navy' FROM Tran1 WHERE VchNo = 'DN/1'")
        Try
            Dim List As Windows.Forms.ListView = Run("Loadjob_work_statementfg", 0, "ALL", 3, "ALL", 6, F, 7, T, 9, "Y", 10, "Y", 11, "Y", 12, "N", 13, "Both")
            Assert.Equal("P12(Shade)", List.Columns(16).Text)
            Assert.Equal("Navy", List.Items(0).SubItems(16).Text)
            Assert.Equal("19-06-2024|JW-3||Ram Traders|Shirt||||||||||||||1.00|0.50|0.50|JW-3", RowOf(List, "19-06-2024"))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM FGParameterDetails WHERE Para12 = 'Navy'")
            DatabaseHandles.Connection2.Execute("UPDATE ParameterConfig SET NumberOfParameter = 0, P12 = NULL WHERE ItemGrpCode = -1")
        End Try
    End Sub
End Class

''' <summary>
''' The audit reports on the fixture company with a blank-numbered indent of 15-Jun without a
''' party, a country and a currency master, and an audit trail entry of a voucher without number.
''' </summary>
Public Class AuditGapTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
        AppGlobals.CurrentEdition = 4
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AuditApproveRepModule"
        End Get
    End Property

    <Fact>
    Public Sub ABlankVoucherWithoutAPartyIsListed()
        VoucherFixture.SaveInv(Co, INDENT, "", #6/15/2024#, 0, 0, {New Object() {Co.Code("Shirt"), 1.0, 450.0}}, Nothing)
        Assert.Equal({"|15-06-2024|"}, Rows(Run("LoadBlankVoucherNos", 0, "Indent", 1, "--All Series--", 2, F, 3, T)))
    End Sub

    <Fact>
    Public Sub AnAuditTrailEntryWithoutAVoucherNumberIsListed()
        DatabaseHandles.Connection2.Execute("INSERT INTO CheckList (Type, TranMastType, Vchcode, Vchno, Method, VchDate, EntryDate, EntryDate1, UserName, ComputerName, VchAmount) VALUES (2, 9, 999, NULL, 4, #15-Jun-2024#, '15-06-2024 09:00', #15-Jun-2024#, 'Admin', 'DESK-1', 100)")
        Dim List As Windows.Forms.ListView = Run("loadAuditTrailRepAcc", 0, "ALL", 1, "Admin", 2, "Deleted Entries", 3, F, 4, T, 5, "N", 6, "ALL")
        Assert.Equal({"DESK-1|Admin|15-06-2024 09:00|Delete||||15-06-2024||100.00"}, Rows(List))
    End Sub

    <Fact>
    Public Sub StatisticsCountEachMasterTypeOnceWhateverTheCurrencyRights()
        For Each M As Object() In {New Object() {"India", MasterConfig.eMasterType.Country}, New Object() {"USD", MasterConfig.eMasterType.Currency}}
            Dim G As New MasterConfig.udtMasterGeneral
            G.Name = M(0) : G.PrintName = G.Name : G.MasterType = M(1)
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(G, "Admin"))
        Next
        Dim Rights As GALRAZO.UserControl.udtMaster = AppGlobals.UserRights.MasterDetails
        Try
            AppGlobals.UserRights.MasterDetails.Account = True : AppGlobals.UserRights.MasterDetails.Country = True
            AppGlobals.UserRights.MasterDetails.CurrencyCoversion = False
            Assert.Equal("Country|1", RowOf(Run("loadMasterStatistic"), "Country"))
            ' With multi-currency and both currency rights: 12 accounts + 1 currency + 1 country.
            AppGlobals.UserRights.MasterDetails.Currency = True : AppGlobals.UserRights.MasterDetails.CurrencyCoversion = True
            AppGlobals.AccountSettings.MultiCurrency = True
            Assert.Equal({"Account|12", "Currency|1", "Country|1"}, Rows(Run("loadMasterStatistic")))
            Assert.Equal("14.00", R.Footer(1))
        Finally
            AppGlobals.UserRights.MasterDetails = Rights
            AppGlobals.AccountSettings.MultiCurrency = False
        End Try
    End Sub
End Class

''' <summary>
''' OutstandingCompany with gate pass GP/7 (8-Jun, 5 Trousers) taken with no party and material receipt
''' MR/7 (10-Jun, 2 Trousers) clearing 2 of it, saved through the voucher class; their references
''' (RefCode 7, party code 0), which the gate pass screen outside this project keeps.
''' </summary>
Public Class GatePassNoPartyTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AdvInvRepModule"
        End Get
    End Property

    <Fact>
    Public Sub GatePassOfNoPartyOpensWithThePartyBlank()
        Dim Trouser As Long = Co.Code("Trouser")
        Dim GP As Long = VoucherFixture.SaveInv(Co, GATE_PASS_IN, "GP/7", #6/8/2024#, 0, 0, {New Object() {Trouser, 5.0, 500.0}}, Nothing)
        Dim MR As Long = VoucherFixture.SaveInv(Co, MATERIAL_RECEIPT, "MR/7", #6/10/2024#, 0, 0, {New Object() {Trouser, 2.0, 500.0}}, Nothing)
        For Each R As String In {"1, " & GP & ", 'GP/7', 28, #08-Jun-2024#, 5, 2500", "2, " & MR & ", 'MR/7', 4, #10-Jun-2024#, -2, -1000"}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef_GatePass (RefCode, RecType, Method, VchCode, VchNo, VchType, Dated, MainQty, Amount, PartyCode, ItemCode, RefNo, MCCode) VALUES (7, 13, " & R & ", 0, " & Trouser & ", 'GP/7', 0)")
        Next
        Dim List As Windows.Forms.ListView = Run("loadPendingGatePassInlist_OnEnter", 0, F, 1, T, 2, "Y", 3, 0, 4, 7)
        Assert.Equal({"08-06-2024|GP/7||Gate Pass||Trouser|5.00|Pcs|2,500.00", "10-06-2024|MR/7||New Ref.||Trouser|2.00|Pcs|1,000.00"}, Rows(List))
    End Sub
End Class

''' <summary>
''' The duplicate voucher number report on OutstandingCompany with contra 1001 (27-Jun, 30 from Bank to
''' Cash) numbered again on 28-Jun (20 from Bank to Cash); neither has a series.
''' </summary>
Public Class DuplicateContraTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        AppGlobals.CurrentEdition = 4
        VoucherFixture.SaveAcc(Co, CONTRA, "1001", #6/28/2024#, {New Object() {Co.Code("Cash"), -20.0}, New Object() {Co.Code("Bank"), 20.0}}, Nothing)
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AuditApproveRepModule"
        End Get
    End Property

    <Fact>
    Public Sub AVoucherWithoutASeriesIsListedWithABlankSeries()
        Dim List As Windows.Forms.ListView = Run("LoadDuplicateVoucherNos", 0, "Contra", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal({"27-06-2024||1001|Cash|30.00|Used on : 27-06-2024", "28-06-2024||1001|Cash|20.00|Used on : 28-06-2024"}, Rows(List))
    End Sub
End Class

''' <summary>
''' The voucher number reports on internal challans and stock verification, on OutstandingCompany
''' with internal challans out of 1 Shirt at 450 (504 with its 12% tax) from Main Store to Shop
''' in series Stock Out: ICO/1 on 10-Jun and again on 12-Jun, ICO/3 on 14-Jun (cancelled) and one
''' without a number on 16-Jun; internal challan in 1 on 20-Jun and again on 22-Jun (cancelled),
''' of 1 Shirt at 450 from Shop, without series; and stock verification 2 (21-Jun).
''' </summary>
Public Class InternalChallanNumberTests
    Inherits OutstandingReportBase
    Implements IClassFixture(Of OutstandingCompany)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As OutstandingCompany)
        Co = Fixture.Co
        AppGlobals.CurrentEdition = 4
    End Sub

    Protected Overrides ReadOnly Property Cls As String
        Get
            Return "AuditApproveRepModule"
        End Get
    End Property

    <Fact>
    Public Sub InternalChallanAndStockVerificationNumbersAreChecked()
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Stock Out" : Series.PrintName = Series.Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim StockOut As Long = Co.Config.AfterSaveMasterCode
        ' The voucher type of the series (V1), which the series screen outside this project keeps.
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V1 = " & INTERNAL_CHALLAN_OUT & " WHERE Code = " & StockOut)
        Dim Shop As Long = Co.Code("Shop"), Shirt As Long = Co.Code("Shirt")
        For Each C As Object() In {New Object() {"ICO/1", #6/10/2024#}, New Object() {"ICO/1", #6/12/2024#}, New Object() {"ICO/3", #6/14/2024#}, New Object() {"", #6/16/2024#}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, INTERNAL_CHALLAN_OUT, C(0), C(1), Shop, 0, {New Object() {Shirt, 1.0, 450.0}}, Nothing)
            H.SeriesCode = StockOut
            Co.Code(C(0) & "@" & Format(C(1), "dd")) = New InventryVoucherUDT().SaveInvVoucher(H, INTERNAL_CHALLAN_OUT, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        VoucherFixture.SaveInv(Co, INTERNAL_CHALLAN_IN, "1", #6/20/2024#, Shop, 0, {New Object() {Shirt, 1.0, 450.0}}, Nothing)
        Dim ICI As Long = VoucherFixture.SaveInv(Co, INTERNAL_CHALLAN_IN, "1", #6/22/2024#, Shop, 0, {New Object() {Shirt, 1.0, 450.0}}, Nothing)
        VoucherFixture.SaveInv(Co, PSTK_VERIFICATION, "2", #6/21/2024#, 0, 0, {New Object() {Shirt, 1.0, 450.0}}, Nothing)

        Dim List As Windows.Forms.ListView = Run("LoadDuplicateVoucherNos", 0, "Internal Challan Out (ICO)", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal({"10-06-2024|Stock Out|ICO/1|Shop|504.00|Used on : 10-06-2024", "12-06-2024|Stock Out|ICO/1|Shop|504.00|Used on : 12-06-2024"}, Rows(List))
        List = Run("LoadDuplicateVoucherNos", 0, "Internal Challan Out (ICO)", 1, "Stock Out", 2, F, 3, T)
        Assert.Equal({"10-06-2024|ICO/1|Shop|504.00|Used on : 10-06-2024", "12-06-2024|ICO/1|Shop|504.00|Used on : 12-06-2024"}, Rows(List))
        List = Run("LoadDuplicateVoucherNos", 0, "Internal Challan In (ICI)", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal({"20-06-2024||1|Shop|504.00|Used on : 20-06-2024", "22-06-2024||1|Shop|504.00|Used on : 22-06-2024"}, Rows(List))

        ' ICO/1 to ICO/3: ICO/2 is missing, after ICO/1 of 10-Jun.
        List = Run("LoadMissingVoucherNos", 0, "Internal Challan Out (ICO)", 1, "--All Series--", 2, "ICO/", 3, "", 4, F, 5, T)
        Assert.Equal({"Stock Out|ICO/2|Voucher No is Missing ICO/2 Previous Vch Date : 10-06-2024"}, Rows(List))
        List = Run("LoadMissingVoucherNos", 0, "Internal Challan Out (ICO)", 1, "Stock Out", 2, "ICO/", 3, "", 4, F, 5, T)
        Assert.Equal({"ICO/2|Voucher No is Missing ICO/2 Previous Vch Date : 10-06-2024"}, Rows(List))

        List = Run("LoadBlankVoucherNos", 0, "Internal Challan Out (ICO)", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal({"Stock Out|16-06-2024|Shop"}, Rows(List))
        Assert.Equal({"16-06-2024|Shop"}, Rows(Run("LoadBlankVoucherNos", 0, "Internal Challan Out (ICO)", 1, "Stock Out", 2, F, 3, T)))
        Assert.Equal(0, Run("LoadBlankVoucherNos", 0, "Internal Challan In (ICI)", 1, "--All Series--", 2, F, 3, T).Items.Count)

        ' One row for each voucher of the type in the range.
        List = Run("LoadUnsequencedVoucherNos", 0, "Internal Challan In (ICI)", 1, "--All Series--", 4, F, 5, T)
        Assert.Equal({"|20-06-2024|1|Due to Vch No. 1 on Date 20-06-2024", "|22-06-2024|1|Due to Vch No. 1 on Date 22-06-2024"}, Rows(List))
        Assert.Equal({"|21-06-2024|2|Due to Vch No. 2 on Date 21-06-2024"}, Rows(Run("LoadUnsequencedVoucherNos", 0, "Stock Verification", 1, "--All Series--", 4, F, 5, T)))
        Assert.Equal(4, Run("LoadUnsequencedVoucherNos", 0, "Internal Challan Out (ICO)", 1, "--All Series--", 4, F, 5, T).Items.Count)
        Assert.Equal(4, Run("LoadUnsequencedVoucherNos", 0, "Internal Challan Out (ICO)", 1, "Stock Out", 4, F, 5, T).Items.Count)

        ' ICO/3 and internal challan in 1 of 22-Jun cancelled, as the voucher screen outside this project
        ' marks them.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET Cancelled = 1 WHERE VchCode IN (" & Co.Code("ICO/3@14") & ", " & ICI & ")")
        Assert.Equal({"14-06-2024|ICO/3|Stock Out|Shop|Main Store"}, Rows(Run("LoadCancelledVoucherNos", 0, "Internal Challan Out (ICO)", 1, "--All Series--", 2, F, 3, T)))
        Assert.Equal({"14-06-2024|ICO/3|Shop|Main Store"}, Rows(Run("LoadCancelledVoucherNos", 0, "Internal Challan Out (ICO)", 1, "Stock Out", 2, F, 3, T)))
        Assert.Equal({"22-06-2024|1||Shop|Main Store"}, Rows(Run("LoadCancelledVoucherNos", 0, "Internal Challan In (ICI)", 1, "--All Series--", 2, F, 3, T)))
    End Sub
End Class
