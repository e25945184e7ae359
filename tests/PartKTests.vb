Imports GALRAZO

''' <summary>
''' The MixReport reports of part K, run as a report window runs them, on part F's company
''' (VoucherFixture's June 2024 vouchers, costed, with opening stock and Shirt's batch B-1), plus:
''' the report working file (CreateCompDB.TmpDatabase); account group Cash-in-Hand under its fixed
''' code 111 with Petty Cash; Gita Stores (Local Debtors) with salesman Mohan at 2.5%; on 22-Jun-2024
''' sale S/2 of 2 Shirt (0.2 Box) at 700 to Gita Stores; on 23-Jun receipt R/2 of 1000 from Gita Stores into
''' Petty Cash and payment PY/2 of 400 from Petty Cash to Shyam and Sons; account group Sundry
''' Creditors under its fixed code 117 with Hari Mills and Shiv Traders (regular dealers in Delhi,
''' GSTINs a character short and of another state); states Delhi (code 7) and Goa (none); unit
''' Dozen (no GST unit); on 24-Jun purchase P/2 of 5 Trouser (0.5 Box) at 750 from Hari Mills. What screens outside this
''' project write is inserted: the party of each item line (tran2.V150), the order lines of SO/1 and
''' PO/1 and what cleared them (VchItemRef).
''' Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class PartKCompany
    Implements IDisposable
    Public ReadOnly F As New PartFCompany
    Public ReadOnly Co As MastersFixture.MastersCompany = F.Co
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        Call New CreateCompDB().TmpDatabase(TmpName)
        Dim C As MasterConfig = Co.Config
        Dim Grp As New MasterConfig.udtMasterAccGrp
        Grp.MasterCode = 111 : Grp.Name = "Cash-in-Hand" : Grp.PrimaryGrp = True
        Save(Grp.Name, C.SetAccountGrpMaster(Grp, "Admin"))
        Dim Acc As New NewMasterService.udtMasterAcc
        Acc.Name = "Petty Cash" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 111
        Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))
        Acc = New NewMasterService.udtMasterAcc
        Acc.Name = "Gita Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.GSTIN = "07AAACR1234A1Z5"
        Acc.udtSalemanDetails.SalesmanName1 = Co.Code("Mohan") : Acc.udtSalemanDetails.Commission1 = 2.5
        Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))

        ' S/2's line also carries its quantity in the alternate unit (Box of 10).
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/2", #6/22/2024#, Co.Code("Gita Stores"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 700.0}}, Nothing)
        H.GridInfo(0).AltUnit = Co.Code("Box") : H.GridInfo(0).AltQty = 0.2
        Co.Code("S/2") = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code("S/2"), SALE, H)
        ' The creditors: account group Sundry Creditors under its fixed code 117, state masters Delhi
        ' (GST state code 7, which only the state screen writes) and Goa (no code yet); regular
        ' dealers (type 22) in Delhi Hari Mills, whose GSTIN is a character short, and Shiv Traders,
        ' whose GSTIN is of Maharashtra (27); unit Dozen with no GST unit code.
        Grp = New MasterConfig.udtMasterAccGrp
        Grp.MasterCode = 117 : Grp.Name = "Sundry Creditors" : Grp.PrimaryGrp = True
        Save(Grp.Name, C.SetAccountGrpMaster(Grp, "Admin"))
        For Each State As String In {"Delhi", "Goa"}
            Dim General As New MasterConfig.udtMasterGeneral
            General.Name = State : General.PrintName = State : General.MasterType = MasterConfig.eMasterType.State
            Save(State, C.SetGeneralMaster(General, "Admin"))
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V2 = 7 WHERE Code = " & Co.Code("Delhi"))
        For Each Party As String() In {New String() {"Hari Mills", "07AAACH1234H1Z"}, New String() {"Shiv Traders", "27AAACS1234S1Z1"}}
            Acc = New NewMasterService.udtMasterAcc
            Acc.Name = Party(0) : Acc.PrintName = Acc.Name : Acc.UnderGrp = 117 : Acc.GSTIN = Party(1) : Acc.TypeDealer = 22 : Acc.StateName = Co.Code("Delhi")
            Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))
        Next
        Dim Unit As New MasterConfig.udtMasterUnit
        Unit.Name = "Dozen" : Unit.PrintName = Unit.Name
        Save(Unit.Name, C.SetUnitMaster(Unit, "Admin"))
        ' On 24-Jun purchase P/2 of 5 Trouser (0.5 Box) at 750 from Hari Mills.
        H = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #6/24/2024#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 5.0, 750.0}}, Nothing)
        H.GridInfo(0).AltUnit = Co.Code("Box") : H.GridInfo(0).AltQty = 0.5
        Co.Code("P/2") = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code("P/2"), PURCHASE, H)
        AppGlobals.BalanceRecalculator.UpdateLedgers(New Dictionary(Of Long, Date) From {{Co.Code("Shirt"), Date.MinValue}, {Co.Code("Trouser"), Date.MinValue}})
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V40 = -1")
        ' The party of each item line (tran2.V150), which the reports read and the voucher screen
        ' writes; InventryVoucherUDT writes it to V80 only.
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
        Co.Code("R/2") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/2", #6/23/2024#, {New Object() {Co.Code("Petty Cash"), -1000.0}, New Object() {Co.Code("Gita Stores"), 1000.0}}, Nothing)
        Co.Code("PY/2") = VoucherFixture.SaveAcc(Co, PAYMENT, "PY/2", #6/23/2024#, {New Object() {Co.Code("Shyam and Sons"), -400.0}, New Object() {Co.Code("Petty Cash"), 400.0}}, Nothing)

        ' The order lines (method 1) of SO/1 (fixed order, rectype 3) and PO/1 (fixed, 18), and
        ' what cleared them (method 2, negative): DN/1's 2 Shirt and 1 Trouser, MR/1's 3 Shirt.
        Ref(1, 3, 1, "SO/1", SALE_ORDER, "Ram Traders", "Shirt", 1, 20, 9000)
        Ref(2, 3, 1, "SO/1", SALE_ORDER, "Ram Traders", "Trouser", 2, 10, 8000)
        Ref(1, 3, 2, "DN/1", MATERIAL_ISSUE, "Ram Traders", "Shirt", 1, -2, -1200)
        Ref(2, 3, 2, "DN/1", MATERIAL_ISSUE, "Ram Traders", "Trouser", 2, -1, -1000)
        Ref(3, 18, 1, "PO/1", PURCHASE_ORDER, "Shyam and Sons", "Shirt", 1, 20, 9000)
        Ref(4, 18, 1, "PO/1", PURCHASE_ORDER, "Shyam and Sons", "Trouser", 2, 10, 8000)
        Ref(3, 18, 2, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", "Shirt", 1, -3, -1350)
    End Sub

    Private Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Party As String, ByVal Item As String, ByVal ItemSrNo As Integer,
                    ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 1, ?, ?, ?, ?, ?, 1)",
            New Object() {RefCode, RecType, Method, Co.Code(VchNo), VchNo, VchType, Co.Code(Party), Co.Code(Item), Co.Code("Main Store"), ItemSrNo,
                          MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(VchNo)), #6/30/2024#, VchNo, Qty, Amount})
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        F.Dispose()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class

Public Class PartKTests
    Implements IClassFixture(Of PartKCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As PartKCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = "" : AppGlobals.TempSelectedAccount = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs MixReport's report Proc as a report window does: fresh labels, list, progress bar and
    ''' footer, the filters given by index (the others "N"), the stop flag cleared.
    ''' </summary>
    Private Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        ' Named rather than typed, so this file builds while part K's files are still out of the build.
        Dim Type As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO.MixReport", True)
        Dim M As Reflection.MethodInfo = Type.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 40).ToArray())
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Labels = New Dictionary(Of String, Windows.Forms.Label)
        For i As Integer = 0 To Ps.Length - 1
            Select Case Ps(i).Name
                Case "MastList" : Args(i) = List
                Case "PrgressBar" : Args(i) = New Windows.Forms.ProgressBar
                Case "ReportFilters" : Args(i) = RF
                Case "Throw_Total_Footer" : Args(i) = New String(49) {}
                Case "SelectedMaster" : Args(i) = New String() {}
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox
                Case "ReportReload" : Args(i) = False
                Case Else
                    If Ps(i).ParameterType.GetElementType() IsNot GetType(Windows.Forms.Label) Then Continue For
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Type), Args)
        Footer = Args(Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer"))
        Return List
    End Function

    <Fact>
    Public Sub StockSummariesGroupTheStockByHsnAndItemGroup()
        ' In: P/1, MR/1, the transfers into Shop, SJ/1's Shirt and P/2; out: S/1, DN/1, the
        ' transfers out of Main Store, SJ/1's Trouser and S/2; the returns only move the closing.
        Dim L = Run("loadStockStatusHSNCode_Wise", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "All")
        Assert.Equal("HSN Code|Opn. Qty.|Opn. Amt|Qty. In|Amt. In|Qty. Out|Amt. Out|Cl. Qty.|Cl. Amt.", Columns(L))
        Assert.StartsWith("6205|15.50|8,900.00|48.00|", Row(L, 0))
        Assert.Contains("|20.00|", Row(L, 0))
        Assert.Contains("|43.50|", Row(L, 0))
        L = Run("loadStockStatusHSNCode_Wise1", 0, F, 1, T, 2, "Y", 3, "6205")
        Assert.Equal({"Shirt|10.00|4,500.00|28.00", "Trouser|5.50|4,400.00|20.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Equal({"13.00", "7.00"}, Rows(L).Select(Function(R) R.Split("|"c)(5)).ToArray())
        Assert.Equal({"26.00", "17.50"}, Rows(L).Select(Function(R) R.Split("|"c)(7)).ToArray())
        Assert.Empty(Rows(Run("loadStockStatusHSNCode_Wise1", 0, F, 1, T, 2, "Y", 3, "9999")))
        ' Grouped: In and Out here count the returns too (SR/1 in, PR/1 out).
        L = Run("loadClosingStockGroupedDetail", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y", 10, "Main")
        Assert.StartsWith("Garments|15.50|8,900.00|49.00|", Row(L, 0))
        Assert.Contains("|21.00|", Row(L, 0))
        L = Run("loadClosingStockGroupedDetail_Old", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y")
        Assert.StartsWith("Garments|15.50|8,900.00|48.00|", Row(L, 0))
        Assert.Equal(Row(L, 0).Substring(8), Totals(L).Substring(0))
        L = Run("loadClosingStockGroupedDetail1", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y", 8, Co.Code("Garments"))
        Assert.Equal({"Shirt", "Trouser"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.Text).ToArray())
        Assert.Equal({"26.00", "17.50"}, Rows(L).Select(Function(R) R.Split("|"c)(7)).ToArray())
    End Sub

    <Fact>
    Public Sub OrderStatementsShowWhatIsStillPending()
        ' PO/1: 20 Shirt and 10 Trouser, MR/1 cleared 3 Shirt; SO/1: the same, DN/1 cleared 2 and 1.
        Dim L = Run("loadPurcOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both")
        Assert.Equal("Date|Vch. No.|Type|Party Name|Item Name| Main Unit|Order Qty.|Cleared Qty.|Pending Qty.|Main Price|Main Amount", Columns(L))
        Assert.Equal({"20-06-2024|PO/1|Fixed|Shyam and Sons|Shirt|Pcs|20.00|3.00|17.00|450.00|9,000.00", "||||Trouser|Pcs|10.00|0.00|10.00|800.00|8,000.00"}, Rows(L))
        Dim SalesOrders As String() = {"20-06-2024|SO/1|Fixed|Ram Traders|Shirt|Pcs|20.00|2.00|18.00|450.00|9,000.00", "||||Trouser|Pcs|10.00|1.00|9.00|800.00|8,000.00"}
        L = Run("loadSalesOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both")
        Assert.Equal(SalesOrders, Rows(L))
        Assert.Equal("||||||30.00|3.00|27.00|1,250.00|17,000.00", Totals(L))
        ' The parameter-wise statement lines up the same cells under its columns.
        L = Run("loadSalesOrderParameter", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both", 22, "Y")
        Assert.Equal(SalesOrders, Rows(L))
        ' Open orders only: both are fixed orders.
        Assert.Empty(Rows(Run("loadPurcOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 21, "Open Order")))
    End Sub

    <Fact>
    Public Sub BatchReportsFollowBatchB1()
        Dim L = Run("loadItemBatchNoStk", 0, T, 1, "ALL", 5, "ALL", 4, "Y", 12, "Y")
        Assert.Equal("Item Name|Location|Total Main Qty|Total Amt.|Batch No|Batch Main Qty|Amount", Columns(L))
        Assert.StartsWith("Shirt|Main Store|15.00|", Row(L, 0))
        Assert.Contains("|B-1|15.00|", Row(L, 0))
        L = Run("loadBatchExp1", 2, "ALL", 5, "Name", 6, #6/30/2025#, 7, "Y", 8, "B-1")
        Assert.Equal({"Shyam and Sons|P/1||15-06-2024|20.00|0.00|0.00|0.00|01-05-2024|30-04-2025", "Ram Traders|S/1||16-06-2024|0.00|0.00|5.00|0.00|01-05-2024|30-04-2025"}, Rows(L))
        Assert.Empty(Rows(Run("loadBatchExp1", 2, "ALL", 5, "Name", 6, #6/30/2025#, 7, "Y", 8, "B-9")))
    End Sub

    <Fact>
    Public Sub CashFlowListsTheOtherSideOfCashVouchers()
        ' R/2 brought 1000 from Gita Stores into Petty Cash, PY/2 paid 400 of it to Shyam and Sons.
        Dim L = Run("loadCashFlowDetailsLst", 0, "Local Debtors", 1, F, 2, #7/1/2024#, 3, "INFLOW")
        Assert.Equal("Account|Cash In", Columns(L))
        Assert.Equal({"Gita Stores|1,000.00"}, Rows(L))
        Assert.Equal("Cash Inflow Details", Labels("LableHading").Text)
        L = Run("loadCashFlowDetailsLst", 0, "Local Debtors", 1, F, 2, #7/1/2024#, 3, "OUTFLOW")
        Assert.Equal("Account|Cash Out", Columns(L))
        Assert.Equal({"Shyam and Sons|400.00"}, Rows(L))
        L = Run("loadCashFlowLedger", 0, "Gita Stores", 1, F, 2, #7/1/2024#, 3, "INFLOW")
        Assert.Equal({"23-06-2024|R/2||Gita Stores|1,000.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadCashFlowLedger", 0, "Gita Stores", 1, #7/1/2024#, 2, #7/31/2024#, 3, "INFLOW")))
    End Sub

    <Fact>
    Public Sub TransactionReportsListTheVoucherLines()
        ' Amounts are the lines' taxable amounts (GST 12% inside the price): S/1 Shirt 3000, S/2 1400.
        Dim L = Run("loadParty_Transaction_Date_VchNo_Wise", 0, "Ram Traders", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Y", 14, "Y")
        Assert.Equal({"16-06-2024|S/1|Unit|7.00|637.76|4,464.30", "17-06-2024|SR/1|Unit|-1.00|535.72|-535.72"}, Rows(L))
        L = Run("loadItem_Transaction_Sales", 0, "Shirt", 1, "ALL", 4, "ALL", 7, F, 8, T)
        Assert.Equal({"16-06-2024|Ram Traders|S/1|5.00|Pcs|535.72|2,678.58", "17-06-2024|Ram Traders|SR/1|-1.00|Pcs|535.72|-535.72", "22-06-2024|Gita Stores|S/2|2.00|Pcs|625.00|1,250.00"}, Rows(L))
        Assert.Equal("|||6.00|||3,392.86", Totals(L))
        L = Run("loadItem_Transaction_Date_VchNo_Wise", 0, "Shirt", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Main", 14, "Y", 15, "Y", 16, "Y", 17, "Nett Sale")
        Assert.Equal({"16-06-2024|Ram Traders|S/1|Pcs|5.00|535.72|2,678.58", "17-06-2024|Ram Traders|SR/1|Pcs|-1.00|535.72|535.72", "22-06-2024|Gita Stores|S/2|Pcs|2.00|625.00|1,250.00"}, Rows(L).Select(Function(R) R.Substring(0, R.LastIndexOf("|"c))).ToArray())
        L = Run("loadItemPurchaseTrans", 0, "Shirt", 1, "ALL", 4, "ALL", 7, F, 8, T, 9, "Name", 10, "Main", 11, "Y", 12, "Y")
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1|20.00|Pcs|401.79|8,035.72"}, Rows(L))
        L = Run("loadDateVchItemTransPurc", 0, "Shirt", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 12, "Name", 13, "Main", 14, "Y", 15, "Y")
        Assert.StartsWith("15-06-2024|Shyam and Sons|P/1|Pcs|20.00|401.79|8,035.72|", Row(L, 0))
        L = Run("loadDateVchPartyTransPurc", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Main", 14, "Y")
        Assert.Equal({"15-06-2024|P/1|Shirt||Pcs|20.00|401.79|8,035.72", "15-06-2024|P/1|Trouser||Pcs|10.00|714.29|7,142.86", "17-06-2024|PR/1|Trouser||Pcs|-1.00|-714.28|714.28"}, Rows(L))
        L = Run("loadPartyPurchaseTrans", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, F, 8, T, 10, "Main", 12, "Y")
        Assert.Equal({"15-06-2024|P/1|Shirt||20.00|Unit |8,035.72", "15-06-2024|P/1|Trouser||10.00|Unit |7,142.86", "17-06-2024|PR/1|Trouser||-1.00|Unit |714.28"}, Rows(L))
        L = Run("loadParty_GroupTransaction_Sales", 0, F, 1, T, 2, "Main", 3, "Y", 4, Co.Code("Ram Traders"))
        Assert.Equal({"16-06-2024|S/1|7.00|Pcs|4,464.30", "17-06-2024|SR/1|-1.00|Pcs|-535.72"}, Rows(L))
        ' The sales list of the period, one row a voucher.
        L = Run("loadtempsalereport", 0, "Sale", 1, F, 2, T)
        Assert.Equal({"16-06-2024|S/1|Ram Traders|Main Store|Main Store|Shirt", "22-06-2024|S/2|Gita Stores|Main Store|Main Store|Shirt"}, Rows(L))
        Assert.Empty(Rows(Run("loadItem_Transaction_Sales", 0, "Shirt", 1, "ALL", 4, "ALL", 7, #7/1/2024#, 8, #7/31/2024#)))
    End Sub

    <Fact>
    Public Sub SaleAnalysesSumSalesAndReturns()
        ' Ram Traders: S/1 5 Shirt, 2 Trouser; SR/1 1 Shirt back. Gita Stores: S/2 2 Shirt.
        Dim L = Run("loadOneParty_AllItems", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal("Item Details|Unit|Nett Sale Qty|Nett Sale Amt|Avg Price|GST Amt (Sale)|GST Amt (sale Return)|No. of vch (sales)|No. of vch (sale Return)", Columns(L))
        Assert.Equal({"Shirt|Pcs|4.00", "Trouser|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        Assert.EndsWith("|321.42|64.28|1.00|1.00", Row(L, 0))
        L = Run("loadSalesOnePartyAllItemGroups", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.StartsWith("Garments|Unit|6.00|", Row(L, 0))
        L = Run("loadSalesOnePartyGroupAllItems", 0, "Local Debtors", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal({"Shirt|Pcs|6.00", "Trouser|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        L = Run("loadOneItem_AllParties", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 14, "Y", 15, "Item Basic Amount")
        Assert.Equal({"Gita Stores;   |07AAACR1234A1Z5|2.00|1,400.00", "Ram Traders;12 Main Road   |07AAACR1234A1Z5|4.00|3,600.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        L = Run("loadSalesOneItemAllPartyGroups", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 12, "Y")
        Assert.StartsWith("Local Debtors|6.00|", Row(L, 0))
        L = Run("loadSalesOneItemGroupAllParties", 0, "Garments", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 14, "Y")
        Assert.Equal({"2.00", "6.00"}, Rows(L).Select(Function(R) R.Split("|"c)(2)).ToArray())
        L = Run("loadSalesOneItemGroupGroupParties", 0, "Local Debtors", 1, "Garments", 2, "N", 4, F, 5, T, 6, "Net Sale", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 15, "Y")
        Assert.Equal({"2.00", "6.00"}, Rows(L).Select(Function(R) R.Split("|"c)(2)).ToArray())
        ' The lines of one party and item: S/2, shown in its alternate unit.
        L = Run("loadOnClickSalesAnalysis", 0, "Gita Stores", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Nett Sale", 7, "Y", 10, "Y", 11, "Item Basic Amount")
        Assert.Equal({"22-06-2024|S/2||2.00|Box|700.00|1,400.00|168.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadOnClickSalesAnalysis", 0, "Shyam and Sons", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Nett Sale", 7, "Y", 10, "Y", 11, "Item Basic Amount")))
    End Sub

    <Fact>
    Public Sub PeriodSalesSplitByMonthAndQuarter()
        ' June: Shirt 5 + 2 - 1 returned = 6, Trouser 2; with GST, Shirt 3360 + 1568 - 672.
        Dim L = Run("loadSalesItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "Y")
        Assert.Equal({"Shirt|||||6.00|4,256.00", "Trouser|||||2.00|2,240.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadSalesItemGroupWiseStandardQuarterly2", 0, "N", 2, "N", 3, "Y", 6, "Garments")
        Assert.Equal({"Shirt|Pcs|6.00|3,392.86|||||||6.00|3,392.86", "Trouser|Pcs|2.00|1,785.72|||||||2.00|1,785.72"}, Rows(L))
        L = Run("loadSalesPartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal({"Ram Traders|||||6.00|5,000.02", "Gita Stores|||||2.00|1,250.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal({"Ram Traders|6.00|5,000.02|||||||6.00|5,000.02", "Gita Stores|2.00|1,250.00|||||||2.00|1,250.00"}, Rows(L))
        L = Run("loadSalesPartyGroupWiseStandardDateRange2", 0, "N", 7, "Net Sale", 9, "Y", 10, Co.Code("Ram Traders"))
        Assert.Equal({"16-06-2024|S/1||Ram Traders|7.00|Pcs|4,464.30", "17-06-2024|SR/1||Ram Traders|-1.00|Pcs|-535.72"}, Rows(L).Select(Function(R) R.Substring(0, R.LastIndexOf("|"c))).ToArray())
        L = Run("LoadonclickPartywiseGrpMonthSaleAnalysis", 0, "Local Debtors", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Gita Stores|||||2.00", "Ram Traders|||||6.00", "Shyam and Sons|||||"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(6))).ToArray())
        L = Run("LoadonclickItemwiseGrpMonthSaleAnalysis", 0, "Garments", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Shirt|Pcs|0.00|0.00|0.00|0.00|6.00", "Trouser|Pcs|0.00|0.00|0.00|0.00|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.Empty(Rows(Run("loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Sundry Creditors")))
    End Sub

    <Fact>
    Public Sub PurchaseAnalysesSumPurchasesAndReturns()
        ' Shyam and Sons: P/1 20 Shirt and 10 Trouser, PR/1 1 Trouser back; Hari Mills: P/2 5 Trouser.
        Dim L = Run("loadPurchaseOnePartyAllItemGroups", 0, "Shyam and Sons", 1, "N", 3, F, 4, T, 5, "Nett Purchase", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.StartsWith("Garments|Unit|₹ 29.00|", Row(L, 0))
        L = Run("loadPurchaseOneItemAllPartyGroups", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Purchase", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 12, "Y")
        Assert.Equal({"Local Debtors|20.00|8,035.72|401.79|964.28|0.00|1.00|0.00", "Sundry Creditors|0.00|0.00|0.00|0.00|0.00|0.00|0.00"}, Rows(L))
        L = Run("loadPurchaseItemGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 6, "Y", 7, "Y", 8, "Y", 9, "Nett Purchase", 10, "Y", 12, "Garments")
        Assert.Equal({"General|||0.00", "Shirt|6205|Pcs|20.00", "Trouser|6205|Pcs|14.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        L = Run("loadPurchaseItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "Y")
        Assert.Equal({"Shirt|||||20.00|8,035.72", "Trouser|||||15.00|10,491.08"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadPurchaseItemGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 6, "Garments")
        Assert.Equal({"Shirt|Pcs|20.00|8,035.72|||||||20.00|8,035.72", "Trouser|Pcs|15.00|10,491.08|||||||15.00|10,491.08"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 5, "Y", 7, "Nett Purchase", 8, "Y", 10, "Local Debtors")
        Assert.Equal({"Shyam and Sons|Unit|29.00|15,892.86|1.00|1.00"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardDateRange22", 0, "N", 2, F, 3, T, 5, "Y", 6, "N", 7, "Nett Purchase", 8, "Y")
        Assert.Equal({"Cash-in-Hand|Unit|0.00|0.00|0.00", "Sundry Creditors|Unit|5.00|3,348.22|1.00"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Sundry Creditors")
        Assert.Equal({"Hari Mills|||||5.00|3,348.22"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadOnClickPurchaseAnalysis", 0, "Hari Mills", 1, "Trouser", 2, "N", 4, F, 5, T, 6, "Nett Purchase", 7, "Y", 10, "Y")
        Assert.Equal({"24-06-2024|P/2||5.00|Box|669.64|3,348.22|450.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadPurchasePartyGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 5, "Y", 7, "Nett Purchase", 8, "Y", 10, "Cash-in-Hand")))
    End Sub

    <Fact>
    Public Sub FreeQuantityDetailsSplitEachPartysItems()
        Dim L = Run("loadFreeQtyDetailsPartyWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Y", 10, "Main", 11, "Y")
        Assert.Equal({"Gita Stores|Shirt|Pcs|||2.00|", "Hari Mills|Trouser|Pcs|5.00|||", "Ram Traders|Shirt|Pcs|1.00||7.00|", "|Trouser|Pcs|||3.00|",
                      "Shyam and Sons|Shirt|Pcs|23.00|||", "|Trouser|Pcs|13.00||1.00|"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.StartsWith("|||42.00||13.00|", Totals(L))
    End Sub

    <Fact>
    Public Sub SalesmanCommissionComesFromThePartysSalesman()
        ' S/2 to Gita Stores, whose salesman Mohan earns 2.5% of its 1400.
        Dim L = Run("loadOnEntersalesmanitemwisedetails", 0, "ONE", 1, "Mohan", 2, F, 3, T, 4, "Y", 5, "Y", 6, "Main", 7, Co.Code("Shirt"), 8, "ALL", 9, "ALL")
        Assert.Equal({"22-06-2024||S/2|Gita Stores|Shirt|35.00|Mohan|Saleman1|0.00|2.00|Pcs|2.50|35.00"}, Rows(L))
        L = Run("LoadSalemanItemWise", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "Y")
        Assert.Equal({"******* Shirt *******||", "Mohan|1,400.00|35.00", "Total||35.00", "||"}, Rows(L))
        L = Run("LoadSalemanVchItemWise", 0, "ALL", 2, F, 3, T)
        Assert.Equal({"******* Mohan *******|", "Shirt|35.00", "Total|35.00", "|"}, Rows(L))
        L = Run("LoadOnEnterSalemanComReport", 0, "Shirt", 3, "Mohan", 4, F, 5, T)
        Assert.Equal({"22-06-2024|S/2||1,400.00|Precentage|2.50|35.00"}, Rows(L))
        ' Sales left out: nothing else carries a salesman.
        Assert.Empty(Rows(Run("LoadSalemanItemWise", 0, "ALL", 3, F, 4, T, 5, "N", 6, "N")))
    End Sub

    <Fact>
    Public Sub TaxReportsReadTheGstSummary()
        Dim L = Run("LoadTaxRateWiseOutputTaxdet", 0, F, 1, T, 2, "12")
        Assert.Equal({"16-06-2024||S/1|Ram Traders|5,000.00|0.00|300.00|300.00", "17-06-2024||SR/1|Ram Traders|-600.00|0.00|-36.00|-36.00", "22-06-2024||S/2|Gita Stores|1,400.00|0.00|84.00|84.00"}, Rows(L))
        L = Run("LoadHSNWiseSummaryDet", 0, "Inward", 1, "ALL", 4, F, 5, T, 6, "Main", 7, Co.Code("Pcs"), 8, "6205", 9, "Y", 10, "Master", 11, "Y", 12, "12", 13, "B2B")
        Assert.Equal({"15-06-2024|P/1|Shirt|20.00|10,080.00|9,000.00|12.00|0.00|540.00|540.00|1,080.00", "15-06-2024|P/1|Trouser|10.00|8,960.00|8,000.00|12.00|0.00|480.00|480.00|960.00",
                      "17-06-2024|PR/1|Trouser|1.00|896.00|800.00|12.00|0.00|48.00|48.00|96.00", "24-06-2024|P/2|Trouser|5.00|4,200.00|3,750.00|12.00|0.00|225.00|225.00|450.00"}, Rows(L))
        Assert.Empty(Rows(Run("LoadTaxRateWiseOutputTaxdet", 0, F, 1, T, 2, "18")))
    End Sub

    <Fact>
    Public Sub CommonMistakesFindFaultsInMasters()
        Dim L = Run("LoadAccountCommonMistake")
        Assert.Contains("1|Hari Mills|GSTIN length is less than 15", Rows(L))
        Assert.Contains("Shiv Traders|State is not Match With GSTIN", Rows(L).Last())
        Assert.Equal({"1|Dozen|UQC is not specified"}, Rows(Run("LoadUnitCommonMistake")))
        Assert.Equal({"1|Goa|State Code is not specified"}, Rows(Run("LoadStateCommonMistake")))
        ' Every item's HSN code is described.
        Assert.Empty(Rows(Run("LoadItemCommonMistake")))
        L = Run("LoadPartyInvalidGstin")
        Assert.Equal({"1|Hari Mills|Delhi|07AAACH1234H1Z|GSTIN must have 15 characters", "2|Shiv Traders|Delhi|27AAACS1234S1Z1|State code 27 does not match the state Delhi"}, Rows(L))
    End Sub

    <Fact>
    Public Sub VoucherListsShowTheirLines()
        Dim L = Run("loadMatIssueListQC", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N")
        Assert.Equal({"18-06-2024|DN/1|Ram Traders|07AAACR1234A1Z5|Main Store|Shirt|2.00|Pcs|600.00|1,200.00", "||| | |Trouser|1.00|Pcs|1,000.00|1,000.00"}, Rows(L))
        ' The bills to settle: S/1 5000 + GST 600 + packing 100, S/2 1400 + 168.
        L = Run("LoadUpdateSettlement", 0, "Sales", 1, "--All Series--", 2, F, 3, T, 4, "All")
        Assert.Equal({"16-06-2024|S/1|Ram Traders|5,700.00", "22-06-2024|S/2|Gita Stores|1,568.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Empty(Rows(Run("LoadUpdateSettlement", 0, "Purchase Return", 1, "--All Series--", 2, #7/1/2024#, 3, #7/31/2024#, 4, "All")))
        ' With no physical stock taken, every item in stock is missing from it.
        L = Run("LoadItemsMissingInPST", 0, F, 1, T, 2, T, 3, "Item Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Main")
        Assert.Equal({"Shirt|Garments|Main Store|26.00|Pcs", "Trouser|Garments|Main Store|17.50|Pcs"}, Rows(L))
    End Sub

    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Private Shared Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    Private Shared Function Rows(ByVal List As Windows.Forms.ListView) As String()
        Return Enumerable.Range(0, List.Items.Count).Select(Function(i) Row(List, i)).ToArray()
    End Function

    Private Shared Function Columns(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
    End Function

    ''' <summary>The footer's cells up to the list's last column, joined by "|".</summary>
    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function
End Class
