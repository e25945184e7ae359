Imports GALRAZO

''' <summary>
''' MixReportCompany plus quotations, an indent, returnable, rented and job work goods, saved through
''' InventryVoucherUDT under no rec type, with their reference lines (VchItemRef) as the voucher
''' screens write them: SQ/1 of 10-Jun quotes Ram Traders 5 Shirt at 600 (refcode 5,
''' rectype 2), of which SO/1 took 2; indent IN/1 of 12-Jun asks Main Store for 8 Shirt at 450
''' (refcode 6, vchtype 31, rectype 37), of which PO/1 ordered 3; the rest below.
''' </summary>
Public Class QuotationAndReturnableCompany
    Inherits MixReportCompany

    Public Sub New()
        ' The bin of MixReportCompany's order lines: none (0), as the voucher screens write it when bins are off.
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET BinCode = 0 WHERE BinCode IS NULL")
        Co.Code("SQ/1") = VoucherFixture.SaveInv(Co, SALE_QUOTATION, "SQ/1", #6/10/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 5.0, 600.0}}, Nothing)
        Co.Code("IN/1") = VoucherFixture.SaveInv(Co, INDENT, "IN/1", #6/12/2024#, 0, 0, {New Object() {Co.Code("Shirt"), 8.0, 450.0}}, Nothing)
        Ref(5, 2, 1, "SQ/1", SALE_QUOTATION, "Ram Traders", 5, 3000)
        Ref(5, 2, 2, "SO/1", SALE_ORDER, "Ram Traders", -2, -1200)
        ' PQ/1 of 11-Jun: Shyam and Sons quote 10 Shirt at 440 (refcode 12, rectype 17), PO/1 took 4.
        Co.Code("PQ/1") = VoucherFixture.SaveInv(Co, PURCHASE_QUOTATION, "PQ/1", #6/11/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Shirt"), 10.0, 440.0}}, Nothing)
        Ref(12, 17, 1, "PQ/1", PURCHASE_QUOTATION, "Shyam and Sons", 10, 4400)
        Ref(12, 17, 2, "PO/1", PURCHASE_ORDER, "Shyam and Sons", -4, -1760)
        Ref(6, 37, 1, "IN/1", INDENT, "", 8, 3600)
        Ref(6, 37, 2, "PO/1", PURCHASE_ORDER, "Shyam and Sons", -3, -1350)
        ' IN/1 also asks for 6 Shirt to purchase (refcode 10, rectype 38; PO/1 ordered 2) and 4 to
        ' produce (refcode 11, rectype 39; PO/1 ordered 1).
        Ref(10, 38, 1, "IN/1", INDENT, "", 6, 2700)
        Ref(10, 38, 2, "PO/1", PURCHASE_ORDER, "Shyam and Sons", -2, -900)
        Ref(11, 39, 1, "IN/1", INDENT, "", 4, 1800)
        Ref(11, 39, 2, "PO/1", PURCHASE_ORDER, "Shyam and Sons", -1, -450)
        ' Returnable: DN/2 of 22-Jun lends Ram Traders 4 Shirt (refcode 7, rectype 6), MR/2 of
        ' 25-Jun brings 1 back. On rent: DN/3 of 22-Jun rents out 3 Shirt (refcode 8, rectype 64),
        ' MR/3 of 26-Jun returns 2 (rectype 65).
        For Each V As Object() In {New Object() {"DN/2", MATERIAL_ISSUE, #6/22/2024#, 4.0}, New Object() {"MR/2", MATERIAL_RECEIPT, #6/25/2024#, 1.0},
                                   New Object() {"DN/3", MATERIAL_ISSUE, #6/22/2024#, 3.0}, New Object() {"MR/3", MATERIAL_RECEIPT, #6/26/2024#, 2.0}}
            Co.Code(V(0)) = VoucherFixture.SaveInv(Co, V(1), V(0), V(2), Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), V(3), 600.0}}, Nothing)
        Next
        Ref(7, 6, 1, "DN/2", MATERIAL_ISSUE, "Ram Traders", 4, 2400)
        Ref(7, 6, 2, "MR/2", MATERIAL_RECEIPT, "Ram Traders", -1, -600)
        Ref(8, 64, 1, "DN/3", MATERIAL_ISSUE, "Ram Traders", 3, 1800)
        Ref(8, 65, 2, "MR/3", MATERIAL_RECEIPT, "Ram Traders", -2, -1200)
        ' Taken on rent: MR/4 of 21-Jun brings in 5 Shirt from Shyam and Sons (refcode 9, rectype
        ' 66), DN/4 of 27-Jun sends 2 back (rectype 67).
        Co.Code("MR/4") = VoucherFixture.SaveInv(Co, MATERIAL_RECEIPT, "MR/4", #6/21/2024#, Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Shirt"), 5.0, 450.0}}, Nothing)
        Co.Code("DN/4") = VoucherFixture.SaveInv(Co, MATERIAL_ISSUE, "DN/4", #6/27/2024#, Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Shirt"), 2.0, 450.0}}, Nothing)
        Ref(9, 66, 1, "MR/4", MATERIAL_RECEIPT, "Shyam and Sons", 5, 2250)
        Ref(9, 67, 2, "DN/4", MATERIAL_ISSUE, "Shyam and Sons", -2, -900)
        ' Job work out: JW/1 of 23-Jun sends Shyam and Sons 10 Shirt at 450 to work on (material
        ' issue of job-work kind 4; job line refcode 13, rectype 800, job JW/1); MR/5 of 28-Jun
        ' brings 4 back.
        For Each V As Object() In {New Object() {"JW/1", MATERIAL_ISSUE, #6/23/2024#, 10.0}, New Object() {"MR/5", MATERIAL_RECEIPT, #6/28/2024#, 4.0}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(1), V(0), V(2), Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Shirt"), V(3), 450.0}}, Nothing)
            H.MatIssRecType = 4
            Co.Code(V(0)) = New InventryVoucherUDT().SaveInvVoucher(H, V(1), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Job(13, "JW/1", 800, "Shyam and Sons", 1, "JW/1", MATERIAL_ISSUE, 10, 4500)
        Job(13, "JW/1", 800, "Shyam and Sons", 2, "MR/5", MATERIAL_RECEIPT, -4, -1800)
        ' Job work in: JI/1 of 24-Jun takes 8 Shirt at 300 from Ram Traders to work on (job line
        ' refcode 14, rectype 802); DN/5 of 29-Jun sends 5 back.
        For Each V As Object() In {New Object() {"JI/1", MATERIAL_RECEIPT, #6/24/2024#, 8.0}, New Object() {"DN/5", MATERIAL_ISSUE, #6/29/2024#, 5.0}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(1), V(0), V(2), Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), V(3), 300.0}}, Nothing)
            H.MatIssRecType = 4
            Co.Code(V(0)) = New InventryVoucherUDT().SaveInvVoucher(H, V(1), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Job(14, "JI/1", 802, "Ram Traders", 1, "JI/1", MATERIAL_RECEIPT, 8, 2400)
        Job(14, "JI/1", 802, "Ram Traders", 2, "DN/5", MATERIAL_ISSUE, -5, -1500)
        ' Job work in of the other kind (11): JI/2 of 25-Jun takes 6 Shirt at 300 from Ram Traders
        ' (job JI/2, refcode 21), DN/9 of 29-Jun sends 2 back.
        For Each V As Object() In {New Object() {"JI/2", MATERIAL_RECEIPT, #6/25/2024#, 6.0}, New Object() {"DN/9", MATERIAL_ISSUE, #6/29/2024#, 2.0}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(1), V(0), V(2), Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), V(3), 300.0}}, Nothing)
            H.MatIssRecType = 11
            Co.Code(V(0)) = New InventryVoucherUDT().SaveInvVoucher(H, V(1), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Job(21, "JI/2", 802, "Ram Traders", 1, "JI/2", MATERIAL_RECEIPT, 6, 1800)
        Job(21, "JI/2", 802, "Ram Traders", 2, "DN/9", MATERIAL_ISSUE, -2, -600)
        ' Returnable in: MR/6 of 22-Jun takes 6 Shirt at 450 from Shyam and Sons to give back (refcode
        ' 15, rectype 23), DN/6 of 27-Jun sends 2 back.
        For Each V As Object() In {New Object() {"MR/6", MATERIAL_RECEIPT, #6/22/2024#, 6.0}, New Object() {"DN/6", MATERIAL_ISSUE, #6/27/2024#, 2.0}}
            Co.Code(V(0)) = VoucherFixture.SaveInv(Co, V(1), V(0), V(2), Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Shirt"), V(3), 450.0}}, Nothing)
        Next
        Ref(15, 23, 1, "MR/6", MATERIAL_RECEIPT, "Shyam and Sons", 6, 2700)
        Ref(15, 23, 2, "DN/6", MATERIAL_ISSUE, "Shyam and Sons", -2, -900)
        ' Trouser on rent, its return written as the rent-out's kind (rectype 64; the return's own
        ' kind 65 in AdjRecType): DN/7 of 23-Jun rents out 2 Trouser at 1,000 to Ram Traders
        ' (refcode 16), MR/7 of 26-Jun returns 1.
        For Each V As Object() In {New Object() {"DN/7", MATERIAL_ISSUE, #6/23/2024#, 2.0}, New Object() {"MR/7", MATERIAL_RECEIPT, #6/26/2024#, 1.0}}
            Co.Code(V(0)) = VoucherFixture.SaveInv(Co, V(1), V(0), V(2), Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Trouser"), V(3), 1000.0}}, Nothing)
        Next
        Ref(16, 64, 1, "DN/7", MATERIAL_ISSUE, "Ram Traders", 2, 2000)
        Ref(16, 64, 2, "MR/7", MATERIAL_RECEIPT, "Ram Traders", -1, -1000)
        ' MR/7's returned Trouser stands open for the rent charge (refcode 17, kind 65, out since 23-Jun).
        Ref(17, 65, 1, "MR/7", MATERIAL_RECEIPT, "Ram Traders", 1, 1000)
        ' Trouser taken on rent likewise: MR/8 of 21-Jun brings in 4 at 500 from Shyam and Sons
        ' (refcode 19, kind 66), DN/8 of 27-Jun sends 3 back, open for the rent-in charge (refcode 20).
        For Each V As Object() In {New Object() {"MR/8", MATERIAL_RECEIPT, #6/21/2024#, 4.0}, New Object() {"DN/8", MATERIAL_ISSUE, #6/27/2024#, 3.0}}
            Co.Code(V(0)) = VoucherFixture.SaveInv(Co, V(1), V(0), V(2), Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Trouser"), V(3), 500.0}}, Nothing)
        Next
        Ref(19, 66, 1, "MR/8", MATERIAL_RECEIPT, "Shyam and Sons", 4, 2000)
        Ref(19, 66, 2, "DN/8", MATERIAL_ISSUE, "Shyam and Sons", -3, -1500)
        Ref(20, 67, 1, "DN/8", MATERIAL_ISSUE, "Shyam and Sons", 3, 1500)
        AccountingVoucherUDT.RunParamQuery("UPDATE VchItemRef SET ItemCode = ?, AdjRecType = RecType, MfgDate = ? WHERE RefCode IN (16, 17)", New Object() {Co.Code("Trouser"), #6/23/2024#})
        AccountingVoucherUDT.RunParamQuery("UPDATE VchItemRef SET ItemCode = ?, AdjRecType = RecType, MfgDate = ? WHERE RefCode IN (19, 20)", New Object() {Co.Code("Trouser"), #6/21/2024#})
    End Sub

    ''' <summary>A job work line of Shirt (VchJobDetails, which only the voucher screens write).</summary>
    Private Sub Job(ByVal RefCode As Long, ByVal JobID As String, ByVal RecType As Integer, ByVal Party As String, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, ItemSrNo, MasterCode1, MasterCode2, V3, V15, RecType) VALUES (?, ?, ?, ?, ?, ?, ?, ?, 1, 1, ?, ?, ?, ?, ?)",
            New Object() {RefCode, Co.Code(VchNo), VchType, VchNo, MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(VchNo)), #6/30/2024#, Method, JobID, Co.Code("Shirt"), Co.Code(Party), Qty, Amount, RecType})
    End Sub

    Private Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Party As String, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, 0, 1, 1, ?, ?, ?, ?, ?, 1)",
            New Object() {RefCode, RecType, Method, Co.Code(VchNo), VchNo, VchType, If(Party = "", 0, Co.Code(Party)), Co.Code("Shirt"), Co.Code("Main Store"),
                          MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(VchNo)), #6/30/2024#, VchNo, Qty, Amount})
    End Sub
End Class

''' <summary>
''' The pending order, quotation, indent, job work, returnable material and rent reports of MixReport2
''' run as a report window runs them, on QuotationAndReturnableCompany (MixReportCompany: VoucherFixture's
''' June 2024 vouchers, the order lines of SO/1 and PO/1 and what cleared them; plus the quotation,
''' indent, returnable, rent and job work lines above). Dates show as the program's users see them (en-IN,
''' dd-MM-yyyy).
''' </summary>
Public Class PendingQuotationIndentAndReturnableTests
    Implements IClassFixture(Of QuotationAndReturnableCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As List(Of Windows.Forms.Label)
    Private Footer() As String

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs MixReport2's report Proc as a report window does: fresh labels, list, progress bar and
    ''' footer, the filters given by index (the others ""), the stop flag cleared.
    ''' </summary>
    Private Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Dim Type As Type = GetType(MixReport2)
        Dim M As Reflection.MethodInfo = Type.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("", 40).ToArray())
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Dim FooterAt As Integer = -1
        Labels = New List(Of Windows.Forms.Label)
        For i As Integer = 0 To Ps.Length - 1
            Dim PT As Type = Ps(i).ParameterType.GetElementType()
            If PT Is Nothing Then PT = Ps(i).ParameterType
            If PT Is GetType(Windows.Forms.ListView) Then
                Args(i) = List
            ElseIf PT Is GetType(Windows.Forms.ProgressBar) Then
                Args(i) = New Windows.Forms.ProgressBar
            ElseIf PT Is GetType(ArrayList) Then
                Args(i) = RF
            ElseIf PT Is GetType(String()) Then
                If FooterAt < 0 Then FooterAt = i : Args(i) = New String(59) {} Else Args(i) = New String() {}
            ElseIf PT Is GetType(Windows.Forms.CheckBox) Then
                Args(i) = New Windows.Forms.CheckBox
            ElseIf PT Is GetType(Boolean) Then
                Args(i) = False
            ElseIf PT Is GetType(Windows.Forms.Label) Then
                Labels.Add(New Windows.Forms.Label With {.Text = "old"})
                Args(i) = Labels.Last()
            End If
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Type), Args)
        Footer = Args(FooterAt)
        Return List
    End Function

    ' The report window hands the dates over as the company shows them (dd-MM-yyyy).
    Private Const F As String = "01-06-2024", T As String = "30-06-2024"

    ''' <summary>
    ''' Pending sale order details of SO/1's Shirt line (refcode 1, rectype 3): 20 ordered at 450,
    ''' DN/1 cleared 2, so 18 stay pending (8,100); the reference is SO/1's, due the day it was made. Party-wise and item-wise (one unit), and the
    ''' adjustment details by voucher (every unit) and with parameters; an unknown order shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingSaleOrderDetailsShowOrderedAdjustedAndPending()
        Dim L = Run("loadSaleOrdersPartyWiseDet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal("Ref. No.|Date|Due Date|Vch. No.|Type|Item Name|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal({"SO/1|18-06-2024|18-06-2024|DN/1||Shirt|Pcs||2.00|18.00|450.00|8,100.00",
                      "SO/1|20-06-2024|20-06-2024|SO/1||Shirt|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        Assert.Equal("|||||||20.00|2.00|||", Totals(L))
        Assert.Equal("Party Name : Ram Traders", Labels(3).Text)

        L = Run("loadSaleOrdersItemWiseDet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal({"SO/1|18-06-2024|18-06-2024|DN/1||Ram Traders|Pcs||2.00|18.00|450.00|8,100.00",
                      "SO/1|20-06-2024|20-06-2024|SO/1||Ram Traders|Pcs|20.00|||450.00|9,000.00"}, Rows(L))

        L = Run("loadSaleOrdersItemParaWiseDet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal({"SO/1|18-06-2024|DN/1||Ram Traders|Pcs||2.00|18.00|450.00|8,100.00", "SO/1|20-06-2024|SO/1||Ram Traders|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        L = Run("loadSaleOrdersPartyParaWiseDet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal({"SO/1|18-06-2024|DN/1||Shirt|Pcs||2.00|18.00|450.00|8,100.00", "SO/1|20-06-2024|SO/1||Shirt|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        ' The open-order view lists the order line and DN/1's adjustment of it (DN/1 is dated before SO/1).
        L = Run("loadSaleOrdersPartyWiseOpenDet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal({"SO/1|18-06-2024|18-06-2024|DN/1||Shirt|Pcs||2.00|18.00|450.00|900.00", "SO/1|20-06-2024|20-06-2024|SO/1||Shirt|Pcs|20.00|||450.00|9,000.00"}, Rows(L))

        For Each Proc As String In {"loadSalesOrderdet", "loadSalesOrderParadet1", "loadSalesOrderParadet"}
            Dim Name As String = If(Proc = "loadSalesOrderParadet1", "Shirt", "Ram Traders")
            ' Filter 10 is the rec type of loadSalesOrderdet, but the first parameter of loadSalesOrderParadet (SO/1's line has none).
            L = Run(Proc, 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("SO/1"), 5, F, 6, T, 7, "Name", 8, "All", 9, "Y", 10, If(Proc = "loadSalesOrderParadet", "", "3"), 15, "1")
            Assert.Equal({"20-06-2024|SO/1|" & Name & "|SO/1/|20.00|||0.00|||0.00|||9,000.00|",
                          "18-06-2024|SO/1|" & Name & "|DN/1/||2.00|18.00||0.00|0.00||0.00|0.00|8,100.00|"}, Rows(L))
            Assert.Equal("||||20.00|2.00||0.00|0.00||0.00|0.00||8,100.00|", Totals(L))
        Next

        ' An order reference nothing holds: the list keeps its columns and no rows.
        L = Run("loadSaleOrdersPartyWiseDet", 0, "Ram Traders", 1, "SO/9", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "99", 9, "3", 10, "Main Store")
        Assert.Equal(12, L.Columns.Count)
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending purchase order details of PO/1's Shirt line (refcode 3, rectype 18): 20 ordered at
    ''' 450, MR/1 received 3, so 17 stay pending (7,650); a May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingPurchaseOrderDetailsShowOrderedReceivedAndPending()
        Dim L = Run("loadPurcOrdersPartyWiseDet", 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
        Assert.Equal({"PO/1|18-06-2024|18-06-2024|MR/1||Shirt|Pcs||3.00|17.00|450.00|7,650.00",
                      "PO/1|20-06-2024|20-06-2024|PO/1||Shirt|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        Assert.Equal("|||||||20.00|3.00|||", Totals(L))
        L = Run("loadPurcOrderParadet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PO/1"), 5, F, 6, T, 7, "Name", 8, "All", 9, "Y", 15, "18")
        Assert.Equal({"20-06-2024|PO/1|Shyam and Sons|PO/1/|20.00|||0.00|||0.00|||9,000.00|",
                      "18-06-2024|PO/1|Shyam and Sons|MR/1/||3.00|17.00||0.00|0.00||0.00|0.00|7,650.00|"}, Rows(L))
        L = Run("loadPurcOrdersItemWiseDet", 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
        Assert.Equal({"PO/1|18-06-2024|18-06-2024|MR/1||Shyam and Sons|Pcs||3.00|17.00|450.00|7,650.00", "PO/1|20-06-2024|20-06-2024|PO/1||Shyam and Sons|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        For Each Proc As String In {"loadPurcOrdersPartyWiseOpenDet", "loadPurcOrdersItemWiseOpendet"}
            L = Run(Proc, 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
            Dim Name As String = If(Proc = "loadPurcOrdersPartyWiseOpenDet", "Shirt", "Shyam and Sons")
            Assert.Equal({"PO/1|18-06-2024|18-06-2024|MR/1||" & Name & "|Pcs||3.00|17.00|450.00|1,350.00", "PO/1|20-06-2024|20-06-2024|PO/1||" & Name & "|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        Next

        L = Run("loadpurcorderdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PO/1"), 5, F, 6, T, 7, "Name", 8, "All", 9, "Y", 10, "18")
        Assert.Equal({"20-06-2024|PO/1|Shyam and Sons|PO/1/|20.00|||0.00|||0.00|||9,000.00|",
                      "18-06-2024|PO/1|Shyam and Sons|MR/1/||3.00|17.00||0.00|0.00||0.00|0.00|7,650.00|"}, Rows(L))
        Assert.Equal("Date From : 01-06-2024 To : 30-06-2024", Labels(4).Text)

        L = Run("loadPurcOrdersPartyWiseDet", 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, "01-05-2024", 4, "31-05-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' The order registers: every line of SO/1 and PO/1 (Shirt 20 at 450, Trouser 10 at 800,
    ''' 17,000 in all), and the party-wise list of sale orders; a May range lists nothing.
    ''' </summary>
    <Fact>
    Public Sub OrderRegistersListEveryOrderLine()
        For Each Kind As String() In {New String() {"loadSalesOrderWO", "SO/1", "Ram Traders"}, New String() {"loadPurcOrderWO", "PO/1", "Shyam and Sons"}}
            Dim L = Run(Kind(0), 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, F, 13, T, 14, "Name", 15, "Main", 16, "Y")
            Assert.Equal("Date|Vch. No.|Party Name|Item Details|Quantity|Unit|Price|Amount", Columns(L))
            Assert.Equal({"20-06-2024|" & Kind(1) & "|" & Kind(2) & "|Shirt|20.00|Pcs|450.00|9,000.00", "|||Trouser|10.00|Pcs|800.00|8,000.00"}, Rows(L))
            Assert.Equal("||||30.00|||17,000.00", Totals(L))
        Next
        Dim P = Run("loadSaleOrdersPartyWise2", 19, "Y")
        Assert.Equal({"Ram Traders|SO/1|20-06-2024|Shirt|20|0|0|9000||||||20|0|0|Pcs|9000",
                      "Ram Traders|SO/1|20-06-2024|Trouser|10|0|0|8000||||||10|0|0|Pcs|8000"}, Rows(P))
        Dim E = Run("loadSalesOrderWO", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "01-05-2024", 13, "31-05-2024", 14, "Name", 15, "Main", 16, "Y")
        Assert.Empty(Rows(E))
        ' One MC with bins on and the bin filter under that MC, in every unit.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.EnableBin = True
            E = Run("loadSalesOrderWO", 0, "ALL", 3, "ALL", 6, "ONE", 8, "Main Store", 9, "Under MC", 10, "Main Store", 12, F, 13, T, 14, "Name", 15, "All", 16, "N")
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
        Assert.Equal({"20-06-2024|SO/1|Ram Traders|Shirt|20.00|Pcs|0.00|Box|0.00|Box", "|||Trouser|10.00|Pcs|0.00|Box|0.00|Box"}, Rows(E))
    End Sub

    ''' <summary>
    ''' Sale quotation details of SQ/1 (refcode 5, rectype 2): 5 Shirt quoted at 600, SO/1 took 2,
    ''' so 3 stay pending (1,800); the purchase quotation PQ/1 likewise; the open quotations; another
    ''' quotation code lists nothing.
    ''' </summary>
    <Fact>
    Public Sub QuotationDetailsShowQuotedTakenAndPending()
        Dim L = Run("loadSalesQuotationdet", 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("SQ/1"), 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "2", 11, "N")
        Assert.Equal("Date|Vch. No.|Party Name|Type|Ord. Qty|Adj. Qty|Pen. Qty|Price|Amount", Columns(L))
        Assert.Equal("10-06-2024|SQ/1|Ram Traders||5.00|||600.00|3,000.00", Row(L, 0))
        Dim Adj() As String = Row(L, 1).Split("|"c)
        Assert.Equal({"20-06-2024", "SO/1", "Ram Traders", "", "", "2.00", "3.00"}, Adj.Take(7).ToArray())
        Assert.Equal("1,800.00", Adj(8))
        Assert.Equal("||||5.00|2.00|||4,800.00", Totals(L))

        ' PQ/1 (refcode 12, rectype 17): 10 Shirt quoted at 440, PO/1 took 4, 6 pending (2,640).
        L = Run("loadPurcQuotationdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PQ/1"), 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "17")
        Assert.Equal({"11-06-2024|PQ/1|Shyam and Sons|PQ/1/|10.00|||4,400.00|", "20-06-2024|PO/1|Shyam and Sons|PO/1/||4.00|6.00|2,640.00|"}, Rows(L))
        Assert.Equal("||||10.00|4.00||7,040.00|", Totals(L))
        L = Run("loadPurchaseQuotationdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PQ/1"), 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "17", 11, "N")
        Assert.Equal("11-06-2024|PQ/1|Shyam and Sons||10.00|||440.00|4,400.00", Row(L, 0))
        Assert.Equal({"20-06-2024", "PO/1", "Shyam and Sons", "", "", "4.00", "6.00"}, Row(L, 1).Split("|"c).Take(7).ToArray())
        ' The open quotations: quoted and taken quantities by reference.
        For Each Kind As String() In {New String() {"loadOpenSalesQuotationdet", "Ram Traders", "5", "SQ/1/|5|", "SO/1/||2|"}, New String() {"loadOpenPurcQuotationdet", "Shyam and Sons", "12", "PQ/1/|10.00", "PO/1/||4.00"}}
            L = Run(Kind(0), 0, Kind(1), 1, "Shirt", 2, "Main Store", 3, "", 4, Kind(2), 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y")
            Assert.Equal(2, L.Items.Count)
            Assert.Contains(Kind(3), Row(L, 0))
            Assert.Contains(Kind(4), Row(L, 1))
        Next

        ' Every unit: main, alternate and sub quantities side by side, the price on the main unit.
        L = Run("loadSalesQuotationdet", 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("SQ/1"), 5, F, 6, T, 7, "Name", 8, "All", 9, "Y", 10, "2", 11, "N")
        Assert.Equal("10-06-2024|SQ/1|Ram Traders||5.00|||600.00|0.00|||0.00|0.00|||0.00|600.00|3,000.00", Row(L, 0))
        Assert.Equal({"20-06-2024", "SO/1", "Ram Traders", "", "", "2.00", "3.00"}, Row(L, 1).Split("|"c).Take(7).ToArray())
        Assert.EndsWith("|1,800.00", Row(L, 1))
        ' With parameters (the reference kind in 15).
        For Each Kind As String() In {New String() {"loadSalesQuotationParadet", "Ram Traders", "SQ/1", "2", "10-06-2024|SQ/1|Ram Traders|SQ/1/|5.00|||3,000.00|", "20-06-2024|SO/1|Ram Traders|SO/1/||2.00|3.00|1,800.00|"},
                                      New String() {"loadPurcQuotationParadet", "Shyam and Sons", "PQ/1", "17", "11-06-2024|PQ/1|Shyam and Sons|PQ/1/|10.00|||4,400.00|", "20-06-2024|PO/1|Shyam and Sons|PO/1/||4.00|6.00|2,640.00|"}}
            L = Run(Kind(0), 0, Kind(1), 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code(Kind(2)), 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 15, Kind(3))
            Assert.Equal({Kind(4), Kind(5)}, Rows(L))
        Next

        L = Run("loadSalesQuotationdet", 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, -1, 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "2", 11, "N")
        Assert.Empty(Rows(L))
        L = Run("loadSalesQuotationParadet", 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, -1, 5, F, 6, T, 7, "Name", 8, "Main", 9, "Y", 15, "2")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending indent details of IN/1 (refcode 6, vchtype 31, rectype 37): 8 Shirt asked at 450,
    ''' PO/1 ordered 3 of them (3 at 450, 1,350); with parameters; the lines to produce and to
    ''' purchase; another item lists nothing.
    ''' </summary>
    <Fact>
    Public Sub IndentDetailsShowAskedAndOrdered()
        Dim L = Run("loadPendingIndentReportdet", 0, "Main Store", 1, "Shirt", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y", 9, "6")
        Assert.Equal("Date|Vch. No.|VchType|Item Name|Unit|Ord. Qty.|Price|Adj Qty|Price|Amount", Columns(L))
        Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|8.00|450.00|||3,600.00", "20-06-2024|PO/1||Shirt|Pcs|||3.00|450.00|1,350.00"}, Rows(L))
        Assert.Equal("|||||8.00||3.00||4,950.00", Totals(L))

        L = Run("loadPendingIndentReportParadet", 0, "Main Store", 1, "Shirt", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y", 14, "6")
        Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|8.00|450.00|||3,600.00", "20-06-2024|PO/1||Shirt|Pcs|||3.00|450.00|1,350.00"}, Rows(L))
        ' A second IN/1 line of 2 Red Shirt (900): parameter 1 "Red" lists that line alone, not the plain one nor PO/1.
        AddRedLine(6, 2, 900)
        Try
            L = Run("loadPendingIndentReportParadet", 0, "Main Store", 1, "Shirt", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y", 9, "Red", 14, "6")
            Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|2.00|450.00|||900.00"}, Rows(L))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM VchItemRef WHERE Para1 = 'Red'")
        End Try

        ' The lines to produce (rectype 39) and to purchase (rectype 38).
        L = Run("loadPendingIndentReportPrdOrddet", 0, "Main Store", 1, "Shirt", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y")
        Assert.Equal({"12-06-2024|30-06-2024|IN/1||Shirt|Pcs|4.00|450.00|||1,800.00", "20-06-2024|30-06-2024|PO/1||Shirt|Pcs|||1.00|450.00|450.00"}, Rows(L))
        Assert.Equal("||||||4.00||1.00||2,250.00", Totals(L))
        For Each Proc As String In {"loadPendingIndentReportPurReqdet", "loadPendingIndentReportPurReqParadet"}
            L = Run(Proc, 0, "Main Store", 1, "Shirt", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y")
            Assert.Equal("12-06-2024|30-06-2024|IN/1||Shirt|Pcs|6.00|450.00|||2,700.00", Row(L, 0))
            Assert.EndsWith("|Shirt|Pcs|||2.00|450.00|900.00", Row(L, 1))
            Assert.Equal("||||||6.00||2.00||3,600.00", Totals(L))
        Next
        L = Run("loadIndentwiseStatementReportPurReqdet", 0, "Shirt", 1, "Main Store", 2, "10", 3, F, 4, T, 5, "Main", 6, "Y")
        Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|6.00||2,700.00|", "20-06-2024|PO/1||Shirt|Pcs||2.00|900.00|"}, Rows(L))

        ' The indent-wise statements: asked (37), to purchase (38) and to produce (39), the reference in 2
        ' (or 5 with parameters, which need the item group's parameter setting).
        L = Run("loadIndentwiseStatementReportdet", 0, "Shirt", 1, "Main Store", 2, "6", 3, F, 4, T, 5, "Main", 6, "Y")
        Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|8.00||3,600.00|", "20-06-2024|PO/1||Shirt|Pcs||3.00|1,350.00|"}, Rows(L))
        Assert.Equal("|||||8.00|3.00|4,950.00|", Totals(L))
        L = Run("loadIndentwiseStatementReportPrdOrddet", 0, "Shirt", 1, "Main Store", 5, "11", 6, F, 7, T, 8, "Main", 9, "Y")
        Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|4.00||1,800.00||", "20-06-2024|PO/1||Shirt|Pcs||1.00|450.00||"}, Rows(L))
        WithParameterSetting(
            Sub()
                L = Run("loadIndentwiseStatementReportParadet", 0, "Shirt", 1, "Main Store", 5, "6", 6, F, 7, T, 8, "Main", 9, "Y")
                Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|8.00||3,600.00|", "20-06-2024|PO/1||Shirt|Pcs||3.00|1,350.00|"}, Rows(L))
                L = Run("loadIndentwiseStatementReportPurReqParadet", 0, "Shirt", 1, "Main Store", 5, "10", 6, F, 7, T, 8, "Main", 9, "Y")
                Assert.Equal({"12-06-2024|IN/1||Shirt|Pcs|6.00||2,700.00|", "20-06-2024|PO/1||Shirt|Pcs||2.00|900.00|"}, Rows(L))
            End Sub)
        ' The statement of one indent voucher, each line followed by what cleared it.
        L = Run("loadIndentwiseStatementReportPrdOrdParadet", 0, "Ram Traders", 1, "Shirt", 2, Co.Code("IN/1"), 3, F, 4, T, 5, "Name", 6, "Main", 8, "N")
        Assert.Equal({"12-06-2024|IN/1||IN/1|Pcs|8.00||8.00", "20-06-2024|PO/1||PO/1|Pcs||3.00|5.00"}, Rows(L).Take(2).ToArray())
        Assert.Contains("12-06-2024|IN/1||IN/1|Pcs|4.00||4.00", Rows(L))
        ' Pending to produce, item-wise: 4 asked, 1 ordered, 3 pending.
        L = Run("loadPendingIndentReportPrdOrd", 0, "ALL", 3, "ONE", 5, "Shirt", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y", 11, "N")
        Assert.Equal({"Shirt||Pcs|4.00|1.00|3.00"}, Rows(L))

        L = Run("loadPendingIndentReportdet", 0, "Main Store", 1, "Trouser", 2, "", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Main", 8, "Y", 9, "6")
        Assert.Empty(Rows(L))
        L = Run("loadPendingIndentReportPrdOrd", 0, "ALL", 3, "ONE", 5, "Trouser", 6, F, 7, T, 8, "Name", 9, "Main", 10, "Y", 11, "N")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Returnable material lent on DN/2 (refcode 7, rectype 6): 4 Shirt at 600 out, 1 back on MR/2;
    ''' the details and the pending list. Another party lists nothing.
    ''' </summary>
    <Fact>
    Public Sub ReturnableMaterialShowsLentAndReturned()
        Dim L = Run("loadReturnableMaterialIssuedet", 0, "Ram Traders", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "7")
        Assert.Equal("Date|Due Date|Vch. No.|Type|Item Name|Unit|Ord. Qty.|Adj. Qty|Price|Amount", Columns(L))
        Assert.Equal({"22-06-2024|30-06-2024|DN/2||Shirt|Pcs|4.00||600.00|2,400.00", "25-06-2024|30-06-2024|MR/2||Shirt|Pcs||1.00|600.00|600.00"}, Rows(L))

        ' The pending list: of 4 lent, 3 are still out.
        L = Run("loadReturnableMaterialIssuedt", 0, "Ram Traders", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "N", 9, "All")
        Assert.Equal("Ref. No.|Item Name|Unit|Ord. Qty.|Pen. Qty|Price|Amount", Columns(L))
        Assert.Equal({"DN/2|Shirt|Pcs|4.00|3.00|600.00|2,400.00"}, Rows(L))

        WithParameterSetting(
            Sub()
                L = Run("loadReturnableMaterialIssueParadet", 0, "Ram Traders", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "7")
                Assert.Equal({"22-06-2024|30-06-2024|DN/2||Shirt|Pcs|4.00||600.00|2,400.00", "25-06-2024|30-06-2024|MR/2||Shirt|Pcs||1.00|600.00|600.00"}, Rows(L))
                Assert.Equal("||||||4.00|1.00||3,000.00", Totals(L))
                ' Taken in to give back: MR/6 took 6 Shirt at 450 from Shyam and Sons (refcode 15), DN/6 sent 2 back.
                L = Run("loadReturnableMaterialRcvParadet", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "15")
                Assert.Equal({"22-06-2024|30-06-2024|MR/6||Shirt|Pcs|6.00||450.00|2,700.00", "27-06-2024|30-06-2024|DN/6||Shirt|Pcs||2.00|450.00|900.00"}, Rows(L))
                ' A second MR/6 line of 3 Red Shirt (1,350): parameter 1 "Red" lists that line alone, not DN/6's return.
                AddRedLine(15, 3, 1350)
                Try
                    L = Run("loadReturnableMaterialRcvParadet", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "15", 9, "Red")
                    Assert.Equal({"22-06-2024|30-06-2024|MR/6||Shirt|Pcs|3.00||450.00|1,350.00"}, Rows(L))
                    Assert.Equal("||||||3.00|||1,350.00", Totals(L))
                Finally
                    DatabaseHandles.Connection2.Execute("DELETE FROM VchItemRef WHERE Para1 = 'Red'")
                End Try
            End Sub)
        L = Run("loadReturnableMaterialRcvdet", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "15")
        Assert.Equal({"22-06-2024|30-06-2024|MR/6||Shirt|Pcs|6.00||450.00|2,700.00", "27-06-2024|30-06-2024|DN/6||Shirt|Pcs||2.00|450.00|900.00"}, Rows(L))
        Assert.Equal("||||||6.00|2.00||3,600.00", Totals(L))
        L = Run("loadReturnableMaterialRcvdt", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "N", 9, "All")
        Assert.Equal({"MR/6|Shirt|Pcs|6.00|4.00|450.00|2,700.00"}, Rows(L))

        L = Run("loadReturnableMaterialIssuedet", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "7")
        Assert.Empty(Rows(L))
        L = Run("loadReturnableMaterialRcvdt", 0, "Ram Traders", 1, "Trouser", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "N", 9, "All")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Goods on rent: DN/3 rents out 3 Shirt (rectype 64), MR/3 returns 2 (rectype 65), so 1 is
    ''' still out; by voucher, by party and by item. Another item lists nothing.
    ''' </summary>
    <Fact>
    Public Sub RentOutShowsRentedReturnedAndOut()
        For Each Proc As String In {"loadDeliveryRentOutDet", "loadDeliveryRentOutDetCharges"}
            Dim L = Run(Proc, 0, "Ram Traders", 1, "Shirt", 5, F, 6, T)
            Assert.Equal("Date|Due Date|Vch. No.|Type|Item Name|Unit|Ref. Qty.|Adj. Qty", Columns(L))
            Assert.Equal({"22-06-2024|30-06-2024|DN/3||Shirt|Pcs|3.00|", "26-06-2024|30-06-2024|MR/3||Shirt|Pcs||2.00"}, Rows(L))
        Next
        Dim P = Run("loadDeliveryRentOutPartydl", 0, "Ram Traders", 1, "Shirt", 2, "Ram Traders", 4, "Main Store", 5, F, 6, T)
        Assert.Equal({"Ram Traders|Shirt|Pcs|3.00|1.00"}, Rows(P))
        Dim I = Run("loadDeliveryRentOutItemdl", 0, "Ram Traders", 1, "Shirt", 2, "Ram Traders", 4, "Main Store", 5, F, 6, T)
        Assert.Equal({"Shirt|Ram Traders|Pcs|3.00|1.00"}, Rows(I))

        ' Trouser, its return written under the rent-out's kind (64): DN/7 rents out 2 at 1,000, MR/7
        ' returns 1; the pending list, the pending details (item first, as the item-wise list opens
        ' them) and the charge on the returned one (3 days, out since 23-Jun).
        Dim R = Run("loadReturnableRentOut", 0, "Ram Traders", 1, "Trouser", 2, "ALL", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "N", 9, "All")
        Assert.Equal({"DN/7|Trouser|Pcs|2.00|1.00|1,000.00|2,000.00"}, Rows(R))
        R = Run("loadDeliveryRentOutPendingDet", 0, "Trouser", 1, "Ram Traders", 5, F, 6, T)
        Assert.Equal({"23-06-2024|30-06-2024|DN/7||Trouser|Pcs|2.00|", "26-06-2024|30-06-2024|MR/7||Trouser|Pcs||1.00"}, Rows(R))
        Assert.Equal("Party Name : Ram Traders", Labels(1).Text)
        R = Run("loadRentOutCharge", 0, "ONE", 2, "Ram Traders", 3, "ONE", 5, "Trouser", 6, F, 7, T, 8, "Y", 9, "Y")
        Assert.Equal("Date|Vch. no.|Party Name|Item Name|Qty. Received|Qty. Billed|Pending Qty.|Price|Amount|Issue Date|Receive Date|Days", Columns(R))
        Assert.Equal({"26-06-2024|MR/7|Ram Traders|Trouser|2.00|0.00|1.00|1,000.00|1,000.00|23-06-2024|26-06-2024|3"}, Rows(R))

        Dim E = Run("loadDeliveryRentOutDet", 0, "Ram Traders", 1, "Shirt", 5, "01-05-2024", 6, "31-05-2024")
        Assert.Empty(Rows(E))
        E = Run("loadRentOutCharge", 0, "ONE", 2, "Ram Traders", 3, "ONE", 5, "Trouser", 6, "01-05-2024", 7, "31-05-2024", 8, "Y", 9, "Y")
        Assert.Empty(Rows(E))
    End Sub

    ''' <summary>
    ''' Goods taken on rent: MR/4 brings in 5 Shirt from Shyam and Sons (refcode 9, rectype 66),
    ''' DN/4 sends 2 back (rectype 67), so 3 are still held; by voucher and by party.
    ''' </summary>
    <Fact>
    Public Sub RentInShowsTakenReturnedAndHeld()
        For Each Proc As String() In {New String() {"loadDeliveryRentInDet", "Shyam and Sons", "Shirt"}, New String() {"loadDeliveryRentDetInCharges", "Shyam and Sons", "Shirt"},
                                      New String() {"loadDeliveryRentInPartyDet", "Shirt", "Shyam and Sons"}}
            Dim L = Run(Proc(0), 0, Proc(1), 1, Proc(2), 5, F, 6, T, 8, "9")
            Assert.Equal({"21-06-2024|30-06-2024|MR/4||Shirt|Pcs|5.00|", "27-06-2024|30-06-2024|DN/4||Shirt|Pcs||2.00"}, Rows(L))
            Assert.Equal("||||||5.00|2.00", Totals(L))
        Next
        Dim P = Run("loadDeliveryRentInPartydl", 0, "Shyam and Sons", 1, "Shirt", 2, "Shyam and Sons", 4, "Main Store", 5, F, 6, T)
        Assert.Equal({"Shyam and Sons|Shirt|Pcs|5.00|3.00"}, Rows(P))

        Dim I = Run("loadDeliveryRentInItemdl", 0, "Shyam and Sons", 1, "Shirt", 2, "Shyam and Sons", 4, "Main Store", 5, F, 6, T)
        Assert.Equal({"Shirt|Shyam and Sons|Pcs|5.00|3.00"}, Rows(I))
        ' The rent-in charge: MR/8 took 4 Trouser at 500 on 21-Jun, DN/8 sent 3 back on 27-Jun (6 days).
        Dim C = Run("loadRentInCharge", 0, "ONE", 2, "Shyam and Sons", 3, "ONE", 5, "Trouser", 6, F, 7, T, 8, "Y", 9, "Y")
        Assert.Equal({"27-06-2024|DN/8|Shyam and Sons|Trouser|4.00|0.00|3.00|500.00|1,500.00|21-06-2024|27-06-2024|6"}, Rows(C))

        Dim E = Run("loadDeliveryRentInDet", 0, "Shyam and Sons", 1, "Shirt", 5, F, 6, T, 8, "8")
        Assert.Empty(Rows(E))
        E = Run("loadRentInCharge", 0, "ONE", 2, "Shyam and Sons", 3, "ONE", 5, "Trouser", 6, "01-05-2024", 7, "31-05-2024", 8, "Y", 9, "Y")
        Assert.Empty(Rows(E))
    End Sub

    ''' <summary>
    ''' Job work out: JW/1 sends Shyam and Sons 10 Shirt at 450 (job JW/1, refcode 13), MR/5 brings
    ''' 4 back, so 6 are still out (2,700); job work in likewise; another job lists nothing.
    ''' </summary>
    <Fact>
    Public Sub JobWorkShowsSentReturnedAndPending()
        Dim L = Run("loadPendingJobWorkOutPartywiseOrderdet", 0, "Shyam and Sons", 1, "JW/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "13", 10, "Raw Material")
        Assert.Equal("Ref. No.|Date|Due Date|Vch. No.|Type|Item Details|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal({"JW/1|23-06-2024|30-06-2024|JW/1||Shirt|Pcs|10.00|||450.00|4,500.00", "JW/1|28-06-2024|30-06-2024|MR/5||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
        Assert.Equal("|||||||10.00|4.00|||7,200.00", Totals(L))

        ' Job work in: JI/1 takes 8 Shirt at 300 from Ram Traders (job JI/1, refcode 14), DN/5 sends
        ' 5 back, so 3 are still held (900); party-wise, item-wise and with parameters.
        ' (Filter 10 is the material kind, or with parameters the first parameter; 15 the kind there.)
        For Each Proc As String() In {New String() {"loadPendingJobWorkInPartywiseOrderdet", "Shirt", "Raw Material"}, New String() {"loadPendingJobWorkInItemwiseOrderdet", "Ram Traders", "Raw Material"},
                                      New String() {"loadPendingJobWorkInPartywiseOrderParadet", "Shirt", ""}}
            L = Run(Proc(0), 0, "Ram Traders", 1, "JI/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "14", 10, Proc(2), 15, "Raw Material")
            Assert.Equal({"JI/1|24-06-2024|30-06-2024|JI/1||" & Proc(1) & "|Pcs|8.00|||300.00|2,400.00", "JI/1|29-06-2024|30-06-2024|DN/5||" & Proc(1) & "|Pcs||5.00|3.00|300.00|900.00"}, Rows(L))
            Assert.Equal("|||||||8.00|5.00|||3,300.00", Totals(L))
        Next

        ' Job work out item-wise and with parameters (the source kind in 10, or 15 with parameters).
        For Each Proc As String() In {New String() {"loadPendingJobWorkOutPartywiseOrderParadet", "Shirt", ""}, New String() {"loadPendingJobWorkOutItemwiseOrderdet", "Shyam and Sons", "Raw Material"},
                                      New String() {"loadPendingJobWorkOutItemwiseOrderParadet", "Shyam and Sons", ""}}
            L = Run(Proc(0), 0, "Shyam and Sons", 1, "JW/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "13", 10, Proc(2), 15, "Raw Material")
            Assert.Equal({"JW/1|23-06-2024|30-06-2024|JW/1||" & Proc(1) & "|Pcs|10.00|||450.00|4,500.00", "JW/1|28-06-2024|30-06-2024|MR/5||" & Proc(1) & "|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
            Assert.Equal("|||||||10.00|4.00|||7,200.00", Totals(L))
        Next
        L = Run("loadPendingJobWorkInItemwiseOrderParadet", 0, "Ram Traders", 1, "JI/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "14", 15, "Raw Material")
        Assert.Equal({"JI/1|24-06-2024|30-06-2024|JI/1||Ram Traders|Pcs|8.00|||300.00|2,400.00", "JI/1|29-06-2024|30-06-2024|DN/5||Ram Traders|Pcs||5.00|3.00|300.00|900.00"}, Rows(L))
        ' The party-wise parameter list of job work in reads the job by its kind (9, rectype 802) and
        ' takes the sending voucher only of the other job-work kind (11): JI/2 with DN/9; of JI/1 (kind 4) only DN/5 shows.
        L = Run("loadPendingJobWorkInPartywiseParadet", 0, "Ram Traders", 1, "JI/2", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "21", 9, "802")
        Assert.Equal({"JI/2|25-06-2024|30-06-2024|JI/2||Shirt|Pcs|6.00|||300.00|1,800.00", "JI/2|29-06-2024|30-06-2024|DN/9||Shirt|Pcs||2.00|4.00|300.00|1,200.00"}, Rows(L))
        L = Run("loadPendingJobWorkInPartywiseParadet", 0, "Ram Traders", 1, "JI/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "14", 9, "802")
        Assert.Equal({"JI/1|29-06-2024|30-06-2024|DN/5||Shirt|Pcs||5.00|3.00|300.00|900.00"}, Rows(L))

        L = Run("loadPendingJobWorkOutPartywiseOrderdet", 0, "Shyam and Sons", 1, "JW/9", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "99", 10, "Raw Material")
        Assert.Empty(Rows(L))
        L = Run("loadPendingJobWorkOutItemwiseOrderParadet", 0, "Shyam and Sons", 1, "JW/9", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "99", 15, "Raw Material")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Runs Body with the Garments group's parameter setting (ParameterConfig, which only the setup
    ''' screens write), as the parameter reports need it; removed again afterwards.
    ''' </summary>
    Private Sub WithParameterSetting(ByVal Body As Action)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2, P3, P4, P5) VALUES (?, 0, '', '', '', '', '')", New Object() {Co.Code("Garments")})
        Try
            Body()
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig")
        End Try
    End Sub

    ''' <summary>A second line (item line 2) of reference RefCode's first voucher, Qty Shirt for Amount, parameter 1 "Red".</summary>
    Private Sub AddRedLine(ByVal RefCode As Long, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus, Para1) SELECT RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, 2, SrNo, Dated, DueDate, RefNo, ?, ?, PostApprovalStatus, 'Red' FROM VchItemRef WHERE RefCode = ? AND Method = 1",
            New Object() {Qty, Amount, RefCode})
    End Sub

    ''' <summary>The footer's cells up to the list's last column, joined by "|".</summary>
    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function
End Class

''' <summary>
''' Pending job work out of finished goods (MixReport2.loadPendingJobWorkOutPartywiseOrderdet, its reference lines in VchItemRef under
''' rectype 20): JW/1 sends Shyam and Sons 10 Shirt worth 4,500 (refcode 31), MR/5 brings 4 back, so 6
''' stay pending (2,700). And job work in with parameters (MixReport2.loadPendingJobWorkInPartywiseParadet) over a period that starts
''' after JI/2 was taken in: DN/9's return of 2 shows with no ordered total, so no price or amount.
''' </summary>
Public Class PendingJobWorkOutOfFinishedGoodsLoads
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub FinishedGoodsShowSentReturnedAndPending()
        For Each V As Object() In {New Object() {1, "JW/1", MATERIAL_ISSUE, 10.0, 4500.0}, New Object() {2, "MR/5", MATERIAL_RECEIPT, -4.0, -1800.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (31, 20, ?, ?, ?, ?, ?, ?, ?, 0, 1, 1, ?, #6/30/2024#, 'JW/1', ?, ?, 1)",
                New Object() {V(0), Co.Code(V(1)), V(1), V(2), Co.Code("Shyam and Sons"), Co.Code("Shirt"), Co.Code("Main Store"), MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(V(1))), V(3), V(4)})
        Next
        Dim L = New ReportRunner("", 40, 60).Run("MixReport2", "loadPendingJobWorkOutPartywiseOrderdet", 0, "Shyam and Sons", 1, "JW/1", 2, "Shirt", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, "31", 10, "Finished Goods")
        Assert.Equal({"JW/1|23-06-2024|30-06-2024|JW/1||Shirt|Pcs|10.00|||450.00|4,500.00", "JW/1|28-06-2024|30-06-2024|MR/5||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub AReturnWithoutItsOrderInThePeriodLoads()
        Dim L = New ReportRunner("", 40, 60).Run("MixReport2", "loadPendingJobWorkInPartywiseParadet", 0, "Ram Traders", 1, "JI/2", 2, "Shirt", 3, "2024-06-26", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, "21", 9, "802")
        Assert.Equal({"JI/2|29-06-2024|30-06-2024|DN/9||Shirt|Pcs||2.00|2.00||"}, Rows(L))
    End Sub
End Class

''' <summary>
''' The party-wise pending purchase order reports (MixReport2.loadPurcOrdersPartyWiseDet, and
''' loadPurcOrdersPartyParaWisedet with parameters) on PO/1's
''' Shirt line (refcode 3, rectype 18: 20 ordered at 450, MR/1 received 3) after P/2 of 24-Jun
''' received 2 and 1 more in two lines: each line shows its own quantity, not the voucher's 3 twice,
''' so 15 (6,750) and then 14 (6,300) stay pending, and 6 in all are adjusted.
''' </summary>
Public Class PendingOrdersAdjustedInSeveralLines
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub EachLineShowsItsOwnQuantity()
        For Each Ln As Object() In {New Object() {1, 2.0}, New Object() {2, 1.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (3, 18, 2, ?, 'P/2', ?, ?, ?, ?, 0, ?, 1, ?, ?, 'PO/1', ?, ?, 1)",
                New Object() {Co.Code("P/2"), PURCHASE, Co.Code("Shyam and Sons"), Co.Code("Shirt"), Co.Code("Main Store"), Ln(0), #6/24/2024#, #6/24/2024#, -Ln(1), -Ln(1) * 450})
        Next
        For Each P As String In {"loadPurcOrdersPartyWiseDet", "loadPurcOrdersPartyParaWisedet"}
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", P, 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
            Assert.Equal({"2.00|15.00|450.00|6,750.00", "1.00|14.00|450.00|6,300.00"}, Rows(L).Where(Function(S) S.Contains("|P/2|")).Select(Function(S) String.Join("|", S.Split("|"c).Skip(L.Columns.Count - 4))).ToArray())
            Assert.Equal("6.00", R.Footer(L.Columns.Count - 4))
        Next
    End Sub
End Class

''' <summary>
''' The pending order reports MixReport2.loadPurcOrdersItemWiseOpendet to loadSaleOrdersPartyWiseOpenDet in every unit ("All", as the report window
''' hands it over) over 1 to 19 June, which holds MR/1's and DN/1's adjustments but not PO/1 and SO/1
''' of 20-Jun themselves: each loads the every-unit columns and the adjustment row.
''' </summary>
Public Class PendingReportsInAllUnitsLoadWithoutTheirOrder
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
    End Sub

    <Fact>
    Public Sub EveryUnitLoadsTheAdjustmentRow()
        For Each P As String In {"loadPurcOrdersItemWiseOpendet", "loadPurcOrdersPartyWiseDet", "loadPurcOrdersPartyWiseOpenDet", "loadSaleOrdersPartyWiseDet",
                                 "loadPurcOrdersPartyParaWisedet", "loadSaleOrdersPartyParaWiseDet", "loadSaleOrdersPartyWiseOpenDet"}
            Dim Sale As Boolean = P.StartsWith("loadSale")
            Dim L = New ReportRunner("", 40, 60).Run("MixReport2", P, 0, If(Sale, "Ram Traders", "Shyam and Sons"), 1, If(Sale, "SO/1", "PO/1"), 2, "Shirt", 3, "2024-06-01", 4, "2024-06-19", 5, "Dated", 6, "All", 7, "Y", 8, If(Sale, "1", "3"), 9, If(Sale, "3", "18"), 10, "Main Store")
            Assert.Equal(If(P.Contains("Para"), 23, 24), L.Columns.Count)
            Assert.Contains(If(Sale, "|DN/1|", "|MR/1|"), Assert.Single(Rows(L)))
            Assert.Contains("|Pcs||" & If(Sale, "2.00", "3.00") & "|", Row(L, 0))
        Next
    End Sub
End Class

''' <summary>
''' The pending job work reports on their own job lines, on QuotationAndReturnableCompany: job work in JI-3 of Ram
''' Traders read from the reference lines (VchItemRef, refcode 31, rectype 803): 15 Shirt at 450
''' taken on JI/1, 6 sent back on S/1; job work out JW-9 of Shyam and Sons (VchJobDetails, refcode
''' 32, rectype 800): 10 Shirt sent on JW/1 and 6 on MR/5, 4 back on DN/5.
''' </summary>
Public Class PendingJobWorkOrderParametersLoadFromTheOrders
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    ''' <summary>With any source but raw material the parameter lists read the reference lines: 9 pending at 450 after S/1.</summary>
    <Fact>
    Public Sub ReferenceLinesLoadWithTheirAdjustment()
        For Each T As Object() In {New Object() {"JI/1", 1, 15}, New Object() {"S/1", 2, -6}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) SELECT 31, 803, ?, VchCode, VchNo, VchType, ?, ?, ?, 0, 1, 1, Dated, #6/30/2024#, 'JI-3', ?, ?, 1 FROM Tran1 WHERE VchCode = ?",
                New Object() {T(1), Co.Code("Ram Traders"), Co.Code("Shirt"), Co.Code("Main Store"), T(2), T(2) * 450, Co.Code(T(0))})
        Next
        For Each P As String() In {New String() {"loadPendingJobWorkInPartywiseOrderParadet", "Shirt"}, New String() {"loadPendingJobWorkInItemwiseOrderParadet", "Ram Traders"}}
            Dim L = New ReportRunner("", 40, 60).Run("MixReport2", P(0), 0, "Ram Traders", 1, "JI-3", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "31", 15, "Item")
            Assert.Contains("|S/1||" & P(1) & "|Pcs||6.00|9.00|450.00|4,050.00", String.Join(Chr(10), Rows(L)))
        Next
    End Sub

    ''' <summary>Each order row shows its own voucher: 10 and 6 (footer 16, not 16 twice and 32), 12 pending.</summary>
    <Fact>
    Public Sub EachOrderRowShowsItsOwnVoucher()
        For Each T As Object() In {New Object() {"JW/1", 1, 10}, New Object() {"MR/5", 1, 6}, New Object() {"DN/5", 2, -4}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, ItemSrNo, MasterCode1, MasterCode2, V3, V15, RecType) SELECT 32, VchCode, VchType, VchNo, Dated, #6/30/2024#, ?, 'JW-9', 1, 1, ?, ?, ?, ?, 800 FROM Tran1 WHERE VchCode = ?",
                New Object() {T(1), Co.Code("Shirt"), Co.Code("Shyam and Sons"), T(2), T(2) * 450, Co.Code(T(0))})
        Next
        For Each P As String() In {New String() {"loadPendingJobWorkOutItemwiseOrderdet", "10"}, New String() {"loadPendingJobWorkOutItemwiseOrderParadet", "15"}}
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", P(0), 0, "Shyam and Sons", 1, "JW-9", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "32", CInt(P(1)), "Raw Material")
            Assert.Equal({"10.00", "6.00", ""}, Rows(L).Select(Function(S) S.Split("|"c)(7)).ToArray())
            Assert.EndsWith("|DN/5||Shyam and Sons|Pcs||4.00|12.00|450.00|5,400.00", Row(L, 2))
            Assert.Equal("16.00", R.Footer(7))
        Next
    End Sub
End Class

''' <summary>
''' The quotation reports MixReport2.loadPurcQuotationdet to loadPurcQuotationParadet on PQ/1 (10 Shirt quoted at 440, PO/1 took 4, 6 pending,
''' 2,640) and SQ/1 (5 Shirt at 600, SO/1 took 2): in every unit the adjustment row's pending amount
''' stands under Amount; over a period that starts after the quotation, its adjustment still loads;
''' in the alternate unit, which Shirt lacks, the footer keeps the quoted amount; and a parameter
''' filter no line carries lists nothing.
''' </summary>
Public Class QuotationAdjustmentsLoadInEveryUnit
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EveryUnitShowsThePendingAmountUnderAmount()
        Dim R As New ReportRunner("", 40, 60)
        Dim L = R.Run("MixReport2", "loadPurcQuotationdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PQ/1"), 5, "01-06-2024", 6, "30-06-2024", 7, "Name", 8, "All", 9, "Y", 10, "17")
        Assert.Equal({"11-06-2024|PQ/1|Shyam and Sons|PQ/1/|10.00|||4,400.00|", "20-06-2024|PO/1|Shyam and Sons|PO/1/||4.00|6.00|2,640.00|"}, Rows(L))
        Assert.Equal("7,040.00", R.Footer(7))
        ' With prices, each unit's cells stand under their own heads: the ordered columns stay blank.
        L = R.Run("MixReport2", "loadPurchaseQuotationdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code("PQ/1"), 5, "01-06-2024", 6, "30-06-2024", 7, "Name", 8, "All", 9, "Y", 10, "17", 11, "N")
        Dim Adj() As String = Row(L, 1).Split("|"c)
        Assert.Equal({"", "4.00", "6.00"}, Adj.Skip(4).Take(3).ToArray())
        Assert.Equal({"", "", "2,640.00"}, {Adj(8), Adj(12), Adj(17)})
    End Sub

    <Fact>
    Public Sub AnAdjustmentWithoutItsQuotationInThePeriodLoads()
        Dim L = New ReportRunner("", 40, 60).Run("MixReport2", "loadOpenSalesQuotationdet", 0, "Ram Traders", 1, "Shirt", 2, "Main Store", 3, "", 4, "5", 5, "15-06-2024", 6, "30-06-2024", 7, "Name", 8, "Main", 9, "Y")
        Assert.Equal({"20-06-2024|Ram Traders|SO/1/||2|0|"}, Rows(L))
        L = New ReportRunner("", 40, 60).Run("MixReport2", "loadOpenPurcQuotationdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 3, "", 4, "12", 5, "15-06-2024", 6, "30-06-2024", 7, "Name", 8, "Main", 9, "Y")
        Assert.Equal({"20-06-2024|Shyam and Sons|PO/1/||4.00|0.00|"}, Rows(L))
    End Sub

    <Fact>
    Public Sub AUnitTheItemLacksKeepsTheQuotedAmountInTheFooter()
        For Each P As String() In {New String() {"loadPurcQuotationParadet", "Shyam and Sons", "PQ/1", "17", "4,400.00"}, New String() {"loadSalesQuotationParadet", "Ram Traders", "SQ/1", "2", "3,000.00"}}
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", P(0), 0, P(1), 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code(P(2)), 5, "01-06-2024", 6, "30-06-2024", 7, "Name", 8, "Alternate", 9, "Y", 15, P(3))
            Assert.EndsWith("|0.00|0.00|0.00|", Row(L, 1))
            Assert.Equal(P(4), R.Footer(7))
        Next
    End Sub

    <Fact>
    Public Sub AParameterNoLineCarriesListsNothing()
        For Each P As String() In {New String() {"loadPurcQuotationParadet", "Shyam and Sons", "PQ/1", "17"}, New String() {"loadSalesQuotationParadet", "Ram Traders", "SQ/1", "2"}}
            Dim L = New ReportRunner("", 40, 60).Run("MixReport2", P(0), 0, P(1), 1, "Shirt", 2, "Main Store", 3, "", 4, Co.Code(P(2)), 5, "01-06-2024", 6, "30-06-2024", 7, "Name", 8, "Main", 9, "Y", 10, "Red", 15, P(3))
            Assert.Empty(Rows(L))
        Next
    End Sub
End Class

''' <summary>
''' The pending returnable lists with parameters (MixReport2.loadReturnableRentOut rent out,
''' loadReturnableMaterialRcvdt taken in to give back)
''' in every unit and, with alternate and sub units on, in both units, as the report window hands
''' them over, on QuotationAndReturnableCompany (Garments' parameter setting as the setup screens write it): DN/7
''' rents out 2 Trouser for 2,000, 1 still out; MR/6 takes in 6 Shirt for 2,700, 4 still held.
''' </summary>
Public Class ReturnableListsWithParametersShowPriceAndAmountInEveryUnit
    Implements IClassFixture(Of QuotationAndReturnableCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Alt As Boolean = AppGlobals.InventorySettings.AltUnit, SubUnit As Boolean = AppGlobals.InventorySettings.SubUnit

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2, P3, P4, P5) VALUES (?, 0, '', '', '', '', '')", New Object() {Co.Code("Garments")})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        AppGlobals.InventorySettings.AltUnit = Alt : AppGlobals.InventorySettings.SubUnit = SubUnit
        DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig")
    End Sub

    ''' <summary>Rent out: main price 2,000 / 2 = 1,000, amount 2,000 (the main group twice in both units).</summary>
    <Fact>
    Public Sub RentOutShowsThePriceAndAmount()
        For Each U As String In {"All", "Both"}
            AppGlobals.InventorySettings.AltUnit = (U = "Both") : AppGlobals.InventorySettings.SubUnit = (U = "Both")
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", "loadReturnableRentOut", 0, "Ram Traders", 1, "Trouser", 2, "ALL", 4, "Main Store", 5, "01-06-2024", 6, "30-06-2024", 7, "Y", 8, "Y", 9, U)
            Assert.StartsWith("DN/7|Trouser|Pcs|2.00|1.00|1,000.00|", Assert.Single(Rows(L)))
            Assert.EndsWith(If(U = "Both", "|Pcs|2.00|1.00|1,000.00|Box|0.00|0.00|0.00|2,000.00", "|2,000.00"), Row(L, 0))
            Assert.Equal("2,000.00", R.Footer(L.Columns.Count - 1))
        Next
    End Sub

    ''' <summary>Taken in: main price 2,700 / 6 = 450, amount 2,700 (the main group twice in both units).</summary>
    <Fact>
    Public Sub TakenInShowsThePriceAndAmount()
        For Each U As String In {"All", "Both"}
            AppGlobals.InventorySettings.AltUnit = (U = "Both") : AppGlobals.InventorySettings.SubUnit = (U = "Both")
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", "loadReturnableMaterialRcvdt", 0, "Shyam and Sons", 1, "Shirt", 2, "ALL", 4, "Main Store", 5, "01-06-2024", 6, "30-06-2024", 7, "Y", 8, "Y", 9, U)
            Assert.StartsWith("MR/6|Shirt|Pcs|6.00|4.00|450.00|", Assert.Single(Rows(L)))
            Assert.EndsWith(If(U = "Both", "|Pcs|6.00|4.00|450.00|Box|0.00|0.00|0.00|2,700.00", "|2,700.00"), Row(L, 0))
            Assert.Equal("2,700.00", R.Footer(L.Columns.Count - 1))
        Next
    End Sub
End Class

''' <summary>
''' The pending rent out list without parameters (MixReport2.loadReturnableRentOut) over ordered totals past 1,000: DN/7
''' rents out Ram Traders 2 Trouser (refcode 16), and on two more references 1,200 and 300 (refcodes
''' 40 and 41, no returns): the ordered footer is 2 + 1,200 + 300 = 1,502.
''' </summary>
Public Class RentOutOrderedTotalPastAThousand
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub OrderedFooterAddsEveryReference()
        For Each T As Object() In {New Object() {40, 1200}, New Object() {41, 300}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) SELECT ?, 64, 1, VchCode, VchNo, VchType, ?, ?, ?, 0, 1, 1, Dated, #6/30/2024#, 'DN/7', ?, ?, 1 FROM Tran1 WHERE VchCode = ?",
                New Object() {T(0), Co.Code("Ram Traders"), Co.Code("Trouser"), Co.Code("Main Store"), T(1), T(1) * 1000, Co.Code("DN/7")})
        Next
        Dim R As New ReportRunner("", 40, 60)
        Dim L = R.Run("MixReport2", "loadReturnableRentOut", 0, "Ram Traders", 1, "Trouser", 2, "ALL", 4, "Main Store", 5, "01-06-2024", 6, "30-06-2024", 7, "Y", 8, "N", 9, "All")
        Assert.Equal("Ref. No.|Item Name|Unit|Ord. Qty.|Pen. Qty|Price|Amount", Columns(L))
        Assert.Equal({"2.00", "1,200.00", "300.00"}, Rows(L).Select(Function(S) S.Split("|"c)(3)).ToArray())
        Assert.Equal("1,502.00", R.Footer(3))
    End Sub
End Class

''' <summary>
''' The indent-wise statement to purchase (MixReport2.loadIndentwiseStatementReportPurReqdet) of IN/1's line to purchase (refcode 10,
''' rectype 38: 6 Shirt for 2,700, PO/1 ordered 2) after P/2 of 24-Jun ordered 1 more: each
''' adjustment row shows its own voucher's quantity and amount at the indent's 450 (2 for 900, 1
''' for 450), not both vouchers' 3 for 1,350 twice, so 3 are adjusted and 4,050 is the amount.
''' </summary>
Public Class IndentwiseStatementAdjustmentRowsShowTheirOwnVoucher
    Implements IClassFixture(Of QuotationAndReturnableCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As QuotationAndReturnableCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EachAdjustmentRowShowsItsOwnQuantity()
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (10, 38, 2, ?, 'P/2', ?, ?, ?, ?, 0, 1, 1, ?, ?, 'IN/1', -1, -450, 1)",
            New Object() {Co.Code("P/2"), PURCHASE, Co.Code("Shyam and Sons"), Co.Code("Shirt"), Co.Code("Main Store"), #6/24/2024#, #6/30/2024#})
        Dim R As New ReportRunner("", 40, 60)
        Dim L = R.Run("MixReport2", "loadIndentwiseStatementReportPurReqdet", 0, "Shirt", 1, "Main Store", 2, "10", 3, "01-06-2024", 4, "30-06-2024", 5, "Main", 6, "Y")
        Assert.Equal("12-06-2024|IN/1||Shirt|Pcs|6.00||2,700.00|", Row(L, 0))
        Assert.Equal({"20-06-2024|PO/1|2.00|900.00", "24-06-2024|P/2|1.00|450.00"}, Rows(L).Skip(1).Select(Function(S) S.Split("|"c)).Select(Function(C) String.Join("|", C(0), C(1), C(6), C(7))).OrderBy(Function(S) S).ToArray())
        Assert.Equal("|||||6.00|3.00|4,050.00|", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class
