Imports GALRAZO

''' <summary>
''' The pending order and pending challan reports of MixReport2, run as a report window runs them, on MixReportCompany
''' (VoucherFixture's June 2024 vouchers, the order lines of SO/1 and PO/1). The
''' voucher screens write the reference lines (VchItemRef) these reports read, so they are
''' inserted: DN/1 as sale challan (rectype 8) of 2 Shirt at 600, S/1 adjusting 1 of them and 5
''' Shirt of SO/1; MR/1 as purchase challan (rectype 25) and as returnable material receipt
''' (rectype 23) of 3 Shirt at 450, P/1 adjusting 1 of each; the job work orders out (rectype 20:
''' DN/1's 2 Shirt at 600, MR/1 receiving 1 back) and in (rectype 4: MR/1's 3, P/1 adjusting 1);
''' purchase requisition RQ/1 (refcode 16) of 10 Shirt at 450, PO/1 taking 4; the open order
''' lines (rectype 21 and 5) of PO/1 and SO/1; delivery notes (rectype 6) and returnable material
''' (rectype 7); production order PD-1 (rectype 39); Red Kurta challan lines (parameter-wise); the
''' job work lines (VchJobDetails) and challan types (Tran1 MatIssRecType) the job work screens keep.
''' Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class PendingOrderAndChallanTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Footer() As String
    Private Const F As String = "01-06-2024", T As String = "30-06-2024"

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If CLng(MastersFixture.ReadValue("SELECT COUNT(*) FROM VchItemRef WHERE RecType = 25")) = 0 Then
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET BinCode = 0 WHERE BinCode IS NULL")
            Ref(5, 8, 1, "DN/1", MATERIAL_ISSUE, "Ram Traders", 2, 1200, "DN/1")
            Ref(5, 8, 2, "S/1", SALE, "Ram Traders", -1, -600, "DN/1")
            Ref(7, 25, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1350, "MR/1")
            Ref(7, 25, 2, "P/1", PURCHASE, "Shyam and Sons", -1, -450, "MR/1")
            Ref(1, 3, 2, "S/1", SALE, "Ram Traders", -5, -3000, "SO/1")
            Ref(10, 23, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1350, "MR/1")
            Ref(10, 23, 2, "P/1", PURCHASE, "Shyam and Sons", -1, -450, "MR/1")
            Ref(12, 20, 1, "DN/1", MATERIAL_ISSUE, "Ram Traders", 2, 1200, "DN/1")
            Ref(12, 20, 2, "MR/1", MATERIAL_RECEIPT, "Ram Traders", -1, -600, "DN/1")
            Ref(13, 4, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1350, "MR/1")
            Ref(13, 4, 2, "P/1", PURCHASE, "Shyam and Sons", -1, -450, "MR/1")
            Ref(16, 16, 1, "RQ/1", PURCHASE_REQUISITION, "Ram Traders", 10, 4500, "RQ/1", "SO/1")
            Ref(16, 16, 2, "PO/1", PURCHASE_ORDER, "Shyam and Sons", -4, -1800, "RQ/1")
            Ref(20, 6, 1, "DN/1", MATERIAL_ISSUE, "Ram Traders", 2, 1200, "DN/1")
            Ref(20, 6, 2, "S/1", SALE, "Ram Traders", -1, -600, "DN/1")
            Ref(3, 21, 1, "PO/1", PURCHASE_ORDER, "Shyam and Sons", 20, 9000, "PO/1")
            Ref(3, 21, 2, "P/1", PURCHASE, "Shyam and Sons", -2, -900, "PO/1")
            Ref(1, 5, 1, "SO/1", SALE_ORDER, "Ram Traders", 20, 9000, "SO/1")
            Ref(1, 5, 2, "S/1", SALE, "Ram Traders", -3, -1350, "SO/1")
            Ref(24, 39, 1, "DN/1", 31, "Ram Traders", 10, 4500, "PD-1")
            Ref(24, 39, 2, "MR/1", MATERIAL_RECEIPT, "Ram Traders", -4, -1800, "PD-1")
            Ref(22, 8, 1, "DN/1", MATERIAL_ISSUE, "Ram Traders", 4, 2000, "DN/1", Nothing, "Kurta", "Red")
            Ref(22, 8, 2, "S/1", SALE, "Ram Traders", -1, -500, "DN/1", Nothing, "Kurta", "Red")
            Ref(23, 25, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1200, "MR/1", Nothing, "Kurta", "Red")
            Ref(23, 25, 2, "P/1", PURCHASE, "Shyam and Sons", -2, -800, "MR/1", Nothing, "Kurta", "Red")
            Ref(25, 6, 1, "DN/1", MATERIAL_ISSUE, "Ram Traders", 4, 2000, "DN/1", Nothing, "Kurta", "Red")
            Ref(25, 6, 2, "S/1", SALE, "Ram Traders", -1, -500, "DN/1", Nothing, "Kurta", "Red")
            Ref(26, 23, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1200, "MR/1", Nothing, "Kurta", "Red")
            Ref(26, 23, 2, "P/1", PURCHASE, "Shyam and Sons", -2, -800, "MR/1", Nothing, "Kurta", "Red")
            Ref(28, 10, 1, "DN/1", 31, "Main Store", 10, 4500, "IN-1")
            Ref(28, 10, 2, "MR/1", MATERIAL_RECEIPT, "Main Store", -4, -1800, "IN-1")
            Ref(27, 7, 1, "MR/1", MATERIAL_RECEIPT, "Shyam and Sons", 3, 1350, "MR/1")
            Ref(27, 7, 2, "P/1", PURCHASE, "Shyam and Sons", -1, -450, "MR/1")
            ' Job work of process Stitching, which the job work screens keep (VchJobDetails, V3 the
            ' quantity, V15 the amount): out JW-9 (rectype 801) of 10 Shirt at 450 to Ram Traders on
            ' DN/1, 4 back on MR/1; in JW-8 (rectype 803) of 6 Shirt at 450 from Shyam and Sons on
            ' MR/1, 2 sent back on DN/1.
            For Each J As Object() In {New Object() {30, 801, "DN/1", 1, "JW-9", "Ram Traders", 10, 4500}, New Object() {30, 801, "MR/1", 2, "JW-9", "Ram Traders", -4, -1800},
                                       New Object() {31, 803, "MR/1", 1, "JW-8", "Shyam and Sons", 6, 2700}, New Object() {31, 803, "DN/1", 2, "JW-8", "Shyam and Sons", -2, -900}}
                Dim Vch As Object = Co.Code(J(2))
                AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, RecType, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V2, V3, V15, ProcessID) SELECT ?, ?, VchCode, VchType, VchNo, Dated, Dated, ?, ?, 1, ?, ?, ?, ?, ?, ? FROM Tran1 WHERE VchCode = ?",
                    New Object() {J(0), J(1), J(3), J(4), Co.Code("Shirt"), Co.Code(J(5)), Co.Code("Pcs"), J(6), J(7), Co.Code("Stitching"), Vch})
            Next
            ' DN/1 sends its Shirt out for job work and MR/1 receives Shirt in for job work (the material
            ' issue/receipt screens' type, Tran1 MatIssRecType).
            DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 11, Type = 0 WHERE VchCode = " & Co.Code("DN/1"))
            DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 10, Type = 0 WHERE VchCode = " & Co.Code("MR/1"))
            ' The series of production orders (31) and material receipts, which the series screen
            ' ties to their voucher type (V1).
            For Each S As Object() In {New Object() {"Prod. Orders", 31}, New Object() {"Receipts", MATERIAL_RECEIPT}}
                Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = S(0), .PrintName = S(0), .MasterType = MasterConfig.eMasterType.Voucher_Type}, "Admin"))
                AccountingVoucherUDT.RunParamQuery("UPDATE Master1 SET V1 = ? WHERE Code = ?", New Object() {S(1), Co.Config.AfterSaveMasterCode})
            Next
        End If
    End Sub

    ''' <summary>
    ''' A Shirt line (item line 1, Main Store, no bin) of reference RefCode, in voucher VchNo or,
    ''' for a requisition no voucher class here saves, under the code and date of voucher Host.
    ''' </summary>
    Private Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Party As String,
                    ByVal Qty As Double, ByVal Amount As Double, ByVal RefNo As String, Optional ByVal Host As String = Nothing, Optional ByVal Item As String = "Shirt", Optional ByVal Para1 As String = "")
        If Host Is Nothing Then Host = VchNo
        Dim Dated As Object = MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(Host))
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, PostApprovalStatus, Para1, Para2, Para3, Para4, Para5) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, 0, 1, 1, ?, ?, ?, ?, 0, 0, ?, 1, ?, '', '', '', '')",
            New Object() {RefCode, RecType, Method, Co.Code(Host), VchNo, VchType, Co.Code(Party), Co.Code(Item), Co.Code("Main Store"), Dated, Dated, RefNo, Qty, Amount, Para1})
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
        For i As Integer = 0 To Ps.Length - 1
            Dim PT As Type = Ps(i).ParameterType.GetElementType()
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
                Args(i) = New Windows.Forms.Label
            End If
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Type), Args)
        Footer = Args(FooterAt)
        Return List
    End Function

    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function

    ''' <summary>
    ''' Pending order details of SO/1's Shirt line (refcode 1, rectype 3): 20 ordered at 450, S/1
    ''' adjusted 5 and DN/1 2, so 13 stay pending; PO/1's Shirt line (refcode 3, rectype 18) has 20
    ''' ordered, MR/1 received 3 of them; requisition RQ/1 has 6 of 10 pending. Another party's
    ''' order shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingOrderDetailsShowOrderedAdjustedAndPending()
        Dim L = Run("loadSaleOrdersItemWiseOpendet", 0, "Ram Traders", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal("Ref. No.|Date|Due Date|Vch. No.|Type|Particulars|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal({"SO/1|16-06-2024|16-06-2024|S/1||Ram Traders|Pcs||5.00|15.00|450.00|2,250.00",
                      "SO/1|18-06-2024|18-06-2024|DN/1||Ram Traders|Pcs||2.00|13.00|450.00|900.00",
                      "SO/1|20-06-2024|20-06-2024|SO/1||Ram Traders|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        Assert.Equal("|||||||20.00|7.00|||12,150.00", Totals(L))

        L = Run("loadPurcOrderItemWiseDet", 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
        Assert.Equal("Ref. No.|Date|Vch. No.|Type|Particulars|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal("PO/1|18-06-2024|MR/1||Shyam and Sons|Pcs||3.00|17.00|450.00|1,350.00", Row(L, 0))
        Assert.StartsWith("PO/1|20-06-2024|PO/1||Shyam and Sons|Pcs|20.00||", Row(L, 1))

        ' Requisition RQ/1 (refcode 16): 10 Shirt at 450, PO/1 took 4, so 6 stay pending.
        L = Run("loadPendingPurchaseRequisitionDet", 0, "RQ/1", 1, "Shirt", 2, F, 3, T, 4, "Dated", 5, "Main", 6, "Y", 7, "16", 9, "Main Store")
        Assert.Equal({"RQ/1|20-06-2024|RQ/1||Ram Traders|Pcs|10.00|||450.00|4,500.00", "RQ/1|20-06-2024|PO/1||Shyam and Sons|Pcs||4.00|6.00|450.00|1,800.00"}, Rows(L))
        Assert.Equal("||||||10.00|4.00|||6,300.00", Totals(L))

        L = Run("loadSaleOrdersItemWiseOpendet", 0, "Shyam and Sons", 1, "SO/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "Main Store")
        Assert.Equal(12, L.Columns.Count)
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending sale challan details of DN/1's Shirt line (refcode 5): the challan's 2 at 600 and
    ''' S/1's adjustment of 1, in the statement and party-wise (1 pending); a May range shows
    ''' nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingSaleChallanListsTheChallanAndItsAdjustment()
        Dim L = Run("loadSaleChallandet", 0, "Ram Traders", 1, "Y", 2, "Main Store", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Shirt", 8, "Y", 9, "5")
        Assert.Equal("Date|Vch No|VchType|Party Name|Item Details|Material Centre|Challan Qty. |Adj. Qty. |Unit|Price|Amount", Columns(L))
        Assert.Equal({"18-06-2024|DN/1||Ram Traders|Shirt|Main Store|2.00||Pcs|600.00|1,200.00",
                      "16-06-2024|S/1||Ram Traders|Shirt|Main Store||1.00|Pcs|600.00|600.00"}, Rows(L))
        Assert.Equal("||||||2.00|1.00|||1,800.00", Totals(L))

        L = Run("loadSaleChallanPartywisedet", 0, "Ram Traders", 1, "DN/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "5", 9, "8", 10, "Main Store")
        Assert.Equal({"DN/1|16-06-2024|16-06-2024|S/1||Shirt|Pcs||1.00|1.00|600.00|600.00",
                      "DN/1|18-06-2024|18-06-2024|DN/1||Shirt|Pcs|2.00|||600.00|1,200.00"}, Rows(L))

        L = Run("loadSaleChallandet", 0, "Ram Traders", 1, "Y", 2, "Main Store", 3, "--All Series--", 4, "01-05-2024", 5, "31-05-2024", 6, "Name", 7, "Shirt", 8, "Y", 9, "5")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending purchase challan details of MR/1's Shirt line (refcode 7): 3 received at 450, P/1
    ''' adjusted 1, so 2 stay pending, in the statement and item-wise and party-wise; a May range
    ''' shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingPurchaseChallanShowsReceivedAdjustedAndPending()
        Dim L = Run("loadPurcChallandet", 0, "Shyam and Sons", 1, "N", 2, "Shyam and Sons", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Shirt", 8, "Y", 9, "7")
        Assert.Equal({"15-06-2024|P/1||Shyam and Sons|Shirt||1.00|Pcs|450.00|450.00",
                      "18-06-2024|MR/1||Shyam and Sons|Shirt|3.00||Pcs|450.00|1,350.00"}, Rows(L))
        Assert.Equal("|||||3.00|1.00|||1,800.00", Totals(L))

        For Each Proc As String In {"loadPurcChallanItemwisedet", "loadPurcChallanPartywisedet"}
            Dim Name As String = If(Proc = "loadPurcChallanItemwisedet", "Shyam and Sons", "Shirt")
            L = Run(Proc, 0, "Shyam and Sons", 1, "MR/1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "7", 9, "25", 10, "Main Store")
            Assert.Equal({"MR/1|15-06-2024|15-06-2024|P/1||" & Name & "|Pcs||1.00|2.00|450.00|450.00",
                          "MR/1|18-06-2024|18-06-2024|MR/1||" & Name & "|Pcs|3.00|||450.00|1,350.00"}, Rows(L))
            Assert.Equal("|||||||3.00|1.00|||1,800.00", Totals(L))
        Next

        L = Run("loadPurcChallanPartywisedet", 0, "Shyam and Sons", 1, "MR/1", 2, "Shirt", 3, "01-05-2024", 4, "31-05-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "7", 9, "25", 10, "Main Store")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' The returnable material statement of MR/1's Shirt line (refcode 10, rectype 23): 3 received
    ''' for 1,350, 1 adjusted by P/1 for 450. The job work order statements list the order line and
    ''' its adjustment, each row with its own voucher's amount: out DN/1's 2 and MR/1's 1, in MR/1's 3
    ''' (1,350) and P/1's 1 (450). Another item shows nothing.
    ''' </summary>
    <Fact>
    Public Sub AdjustmentStatementsListTheReferenceAndWhatAdjustedIt()
        Dim L = Run("loadMaterialReceiptNoteStatementdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main Store", 4, "10", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y")
        Assert.Equal("Date|Party Name|Adj. By|Qty.|Amount|Adj. Qty|Adj. Amt.|Remarks", Columns(L))
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1/|||1.00|450.00|", "18-06-2024|Shyam and Sons|MR/1/|3.00|1,350.00|||"}, Rows(L))
        Assert.Equal("|||3.00|1,350.00|1.00|450.00|", Totals(L))

        L = Run("loadJobWorkOutStatementOrderdet", 0, "Ram Traders", 1, "Shirt", 2, "12", 3, F, 4, T, 5, "name", 6, "All", 7, "Y", 8, "Dated", 9, "Finished")
        Assert.Equal("Date|Party Name|Vch.No./Type|Main Ord. Qty.|Alt. Ord. Qty.|Sub. Ord. Qty.|Main Adj. Qty.|Alt. Adj. Qty.|Sub. Adj. Qty.|Amount|Remarks", Columns(L))
        Assert.Equal({"18-06-2024|Ram Traders|DN/1/|2.00|0.00|0.00||||1,200.00|", "18-06-2024|Ram Traders|MR/1/||||1.00|0.00|0.00|600.00|"}, Rows(L))
        L = Run("loadJobWorkInStatementOrderdet", 0, "Shyam and Sons", 1, "Shirt", 2, "13", 3, F, 4, T, 5, "name", 6, "All", 7, "Y", 8, "Dated", 9, "Finished")
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1/||||1.00|0.00|0.00|450.00|", "18-06-2024|Shyam and Sons|MR/1/|3.00|0.00|0.00||||1,350.00|"}, Rows(L))
        Assert.Equal("|||3.00|0.00|0.00|1.00|0.00|0.00|1,800.00|", Totals(L))

        L = Run("loadMaterialReceiptNoteStatementdet", 0, "Shyam and Sons", 1, "Trouser", 2, "Main Store", 4, "10", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y")
        Assert.Empty(Rows(L))
    End Sub
    ''' <summary>
    ''' The delivery note statements: DN/1's Shirt line (refcode 20, rectype 6) of 2 at 600, S/1
    ''' adjusting 1 (600); DN/1's Kurta line in Red (refcode 25) of 4 at 500, S/1 adjusting 1
    ''' (500), parameter-wise with its colour; the material receipt statement of MR/1's Red Kurta
    ''' (refcode 26, rectype 23) of 3 at 400, P/1 adjusting 2 (800). The challan's own row has no
    ''' adjustment and takes no amount from the row before. A May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub DeliveryNoteStatementsShowEachAdjustmentInItsColumns()
        Dim L = Run("loadDeliveryNoteStatementdet", 0, "Ram Traders", 1, "Shirt", 2, "", 4, "20", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y")
        Assert.Equal("Date|Party Name|Adj. By|Adj. Qty|Adj. Amt.|Remarks", Columns(L))
        Assert.Equal({"16-06-2024|Ram Traders|S/1/|1.00|600.00|", "18-06-2024|Ram Traders|DN/1/||0.00|"}, Rows(L))
        Assert.Equal("|||1.00|600.00|", Totals(L))

        L = Run("loadDeliveryNoteStatementParadet", 0, "Ram Traders", 1, "Kurta", 2, "", 4, "25", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y")
        Assert.Equal("Date|Party Name|Adj. By|P1(Colour)|Adj. Qty|Adj. Amt.|Remarks", Columns(L))
        Assert.Equal({"16-06-2024|Ram Traders|S/1/|Red|1.00|500.00|", "18-06-2024|Ram Traders|DN/1/|Red||0.00|"}, Rows(L))
        Assert.Equal("||||1.00|500.00|", Totals(L))

        L = Run("loadMaterialReceiptNoteStatementParadet", 0, "Shyam and Sons", 1, "Kurta", 2, "", 4, "26", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y")
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1/|Red|2|800|", "18-06-2024|Shyam and Sons|MR/1/|Red||0|"}, Rows(L))

        L = Run("loadDeliveryNoteStatementParadet", 0, "Ram Traders", 1, "Kurta", 2, "", 4, "25", 5, "01-05-2024", 6, "31-05-2024", 7, "name", 8, "Main", 9, "Y")
        Assert.Empty(Rows(L))
        ' On 16-Jun alone the challan DN/1 (18-Jun) falls outside: S/1's 1 adjusted still loads, with no challan line to price it.
        Assert.Equal({"16-06-2024|Ram Traders|S/1/|Red|1.00|0.00|"}, Rows(Run("loadDeliveryNoteStatementParadet", 0, "Ram Traders", 1, "Kurta", 2, "", 4, "25", 5, "16-06-2024", 6, "16-06-2024", 7, "name", 8, "Main", 9, "Y")))
        Assert.Equal({"16-06-2024|Ram Traders|S/1/|Red|1.00|0.00|0.00|0.00|"}, Rows(Run("loadDeliveryNoteStatementParadet", 0, "Ram Traders", 1, "Kurta", 2, "", 4, "25", 5, "16-06-2024", 6, "16-06-2024", 7, "name", 8, "All", 9, "Y")))
        Assert.Empty(Rows(Run("loadDeliveryNoteStatementParadet", 0, "Ram Traders", 1, "Kurta", 2, "", 4, "25", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y", 10, "Blue")))
        Assert.Empty(Rows(Run("loadMaterialReceiptNoteStatementParadet", 0, "Shyam and Sons", 1, "Kurta", 2, "", 4, "26", 5, F, 6, T, 7, "name", 8, "Main", 9, "Y", 10, "Blue")))
    End Sub

    ''' <summary>
    ''' Parameter-wise pending challans: DN/1's Red Kurta (refcode 22, rectype 8) of 4 at 500, S/1
    ''' adjusting 1, item-wise; MR/1's Red Kurta (refcode 23, rectype 25) of 3 at 400, P/1
    ''' adjusting 2 (1 pending), party-wise; each row with its colour under P1. Blue shows nothing.
    ''' </summary>
    <Fact>
    Public Sub ParameterWisePendingChallansShowTheParameterAndQuantities()
        Dim L = Run("loadSaleChallanItemwiseParadet", 0, "Ram Traders", 1, "DN/1", 2, "Kurta", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "22", 9, "8", 10, "Main Store", 12, "Red")
        Assert.Equal("Ref. No.|Date|Due Date|Vch. No.|Type|Particulars|P1(Colour)|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal({"DN/1|16-06-2024|16-06-2024|S/1||Ram Traders|Red|Pcs||1.00|3.00|500.00|500.00",
                      "DN/1|18-06-2024|18-06-2024|DN/1||Ram Traders|Red|Pcs|4.00|||500.00|2,000.00"}, Rows(L))
        Assert.Equal("||||||||4.00|1.00|||2,500.00", Totals(L))

        L = Run("loadPurcChallanPartywiseParadet", 0, "Shyam and Sons", 1, "MR/1", 2, "Kurta", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "23", 9, "25", 10, "Main Store", 12, "Red")
        Assert.Equal({"MR/1|15-06-2024|15-06-2024|P/1||Kurta|Red|Pcs||2.00|1.00|400.00|800.00",
                      "MR/1|18-06-2024|18-06-2024|MR/1||Kurta|Red|Pcs|3.00|||400.00|1,200.00"}, Rows(L))
        Assert.Equal("||||||||3.00|2.00|||2,000.00", Totals(L))

        L = Run("loadSaleChallanItemwiseParadet", 0, "Ram Traders", 1, "DN/1", 2, "Kurta", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "22", 9, "8", 10, "Main Store", 12, "Blue")
        Assert.Empty(Rows(L))
        L = Run("loadPurcChallanPartywiseParadet", 0, "Shyam and Sons", 1, "MR/1", 2, "Kurta", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "23", 9, "25", 10, "Main Store", 12, "Blue")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending production order PD-1 (refcode 24, rectype 39, voucher type 31) of 10 Shirt for
    ''' Ram Traders, MR/1 receiving 4 against it: 10 ordered, 4 adjusted, 6 pending, each row
    ''' with its series' name. Another party shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingProductionOrderShowsOrderedAdjustedAndPending()
        Dim L = Run("loadPendingIndentReportPrdOrdParadet", 0, "Ram Traders", 1, "Shirt", 2, F, 3, T, 4, "All", 6, "N")
        Assert.Equal("Date|Vch. No.|VchType|Ref. No.|Indent Qty (MU)|Adjust Qty (MU)|Pending Qty (MU)|Indent Qty (AU)|Adjust Qty (AU)|Pending Qty (AU)|Indent Qty (SU)|Adjust Qty (SU)|Pending Qty (SU)", Columns(L))
        Assert.Equal({"18-06-2024|DN/1|Prod. Orders (PO) |PD-1|10.00||10.00|0.00||0.00|0.00||0.00",
                      "18-06-2024|MR/1|Receipts|PD-1||4.00|6.00||0.00|0.00||0.00|0.00"}, Rows(L))
        Assert.Equal("||||10.00|4.00|6.00|0.00|0.00|0.00|0.00|0.00|0.00", Totals(L))

        L = Run("loadPendingIndentReportPrdOrdParadet", 0, "Shyam and Sons", 1, "Shirt", 2, F, 3, T, 4, "All", 6, "N")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending returnable material (RGP, rectype 7) of MR/1's Shirt line (refcode 27): 3 received at
    ''' 450, P/1 adjusting 1, whose price and amount come from the receipt (450 each). A May range
    ''' shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingRgpShowsReceivedAndAdjustedAtTheReceiptPrice()
        Dim L = Run("loadPendingMaterialReceiptNoteRepdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main", 4, "Main Store", 5, F, 6, T, 7, "Y", 8, "27", 9, "Main")
        Assert.Equal("Date|Due Date|Vch. No.|Type|Party Name|Ord. Qty.|Adj. Qty|Price|Amount|Adj. Amount", Columns(L))
        Assert.Equal({"15-06-2024|15-06-2024|P/1||Shyam and Sons||1.00|450.00||450.00", "18-06-2024|18-06-2024|MR/1||Shyam and Sons|3.00||450.00|1,350.00|"}, Rows(L))
        Assert.Equal("|||||3.00|1.00||1,350.00|450.00", Totals(L))

        L = Run("loadPendingMaterialReceiptNoteRepdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Main", 4, "Main Store", 5, "01-05-2024", 6, "31-05-2024", 7, "Y", 8, "27", 9, "Main")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' The job work statements of process Stitching: out JW-9 (refcode 30) 10 Shirt at 450 on DN/1,
    ''' 4 cleared by MR/1, 6 pending, plain and with parameters; in JW-8 (refcode 31) 6 on MR/1,
    ''' 2 cleared by DN/1, 4 pending. A cleared row's amount takes its stored sign, so the amount
    ''' total is the pending value. A May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub JobWorkStatementsShowIssuedClearedAndPending()
        For Each Proc As String In {"loadJobWorkOutStatementdet", "loadJobWorkOutParaStatementdet"}
            ' The plain statement takes the tracking column at 9, the other its parameters at 9 to 13.
            Dim L = Run(Proc, 0, "Ram Traders", 1, "Shirt", 2, "Stitching", 3, F, 4, T, 7, "Y", 8, "30", If(Proc = "loadJobWorkOutStatementdet", 9, 14), "Y")
            Assert.StartsWith("Date|Vch. No./Vch Type|Tracking ID|Party Name|Item|Unit|", Columns(L))
            Dim Tail As String = If(Proc = "loadJobWorkOutStatementdet", "", "|")
            Assert.Equal({"18-06-2024|DN/1 ; ||Ram Traders|Shirt|Pcs|10.00|0.00|||450.00|4,500.00|" & Tail, "18-06-2024|MR/1 ; ||Ram Traders|Shirt|Pcs||4.00|0.00|6.00|-450.00|-1,800.00|" & Tail}, Rows(L))
            Assert.Equal("||||||10.00|4.00|0.00|6.00||2,700.00|" & Tail, Totals(L))
        Next
        Dim R = Run("loadJobWorkInStatementdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Stitching", 3, F, 4, T, 7, "Y", 8, "31", 9, "Y")
        Assert.Equal({"18-06-2024|MR/1 ; ||Shyam and Sons|Shirt|Pcs|6.00||||450.00|2,700.00|", "18-06-2024|DN/1 ; ||Shyam and Sons|Shirt|Pcs||2.00|0.00|4.00|-450.00|-900.00|"}, Rows(R))
        Assert.Equal("||||||6.00|2.00|0.00|4.00||1,800.00|", Totals(R))

        R = Run("loadJobWorkOutStatementdet", 0, "Ram Traders", 1, "Shirt", 2, "Stitching", 3, "01-05-2024", 4, "31-05-2024", 7, "Y", 8, "30", 9, "Y")
        Assert.Empty(Rows(R))
    End Sub

    ''' <summary>
    ''' Job work out and in: DN/1 (a job work issue) sent 2 Shirt at 600 to Ram Traders, MR/1 (a
    ''' job work receipt) took in 3 Shirt at 450 from Shyam and Sons. A May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub JobWorkOutAndInListTheChallanLines()
        Dim L = Run("loadJobworkout", 0, "ONE", 1, "Ram Traders", 2, "Shirt", 3, "--All Series--", 4, F, 5, T, 7, "Y", 8, "Y", 9, "N")
        Assert.Equal("Date|Vch No|Type|Party Name|Item Details|Qty. |Unit|Price|Amount", Columns(L))
        Assert.Equal({"18-06-2024|DN/1||Ram Traders|Shirt|2.00|Pcs|600.00|1,200.00"}, Rows(L))
        Assert.Equal("|||||2.00|||1,200.00", Totals(L))
        L = Run("loadJobworkin", 0, "ONE", 1, "Shyam and Sons", 2, "Shirt", 3, "--All Series--", 4, F, 5, T, 7, "Y", 8, "Y", 9, "N")
        Assert.Equal({"18-06-2024|MR/1||Shyam and Sons|Shirt|3.00|Pcs|450.00|1,350.00"}, Rows(L))

        L = Run("loadJobworkin", 0, "ONE", 1, "Shyam and Sons", 2, "Shirt", 3, "--All Series--", 4, "01-05-2024", 5, "31-05-2024", 7, "Y", 8, "Y", 9, "N")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Job work out and in of item category Ethnic (Kurta alone) with parameters: Kurta's group Kurtas
    ''' keeps its own parameter setting (P1 Colour); DN/7 (19-Jun, a job work issue) sends 2 Red Kurta
    ''' at 500 to Ram Traders, MR/7 (19-Jun, a job work receipt) takes in 3 Red Kurta at 400 from Shyam
    ''' and Sons (each line's party and amount as the voucher screen keeps them). Each list takes the
    ''' group's Colour column: 2 at 500 for 1,000 out, 3 at 400 for 1,200 in.
    ''' </summary>
    <Fact>
    Public Sub JobWorkOutAndInByCategoryTakeTheGroupsParameters()
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = "Ethnic", .PrintName = "Ethnic", .MasterType = MasterConfig.eMasterType.ItemCategory}, "Admin"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code("Kurta") & ", 1, " & Co.Config.AfterSaveMasterCode & ")")
        For Each V As Object() In {New Object() {MATERIAL_ISSUE, "DN/7", "Ram Traders", 2.0, 500.0, 11}, New Object() {MATERIAL_RECEIPT, "MR/7", "Shyam and Sons", 3.0, 400.0, 10}}
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), #6/19/2024#, Co.Code(V(2)), 0, {New Object() {Co.Code("Kurta"), V(3), V(4)}}, Nothing)
            H.GridInfo(0).udtVchItemMCBinRef(0).udtItmParameterRef = {New NewMasterService.udtItmParameterDetails With {.Para1 = "Red", .MainQty = V(3), .V5 = V(3) * V(4), .MasterCode2 = Co.Code(V(2))}}
            Dim Vch As Long = New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
            DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = " & V(5) & ", Type = 0 WHERE VchCode = " & Vch)
        Next
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.ParameterDetails = True
            Dim L = Run("loadJobworkout", 0, "CATEGORY", 2, "Ethnic", 3, "--All Series--", 4, F, 5, T, 7, "Y", 8, "Y", 9, "Y")
            Assert.Equal("Date|Vch No|Type|Party Name|Item Details|P1(Colour)|Qty. |Unit|Price|Amount", Columns(L))
            Assert.Equal({"19-06-2024|DN/7||Ram Traders|Kurta|Red|2.00|Pcs|500.00|1,000.00"}, Rows(L))
            L = Run("loadJobworkin", 0, "CATEGORY", 2, "Ethnic", 3, "--All Series--", 4, F, 5, T, 7, "Y", 8, "Y", 9, "Y")
            Assert.Equal("Date|Vch No|Type|Party Name|Item Details|P1(Colour)|Qty. |Unit|Price|Amount", Columns(L))
            Assert.Equal({"19-06-2024|MR/7||Shyam and Sons|Kurta|Red|3.00|Pcs|400.00|1,200.00"}, Rows(L))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub

    ''' <summary>
    ''' Open order adjustments: PO/1's open line (refcode 3, rectype 21) of 20 Shirt for 9,000 with
    ''' P/1 adjusting 2, and SO/1's (refcode 1, rectype 5) with S/1 adjusting 3; each row's amount
    ''' is its quantity at the order's price (450), with its stored sign. A May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub OpenOrderAdjustmentsPriceEachRowAtTheOrderPrice()
        Dim L = Run("loadOpenPurcOrderdet", 0, "3", 2, F, 3, T, 4, "Main", 5, "Y")
        Assert.Equal("Date|Party Name|Item Name|Adj. By|Adj. Qty|Adj. Amt.|Remarks", Columns(L))
        Assert.Equal({"15-06-2024|Shyam and Sons|Shirt|P/1/|2.00|-900.00|", "20-06-2024|Shyam and Sons|Shirt|PO/1/|-20.00|9,000.00|"}, Rows(L))
        Assert.Equal("||||-18.00|8,100.00|", Totals(L))
        L = Run("loadOpenSalesOrderdet", 0, "1", 2, F, 3, T, 4, "Main", 5, "Y")
        Assert.Equal({"16-06-2024|Ram Traders|Shirt|S/1/|3.00|-1,350.00|", "20-06-2024|Ram Traders|Shirt|SO/1/|-20.00|9,000.00|"}, Rows(L))

        L = Run("loadOpenPurcOrderdet", 0, "3", 2, "01-05-2024", 3, "31-05-2024", 4, "Main", 5, "Y")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending indent IN-1 (refcode 28, rectype 10, voucher type 31) of Main Store for 10 Shirt
    ''' at 450, MR/1 taking 4: 10 indented, 4 adjusted at 450, 6 pending. The indent row shows its
    ''' stored amount, as the pending purchase order report does. A May range shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingIndentShowsOrderedAdjustedAndPending()
        Dim L = Run("loadSaleOrderItemWiseDet", 0, "Main Store", 1, "IN-1", 2, "Shirt", 3, F, 4, T, 5, "Dated", 6, "Main", 7, "Y", 8, "28", 9, "10", 10, "Main Store")
        Assert.Equal("Ref. No.|Date|Vch. No.|Type|Particulars|Units|Ord. Qty|Adj. Qty|Pending Qty|Price|Amount", Columns(L))
        Assert.Equal({"IN-1|18-06-2024|DN/1||Main Store|Pcs|10.00|||450.00|4,500.00", "IN-1|18-06-2024|MR/1||Main Store|Pcs||4.00|6.00|450.00|1,800.00"}, Rows(L))
        Assert.Equal("||||||10.00|4.00|||6,300.00", Totals(L))

        L = Run("loadSaleOrderItemWiseDet", 0, "Main Store", 1, "IN-1", 2, "Shirt", 3, "01-05-2024", 4, "31-05-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "28", 9, "10", 10, "Main Store")
        Assert.Empty(Rows(L))
    End Sub

    ''' <summary>
    ''' Pending challan statements with parameters, for the challan line chosen (filter 9): DN/1's
    ''' Red Kurta (refcode 22) of 4 at 500, S/1 adjusting 1, in the sale challan statement and its
    ''' item-wise form; MR/1's (refcode 23) of 3 at 400, P/1 adjusting 2, in the purchase one. The
    ''' party's Shirt lines stay out. A May range, or Blue, shows nothing.
    ''' </summary>
    <Fact>
    Public Sub ChallanStatementsWithParametersShowTheChosenLine()
        For Each Proc As String In {"loadSaleChallanParadet", "loadSaleChallanItemwisedet"}
            Dim L = Run(Proc, 0, "Ram Traders", 1, "N", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Kurta", 8, "Y", 9, "22")
            Assert.Equal("Date|Vch No|VchType|Party Name|Item Details|P1(Colour)|Challan Qty. |Adj. Qty. |Unit|Price|Amount", Columns(L))
            Assert.Equal({"16-06-2024|S/1||Ram Traders|Kurta|Red||1.00|Pcs|500.00|500.00", "18-06-2024|DN/1||Ram Traders|Kurta|Red|4.00||Pcs|500.00|2,000.00"}, Rows(L))
            Assert.Equal("||||||4.00|1.00|||2,500.00", Totals(L))
        Next
        Dim R = Run("loadPurcChallanParadet", 0, "Shyam and Sons", 1, "N", 2, "Shyam and Sons", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Kurta", 8, "Y", 9, "23")
        Assert.Equal({"15-06-2024|P/1||Shyam and Sons|Kurta|Red||2.00|Pcs|400.00|800.00", "18-06-2024|MR/1||Shyam and Sons|Kurta|Red|3.00||Pcs|400.00|1,200.00"}, Rows(R))

        R = Run("loadPurcChallanParadet", 0, "Shyam and Sons", 1, "N", 2, "Shyam and Sons", 3, "--All Series--", 4, "01-05-2024", 5, "31-05-2024", 6, "Name", 7, "Kurta", 8, "Y", 9, "23")
        Assert.Empty(Rows(R))
        ' Another colour (parameter 1, filter 10) shows nothing.
        Assert.Empty(Rows(Run("loadSaleChallanItemwisedet", 0, "Ram Traders", 1, "N", 2, "Ram Traders", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Kurta", 8, "Y", 9, "22", 10, "Blue")))
        Assert.Empty(Rows(Run("loadPurcChallanParadet", 0, "Shyam and Sons", 1, "N", 2, "Shyam and Sons", 3, "--All Series--", 4, F, 5, T, 6, "Name", 7, "Kurta", 8, "Y", 9, "23", 10, "Blue")))
    End Sub
End Class

''' <summary>
''' On MixReportCompany with PendingOrderAndChallanTests' references and job work types: PO/1's Shirt line
''' (refcode 3, rectype 18), which the order screen saves as 20 for +9,000, shows its order row at
''' +450 and +9,000 with the price column on, like MR/1's 3 adjusted at 450; job work in and out
''' by item group (Shirt's group) list the challans' lines of the group's items.
''' </summary>
Public Class PendingOrderPriceAndJobWorkGroupTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Filler:="", Count:=40, FooterCells:=60)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Call New PendingOrderAndChallanTests(Fixture).Dispose()
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub PendingPurchaseOrderShowsTheOrderAtAPositivePrice()
        Dim L = R.Run("MixReport2", "loadPurcOrderItemWiseDet", 0, "Shyam and Sons", 1, "PO/1", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "3", 9, "18", 10, "Main Store")
        Assert.Equal({"PO/1|18-06-2024|MR/1||Shyam and Sons|Pcs||3.00|17.00|450.00|1,350.00", "PO/1|20-06-2024|PO/1||Shyam and Sons|Pcs|20.00|||450.00|9,000.00"}, Rows(L))
        Assert.Equal("||||||20.00|3.00|||10,350.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub JobWorkByItemGroupListsTheGroupsLines()
        Dim Group As String = CStr(MastersFixture.ReadValue("SELECT g.Name FROM Master1 AS g, Master1 AS i WHERE i.Code = " & Co.Code("Shirt") & " AND g.Code = i.ParentGrp"))
        Dim L = R.Run("MixReport2", "loadJobworkin", 0, "GROUP", 1, Group, 3, "--All Series--", 4, "01-06-2024", 5, "30-06-2024", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal({"18-06-2024|MR/1||Shyam and Sons|Shirt|3.00|Pcs|450.00|1,350.00", "||||Trouser|3.00|Pcs|800.00|2,400.00"}, Rows(L))
        L = R.Run("MixReport2", "loadJobworkout", 0, "GROUP", 1, Group, 3, "--All Series--", 4, "01-06-2024", 5, "30-06-2024", 7, "Y", 8, "Y", 9, "N")
        Assert.Equal({"18-06-2024|DN/1||Ram Traders|Shirt|2.00|Pcs|600.00|1,200.00", "||||Trouser|1.00|Pcs|1,000.00|1,000.00"}, Rows(L))
    End Sub
End Class

''' <summary>
''' The adjustment statements a pending challan row opens, whose tag gives filter 2 "Y" and filter
''' 3 the material centre, in all three units: DN/1's Shirt line (refcode 20) of 2 at 600, S/1
''' adjusting 1 (600); MR/1's (refcode 10, rectype 23) of 3 for 1,350, P/1 adjusting 1 (450). The
''' challan's own row has no adjustment, so its unit cells stay blank.
''' </summary>
Public Class DrilledAdjustmentStatementsKeepTheMcAndShowAllUnits
    Implements IClassFixture(Of MixReportCompany), IDisposable
    ' Puts in PendingOrderAndChallanTests' reference lines and the en-IN culture; Dispose gives the culture back.
    Private ReadOnly References As PendingOrderAndChallanTests

    Public Sub New(ByVal Fixture As MixReportCompany)
        References = New PendingOrderAndChallanTests(Fixture)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        References.Dispose()
    End Sub

    <Fact>
    Public Sub DeliveryNoteAndRgpStatementsOfMainStore()
        Dim R As New ReportRunner("", 40, 60)
        Dim L = R.Run("MixReport2", "loadDeliveryNoteStatementdet", 0, "Ram Traders", 1, "Shirt", 2, "Y", 3, "Main Store", 4, "20", 5, "01-06-2024", 6, "30-06-2024", 7, "name", 8, "All", 9, "Y")
        Assert.Equal({"16-06-2024|Ram Traders|S/1/|1.00|0.00|0.00|600.00|", "18-06-2024|Ram Traders|DN/1/||||0.00|"}, Rows(L))
        L = R.Run("MixReport2", "loadMaterialReceiptNoteStatementdet", 0, "Shyam and Sons", 1, "Shirt", 2, "Y", 3, "Main Store", 4, "10", 5, "01-06-2024", 6, "30-06-2024", 7, "name", 8, "All", 9, "Y")
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1/|||1.00|0.00|0.00|450.00|", "18-06-2024|Shyam and Sons|MR/1/|3.00|1,350.00|||||"}, Rows(L))
        Assert.Equal("|||3.00|1,350.00|1.00|0.00|0.00|450.00|", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class

''' <summary>
''' The job work order out statement for raw material (VchJobDetails rectype 800, V3 the quantity,
''' V15 the amount, rows the job work screens keep): DN/1 orders 10 Shirt for 4,500 to Ram Traders,
''' MR/1 adjusts 4 (1,800) and PO/1 2 (900). Each row shows its own voucher's quantity and amount.
''' </summary>
Public Class JobWorkOutOrderRowsTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner("")

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If CLng(MastersFixture.ReadValue("SELECT COUNT(*) FROM VchJobDetails WHERE RecType = 800")) > 0 Then Return
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        For Each J As Object() In {New Object() {"DN/1", 1, 10, 4500}, New Object() {"MR/1", 2, -4, -1800}, New Object() {"PO/1", 2, -2, -900}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, RecType, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V2, V3, V15) SELECT 40, 800, VchCode, VchType, VchNo, Dated, Dated, ?, 'JW-7', 1, ?, ?, ?, ?, ? FROM Tran1 WHERE VchCode = ?",
                New Object() {J(1), Co.Code("Shirt"), Co.Code("Ram Traders"), Co.Code("Pcs"), J(2), J(3), Co.Code(J(0))})
        Next
    End Sub

    <Fact>
    Public Sub RawMaterialRowsShowTheirOwnQuantityAndAmount()
        Dim L = R.Run("MixReport2", "loadJobWorkOutStatementOrderdet", 0, "Ram Traders", 1, "Shirt", 2, "40", 3, "01-06-2024", 4, "30-06-2024", 5, "name", 6, "Main", 7, "Y", 8, "Dated", 9, "Raw Material")
        Assert.Equal({"18-06-2024|Ram Traders|DN/1/|10.00||4,500.00|", "18-06-2024|Ram Traders|MR/1/||4.00|1,800.00|", "20-06-2024|Ram Traders|PO/1/||2.00|900.00|"}, Rows(L))
        Assert.Equal("|||10.00|6.00|7,200.00|", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class

''' <summary>
''' The pending sale challan party-wise reports, with parameters (MixReport2.loadSaleChallanPartywiseParadet) and without
''' (MixReport2.loadSaleChallanPartywisedet), of a challan reference (refcode 41, rectype 8) with two issue lines of Red
''' Kurta, DN/1's 4 for 2,000 and S/2's 2 for 1,000, and S/1 taking 1 back for 500: each issue
''' row shows its own quantity and amount; the return row shows 1 adjusted, 5 of the 6 pending,
''' at the issue price of 500, so the amounts total 3,500.
''' </summary>
Public Class PendingSaleChallanWithParametersShowsEachLine
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner("", 40, 60)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If CLng(MastersFixture.ReadValue("SELECT COUNT(*) FROM VchItemRef WHERE RefCode = 41")) > 0 Then Return
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        For Each L As Object() In {New Object() {"DN/1", 1, MATERIAL_ISSUE, 4, 2000}, New Object() {"S/2", 1, MATERIAL_ISSUE, 2, 1000}, New Object() {"S/1", 2, SALE, -1, -500}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, PostApprovalStatus, Para1, Para2, Para3, Para4, Para5) SELECT 41, 8, ?, VchCode, VchNo, ?, ?, ?, ?, 0, 1, 1, Dated, Dated, 'DN/1', ?, 0, 0, ?, 1, 'Red', '', '', '', '' FROM Tran1 WHERE VchCode = ?",
                New Object() {L(1), L(2), Co.Code("Ram Traders"), Co.Code("Kurta"), Co.Code("Main Store"), L(3), L(4), Co.Code(L(0))})
        Next
    End Sub

    <Fact>
    Public Sub WithParametersEachRowShowsItsOwnLineAndThePending()
        Dim L = R.Run("MixReport2", "loadSaleChallanPartywiseParadet", 0, "Ram Traders", 1, "DN/1", 2, "Kurta", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "41", 9, "8", 10, "Main Store")
        Assert.Equal({"DN/1|16-06-2024|16-06-2024|S/1||Kurta|Red|Pcs||1.00|5.00|500.00|500.00",
                      "DN/1|18-06-2024|18-06-2024|DN/1||Kurta|Red|Pcs|4.00|||500.00|2,000.00",
                      "DN/1|22-06-2024|22-06-2024|S/2||Kurta|Red|Pcs|2.00|||500.00|1,000.00"}, Rows(L))
        Assert.Equal("||||||||6.00|1.00|||3,500.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub

    <Fact>
    Public Sub WithoutParametersEachIssueRowShowsItsOwnVoucher()
        Dim L = R.Run("MixReport2", "loadSaleChallanPartywisedet", 0, "Ram Traders", 1, "DN/1", 2, "Kurta", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "41", 9, "8", 10, "Main Store")
        Assert.Equal({"DN/1|16-06-2024|16-06-2024|S/1||Kurta|Pcs||1.00|5.00|500.00|500.00",
                      "DN/1|18-06-2024|18-06-2024|DN/1||Kurta|Pcs|4.00|||500.00|2,000.00",
                      "DN/1|22-06-2024|22-06-2024|S/2||Kurta|Pcs|2.00|||500.00|1,000.00"}, Rows(L))
        Assert.Equal("|||||||6.00|1.00|||3,500.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class

''' <summary>
''' Pending indent IN-1 (MixReport2.loadSaleOrderItemWiseDet.vb; refcode 28, rectype 10) of 10 Shirt at 450 after PO/1 of
''' 20-Jun took 2 more besides MR/1's 4: each adjustment row shows its own voucher's quantity,
''' 4 and then 2, and the pending falls from 10 to 6 and then 4, not by both vouchers' 6 twice.
''' In the single units and in every unit alike.
''' </summary>
Public Class PendingIndentAdjustedInTwoVouchersShowsEachVoucher
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner("", 40, 60)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Call New PendingOrderAndChallanTests(Fixture).Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If CLng(MastersFixture.ReadValue("SELECT COUNT(*) FROM VchItemRef WHERE RefCode = 28")) > 2 Then Return
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, PostApprovalStatus, Para1, Para2, Para3, Para4, Para5) SELECT 28, 10, 2, VchCode, VchNo, ?, ?, ?, ?, 0, 1, 1, Dated, Dated, 'IN-1', -2, 0, 0, -900, 1, '', '', '', '', '' FROM Tran1 WHERE VchCode = ?",
            New Object() {PURCHASE_ORDER, Co.Code("Main Store"), Co.Code("Shirt"), Co.Code("Main Store"), Co.Code("PO/1")})
    End Sub

    <Fact>
    Public Sub EachAdjustmentRowShowsItsOwnVoucher()
        Dim L = R.Run("MixReport2", "loadSaleOrderItemWiseDet", 0, "Main Store", 1, "IN-1", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "28", 9, "10", 10, "Main Store")
        Assert.Equal({"IN-1|18-06-2024|DN/1||Main Store|Pcs|10.00|||450.00|4,500.00", "IN-1|18-06-2024|MR/1||Main Store|Pcs||4.00|6.00|450.00|1,800.00", "IN-1|20-06-2024|PO/1||Main Store|Pcs||2.00|4.00|450.00|900.00"}, Rows(L))
        Assert.Equal("||||||10.00|6.00|||7,200.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
        L = R.Run("MixReport2", "loadSaleOrderItemWiseDet", 0, "Main Store", 1, "IN-1", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "ALL", 7, "Y", 8, "28", 9, "10", 10, "Main Store")
        Assert.Equal({"4.00|6.00", "2.00|4.00"}, Rows(L).Skip(1).Select(Function(S) String.Join("|", S.Split("|"c).Skip(7).Take(2))).ToArray())
    End Sub
End Class

''' <summary>
''' Pending production order PD-1 (MixReport2.loadPendingIndentReportPrdOrdParadet.vb; refcode 24, rectype 39) of 10 Shirt in the
''' main unit alone (filter 4): 10 ordered, MR/1's 4 adjusted, 6 pending, with their totals.
''' </summary>
Public Class PendingProductionOrderInOneUnitShowsItsQuantities
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner("", 40, 60)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Call New PendingOrderAndChallanTests(Fixture).Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub MainUnitShowsOrderedAdjustedAndPending()
        Dim L = R.Run("MixReport2", "loadPendingIndentReportPrdOrdParadet", 0, "Ram Traders", 1, "Shirt", 2, "01-06-2024", 3, "30-06-2024", 4, "Main", 6, "N")
        Assert.Equal("Date|Vch. No.|VchType|Ref. No.|Indent Qty|Adjust Qty|Pending Qty", Columns(L))
        Assert.Equal({"18-06-2024|DN/1|Prod. Orders (PO) |PD-1|10.00||10.00", "18-06-2024|MR/1|Receipts|PD-1||4.00|6.00"}, Rows(L))
        Assert.Equal("||||10.00|4.00|6.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class
