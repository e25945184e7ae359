Imports GALRAZO

''' <summary>
''' MixReportCompany plus the job work that the job work screens, which are outside
''' this project, keep: job JW-1 of Ram Traders, 10 Shirt at 450 sent out on DN/1 (18-Jun, due
''' 25-Jun) and 4 back on MR/1 (20-Jun); job JW-2 of Shyam and Sons, 8 Trouser at 800 received on
''' ST/1 (19-Jun) and 3 sent back on SJ/1 (21-Jun). Each is kept as the reports read it: the job
''' lines (VchJobDetails) and the finished goods track (TrackFinishGoods), method 1 the order and
''' method 2 the adjustment with its quantity negative; the vouchers' material issue/receipt type;
''' the challans' and job work orders' lines (VchItemRef); a job of process Stitching (JW-3).
''' </summary>
Public Class PendingJobWorkCompany
    Inherits MixReportCompany

    Public Sub New()
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 4 WHERE VchCode IN (" & Co.Code("DN/1") & ", " & Co.Code("MR/1") & ")")
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 11 WHERE VchCode = " & Co.Code("ST/1"))
        Job("DN/1", 11, #6/18/2024#, #6/25/2024#, 1, "JW-1", "Shirt", "Ram Traders", 1, 3, 10, 4500)
        Job("MR/1", 4, #6/20/2024#, #6/25/2024#, 2, "JW-1", "Shirt", "Ram Traders", 1, 3, -4, -1800)
        Job("ST/1", 4, #6/19/2024#, #6/26/2024#, 1, "JW-2", "Trouser", "Shyam and Sons", 2, 11, 8, 6400)
        Job("SJ/1", 11, #6/21/2024#, #6/26/2024#, 2, "JW-2", "Trouser", "Shyam and Sons", 2, 11, -3, -2400)
        ' Internal challan IC-2 of Shirt from Main Store to Shop (DN/1 10, MR/1 back 4); job charges
        ' challan JC-1 of Shyam and Sons (PR/1, a job work purchase challan, 6 Trouser at 800; P/2 2);
        ' job work for sale JS-1 (SR/1 5 Shirt at 600, S/2 2); the job work orders in JO-1 (rectype 4,
        ' SO/1 15 Shirt L/Blue, S/1 6) and out JO-2 (rectype 20, SO/1 9); job work for sale JS-2
        ' (rectype 12, DN/1 2 Shirt, S/2 1).
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 10 WHERE VchCode = " & Co.Code("PR/1"))
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET MatIssRecType = 2 WHERE VchCode = " & Co.Code("SR/1"))
        For Each R As Object() In {New Object() {8, 3, 1, "DN/1", 11, "Shop", "Shirt", #6/18/2024#, #6/25/2024#, "IC-2", 10, 4500, ""}, New Object() {8, 3, 2, "MR/1", 4, "Shop", "Shirt", #6/20/2024#, #6/25/2024#, "IC-2", -4, -1800, ""},
                                   New Object() {9, 3, 1, "PR/1", 9, "Shyam and Sons", "Trouser", #6/17/2024#, #6/27/2024#, "JC-1", 6, 4800, ""}, New Object() {9, 3, 2, "P/2", 2, "Shyam and Sons", "Trouser", #6/24/2024#, #6/27/2024#, "JC-1", -2, -1600, ""},
                                   New Object() {10, 3, 1, "SR/1", 11, "Ram Traders", "Shirt", #6/17/2024#, #6/27/2024#, "JS-1", 5, 3000, ""}, New Object() {10, 3, 2, "S/2", 9, "Ram Traders", "Shirt", #6/22/2024#, #6/27/2024#, "JS-1", -2, -1200, ""},
                                   New Object() {11, 4, 1, "SO/1", 12, "Ram Traders", "Shirt", #6/20/2024#, #6/30/2024#, "JO-1", 15, 6750, "L"}, New Object() {11, 4, 2, "S/1", 9, "Ram Traders", "Shirt", #6/21/2024#, #6/30/2024#, "JO-1", -6, -2700, "L"},
                                   New Object() {12, 20, 1, "SO/1", 12, "Ram Traders", "Shirt", #6/20/2024#, #6/30/2024#, "JO-2", 9, 4050, "L"},
                                   New Object() {13, 12, 1, "DN/1", 11, "Ram Traders", "Shirt", #6/18/2024#, #6/30/2024#, "JS-2", 2, 1200, ""}, New Object() {13, 12, 2, "S/2", 9, "Ram Traders", "Shirt", #6/22/2024#, #6/30/2024#, "JS-2", -1, -600, ""}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, 1, 1, ?, ?, ?, ?, 0, 0, ?, ?, ?, ?, '', '', '', 1)",
                New Object() {R(0), R(1), R(2), Co.Code(R(3)), R(3), R(4), Co.Code(R(5)), Co.Code(R(6)), Co.Code("Main Store"), R(7), R(8), R(9), R(10), R(11), R(11), R(12), If(R(12) = "", "", "Blue")})
        Next
        ' Garments' parameters (Size, Colour), which the item group screen keeps.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (?, 2, 'Size', 'Colour')", New Object() {Co.Code("Garments")})
        ' Job JW-3 of process Stitching: 12 Shirt delivered on MR/1, 5 cleared on DN/1 with 1 wasted.
        If Not Co.Code.ContainsKey("Stitching") Then
            Dim Process As New MasterConfig.udtMasterGeneral
            Process.Name = "Stitching" : Process.PrintName = Process.Name : Process.MasterType = MasterConfig.eMasterType.ProcessMaster
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Process, "Admin"))
            Co.Code("Stitching") = Co.Config.AfterSaveMasterCode
        End If
        For Each J As Object() In {New Object() {"MR/1", 4, #6/19/2024#, 1, 12, 5400, 0, ""}, New Object() {"DN/1", 11, #6/22/2024#, 2, -5, 2250, 1, "one torn"}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, ProcessID, MasterCode1, MasterCode2, V2, V3, V15, V17, Remarks, RecType) VALUES (5, ?, ?, ?, ?, #6/29/2024#, ?, 'JW-3', 1, ?, ?, ?, ?, ?, ?, ?, ?, 803)",
                New Object() {Co.Code(J(0)), J(1), J(0), J(2), J(3), Co.Code("Stitching"), Co.Code("Shirt"), Co.Code("Ram Traders"), Co.Code("Pcs"), J(4), J(5), J(6), J(7)})
        Next
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 1, 10, 4500}, New Object() {"MR/1", 4, #6/20/2024#, 2, -4, -1800}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, RecType, vchtype, PartyCode, ItemCode, v1, v2, v3, v10, v11, RefCode, MCCode) VALUES (1, ?, 'JW-1', ?, ?, ?, 3, ?, ?, ?, ?, 0, 0, ?, ?, 1, ?)",
                New Object() {Co.Code(T(0)), T(3), #6/25/2024#, T(2), T(1), Co.Code("Ram Traders"), Co.Code("Shirt"), T(4), T(5), T(5), Co.Code("Main Store")})
        Next
    End Sub

    Private Sub Job(ByVal VchNo As String, ByVal VchType As Integer, ByVal Dated As Date, ByVal Due As Date, ByVal Method As Integer, ByVal JobID As String, ByVal Item As String, ByVal Party As String,
                    ByVal RefCode As Integer, ByVal RecType As Integer, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V3, V6, V8, V11, V13, V15, V17, V18, RecType) VALUES (?, ?, ?, ?, ?, ?, ?, ?, 1, ?, ?, ?, 0, 0, 0, 0, ?, 0, 0, ?)",
            New Object() {RefCode, Co.Code(VchNo), VchType, VchNo, Dated, Due, Method, JobID, Co.Code(Item), Co.Code(Party), Qty, Amount, RecType})
    End Sub
End Class

''' <summary>
''' The pending job work and finished goods reports of MixReport2,
''' run as a report window runs them. Dates show as the program's users see them (en-IN).
''' </summary>
Public Class PendingJobWorkAndFinishedGoodsTests
    Implements IClassFixture(Of PendingJobWorkCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Footer() As String

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs MixReport2's report Proc over June 2024 on voucher dates as a report window does, the
    ''' filters given by index (the others ""), and gives its rows' cells joined by "|".
    ''' </summary>
    Private Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As String()
        Dim Type As Type = GetType(MixReport2)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("", 40).ToArray())
        RF(3) = "01-06-2024" : RF(4) = "30-06-2024" : RF(5) = "Dated"
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
        Dim L As Windows.Forms.Label() = Enumerable.Range(0, 9).Select(Function(i) New Windows.Forms.Label).ToArray()
        Footer = New String(59) {}
        AppGlobals.reportAbort = False
        Type.GetMethod(Proc).Invoke(Activator.CreateInstance(Type), New Object() {L(0), New Windows.Forms.ProgressBar, List, RF, Footer,
            L(1), L(2), L(3), L(4), L(5), L(6), L(7), L(8), New String() {}, New Windows.Forms.CheckBox, False})
        Return Enumerable.Range(0, List.Items.Count).Select(Function(r) String.Join("|", List.Items(r).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))).ToArray()
    End Function

    ''' <summary>
    ''' JW-1: 10 Shirt out at 450, 4 back, so 6 pending (2,700). Item-wise and party-wise, with
    ''' parameters, in one unit and in all units; another job shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingJobWorkOutShowsSentReturnedAndPending()
        Dim F As Object() = {0, "Ram Traders", 1, "JW-1", 2, "Shirt", 6, "Main", 7, "Y", 8, "1", 9, "3"}
        Dim Sent As String = "JW-1|18-06-2024|25-06-2024|DN/1||{0}|Pcs|10.00|||450.00|4,500.00"
        Dim Back As String = "JW-1|20-06-2024|25-06-2024|MR/1||{0}|Pcs||4.00|6.00|450.00|2,700.00"
        For Each P As String In {"loadPendingJobWorkOutItemwisedet", "loadPendingJobWorkOutItemwiseParadet"}
            Assert.Equal({String.Format(Sent, "Ram Traders"), String.Format(Back, "Ram Traders")}, Run(P, F))
        Next
        For Each P As String In {"loadPendingJobWorkOutPartywisedet", "loadPendingJobWorkOutPartywiseParadet"}
            Assert.Equal({String.Format(Sent, "Shirt"), String.Format(Back, "Shirt")}, Run(P, F))
        Next
        Assert.Equal("10.00|4.00", String.Join("|", Footer.Skip(7).Take(2)))
        Dim All() As String = Run("loadPendingJobWorkOutPartywiseParadet", F.Concat({6, "All"}).ToArray())
        Assert.Equal("JW-1|20-06-2024|25-06-2024|MR/1||Shirt|Pcs||4.00|6.00|450.00|Box||0.00|0.00|0.00|Box||0.00|0.00|0.00|2,700.00", All(1))
        Assert.Empty(Run("loadPendingJobWorkOutItemwisedet", F.Concat({1, "JW-9"}).ToArray()))
    End Sub

    ''' <summary>JW-2: 8 Trouser in at 800, 3 sent back, so 5 pending (4,000), item-wise and party-wise, in one unit and in all.</summary>
    <Fact>
    Public Sub PendingJobWorkInShowsReceivedReturnedAndPending()
        Dim F As Object() = {0, "Shyam and Sons", 1, "JW-2", 2, "Trouser", 6, "Main", 7, "Y", 8, "2", 9, "11"}
        Assert.Equal({"JW-2|19-06-2024|26-06-2024|ST/1||Shyam and Sons|Pcs|8.00|||800.00|6,400.00",
                      "JW-2|21-06-2024|26-06-2024|SJ/1||Shyam and Sons|Pcs||3.00|5.00|800.00|4,000.00"}, Run("loadPendingJobWorkInItemwisedet", F))
        Assert.Equal("JW-2|21-06-2024|26-06-2024|SJ/1||Shyam and Sons|Pcs||3.00|5.00|800.00|Box||0.00|0.00|0.00|Box||0.00|0.00|0.00|4,000.00",
                     Run("loadPendingJobWorkInItemwisedet", F.Concat({6, "All"}).ToArray())(1))
        Assert.Equal("JW-2|21-06-2024|26-06-2024|SJ/1||Shyam and Sons|Pcs||3.00|5.00|800.00|4,000.00", Run("loadPendingJobWorkInItemwiseParadet", F)(1))
        Assert.Equal({"JW-2|19-06-2024|26-06-2024|ST/1||Trouser|Pcs|8.00|||800.00|6,400.00", "JW-2|21-06-2024|26-06-2024|SJ/1||Trouser|Pcs||3.00|5.00|800.00|4,000.00"},
                     Run("loadPendingJobWorkInPartywisedet", F))
        Assert.EndsWith("|Pcs||3.00|5.00|800.00|Box||0.00|0.00|0.00|Box||0.00|0.00|0.00|4,000.00", Run("loadPendingJobWorkInPartywisedet", F.Concat({6, "All"}).ToArray())(1))
    End Sub

    ''' <summary>
    ''' The finished goods of JW-1: 10 Shirt out, 4 back, 6 pending, item-wise and party-wise, with
    ''' and without parameters; another party shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingFinishedGoodsShowOrderedAdjustedAndPending()
        Dim F As Object() = {0, "Ram Traders", 1, "JW-1", 2, "Shirt", 6, "Main"}
        For Each P As String In {"loadPendingfinishgoodsoutItemwisedet", "loadPendingfinishgoodsoutItemwiseParadet", "loadPendingfinishgoodsItemwisedet", "loadPendingfinishgoodsItemwiseParadet"}
            Dim Rows() As String = Run(P, F.Concat({7, "3"}).ToArray())
            Assert.Equal(2, Rows.Length)
            Assert.EndsWith("|Pcs||4.00|6.00", Rows(1))
        Next
        For Each P As String In {"loadPendingfinishgoodsOutPartywisedet", "loadPendingfinishgoodsOutPartywiseParadet", "loadPendingfinishgoodsPartywisedet", "loadPendingfinishgoodsPartywiseParadet"}
            Assert.Equal({"JW-1|18-06-2024|25-06-2024||Shirt|Pcs|10.00|||450.00|4,500.00",
                          "JW-1|20-06-2024|25-06-2024||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Run(P, F.Concat({7, "Y", 8, "3"}).ToArray()))
        Next
        Assert.Empty(Run("loadPendingfinishgoodsOutPartywisedet", F.Concat({0, "Shyam and Sons", 7, "Y", 8, "3"}).ToArray()))
    End Sub

    ''' <summary>
    ''' IC-2: 10 Shirt to Shop at 450, 4 back, 6 pending; JC-1: 6 Trouser at 800, 2 adjusted, 4
    ''' pending (3,200); JS-1: 5 Shirt at 600, 2 adjusted, 3 pending. A reference no voucher holds
    ''' shows nothing.
    ''' </summary>
    <Fact>
    Public Sub PendingChallansShowOrderedAdjustedAndPending()
        Dim F As Object() = {0, "Shop", 1, "IC-2", 2, "Shirt", 6, "Main", 7, "Y", 8, "8", 9, "3"}
        For Each P As String In {"loadPendingInternalChallanItemwisedet", "loadPendingInternalChallanItemwiseParadet"}
            Assert.Equal({"IC-2|18-06-2024|25-06-2024|DN/1||Shop|Pcs|10.00|||450.00|4,500.00",
                          "IC-2|20-06-2024|25-06-2024|MR/1||Shop|Pcs||4.00|6.00|450.00|2,700.00"}, Run(P, F))
        Next
        For Each P As String In {"loadPendingInternalChallanMCwisedet", "loadPendingInternalChallanMCwiseParadet"}
            Assert.Equal("IC-2|20-06-2024|25-06-2024|MR/1||Shop|||4.00|6.00|450.00|||0.00|0.00|0.00|||0.00|0.00|0.00|2,700.00", Run(P, F.Concat({6, "All"}).ToArray())(1))
        Next
        Assert.Equal({"JC-1|17-06-2024|27-06-2024|PR/1||Shyam and Sons|Pcs|6.00|||800.00|4,800.00",
                      "JC-1|24-06-2024|27-06-2024|P/2||Shyam and Sons|Pcs||2.00|4.00|800.00|3,200.00"},
                     Run("loadPendingJobChargesChallansdet", 0, "Shyam and Sons", 1, "JC-1", 2, "Trouser", 6, "Main", 7, "Y", 8, "9", 9, "3"))
        Assert.Equal("JC-1|24-06-2024|27-06-2024|P/2||Shyam and Sons|Pcs||2.00|4.00|800.00|3,200.00",
                     Run("loadPendingJobChargesChallansParadet", 0, "Shyam and Sons", 1, "JC-1", 2, "Trouser", 6, "Main", 7, "Y", 8, "9", 9, "3")(1))
        Assert.Equal({"JS-1|17-06-2024|27-06-2024|SR/1||Ram Traders|Pcs|5.00|||600.00|3,000.00",
                      "JS-1|22-06-2024|27-06-2024|S/2||Ram Traders|Pcs||2.00|3.00|600.00|1,800.00"},
                     Run("loadPendingJobChargesChallansSaleParadet", 0, "Ram Traders", 1, "JS-1", 2, "Shirt", 6, "Main", 7, "Y", 8, "10", 9, "3"))
        Assert.Empty(Run("loadPendingInternalChallanItemwisedet", F.Concat({1, "IC-9"}).ToArray()))
    End Sub

    ''' <summary>
    ''' The statements: JW-3 (12 delivered, 5 cleared, 1 wasted, 6 pending); the job work orders in
    ''' JO-1 (15 ordered, 6 adjusted) and out JO-2 with Garments' parameters; job work for sale JS-2
    ''' (DN/1 2 Shirt adjusted by S/2 1), for all parties, a group and one party with none.
    ''' </summary>
    <Fact>
    Public Sub JobWorkStatementsShowEachVoucherAndItsAdjustments()
        Assert.Equal({"19-06-2024|MR/1 ; |Ram Traders|Shirt|Pcs|12.00||||450.00|5,400.00|",
                      "22-06-2024|DN/1 ; |Ram Traders|Shirt|Pcs||5.00|1.00|6.00|450.00|2,250.00|one torn"},
                     Run("loadJobWorkInParaStatementdet", 0, "Ram Traders", 1, "Shirt", 2, "Stitching", 7, "Y", 8, "5"))
        Dim F As Object() = {0, "Ram Traders", 1, "Shirt", 5, "Name", 6, "Main", 7, "Y", 8, "L", 9, "Blue", 13, "Dated", 14, "Finished"}
        Assert.Equal({"20-06-2024|Ram Traders|SO/1/|L|Blue|15.00||6,750.00|", "21-06-2024|Ram Traders|S/1/|L|Blue||6.00|2,700.00|"},
                     Run("loadJobWorkInParaStatementOrderdet", F.Concat({2, "11"}).ToArray()))
        ' From 21-Jun the order SO/1 (20-Jun) falls outside: S/1's 6 adjusted still loads, with no order to price it.
        Assert.Equal({"21-06-2024|Ram Traders|S/1/|L|Blue||6.00|0.00|"}, Run("loadJobWorkInParaStatementOrderdet", F.Concat({2, "11", 3, "21-06-2024"}).ToArray()))
        Assert.Equal({"21-06-2024|Ram Traders|S/1/|L|Blue||||6.00|0.00|0.00|0.00|"}, Run("loadJobWorkInParaStatementOrderdet", F.Concat({2, "11", 3, "21-06-2024", 6, "All"}).ToArray()))
        Assert.Equal({"20-06-2024|Ram Traders|SO/1/|L|Blue|9.00||4,050.00|"}, Run("loadJobWorkOutParaStatementOrderdet", F.Concat({2, "12"}).ToArray()))
        ' S/1 (21-Jun) adjusting 3 of JO-2 as well: over June at 4,050 / 9 = 450 each (1,350); from
        ' 21-Jun, with the order SO/1 outside, it still loads, with no order to price it.
        DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) " &
            "SELECT 12, 20, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, 'JO-2', -3, AltQty, SubQty, -1350, -1350, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus FROM VchItemRef WHERE RefCode = 11 AND Method = 2")
        Try
            Assert.Equal({"20-06-2024|Ram Traders|SO/1/|L|Blue|9.00||4,050.00|", "21-06-2024|Ram Traders|S/1/|L|Blue||3.00|1,350.00|"}, Run("loadJobWorkOutParaStatementOrderdet", F.Concat({2, "12"}).ToArray()))
            Assert.Equal({"21-06-2024|Ram Traders|S/1/|L|Blue||3.00|0.00|"}, Run("loadJobWorkOutParaStatementOrderdet", F.Concat({2, "12", 3, "21-06-2024"}).ToArray()))
            Assert.Equal({"21-06-2024|Ram Traders|S/1/|L|Blue||||3.00|0.00|0.00|0.00|"}, Run("loadJobWorkOutParaStatementOrderdet", F.Concat({2, "12", 3, "21-06-2024", 6, "All"}).ToArray()))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM VchItemRef WHERE RefCode = 12 AND Method = 2")
        End Try
        For Each Parties As Object() In {New Object() {0, "ALL"}, New Object() {0, "GROUP", 1, "Local Debtors"}}
            Assert.Equal({"DN/1|18-06-2024||Shirt|2.00|S/2|22-06-2024||Shirt|1.00"}, Run("loadJobChargesChallansSaleSStatement", Parties))
        Next
        Assert.Empty(Run("loadJobChargesChallansSaleSStatement", 0, "ONE", 2, "Shyam and Sons"))
    End Sub
End Class

''' <summary>
''' Pending job charges challan JC-1 in all units (filter 6 "All"): the columns are those of all
''' units, and the rows fill them, PR/1's 6 Trouser at 800 and P/2 adjusting 2, 4 pending (3,200).
''' </summary>
Public Class PendingJobChargesChallansInAllUnits
    Implements IClassFixture(Of PendingJobWorkCompany)

    <Fact>
    Public Sub ColumnsAndRowsAreThoseOfAllUnits()
        Dim L = New ReportRunner("", 40).Run("MixReport2", "loadPendingJobChargesChallansdet", 0, "Shyam and Sons", 1, "JC-1", 2, "Trouser", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "All", 7, "Y", 8, "9", 9, "3")
        Assert.Equal(22, L.Columns.Count)
        Assert.Equal("JC-1|24-06-2024|27-06-2024|P/2||Shyam and Sons|Pcs||2.00|4.00|800.00|Box||0.00|0.00|0.00|Box||0.00|0.00|0.00|3,200.00", Row(L, 1))
    End Sub
End Class

''' <summary>
''' The pending internal challan and job work out reports on a second order and on an order
''' outside the range: each order row shows its own voucher; the adjustment row still loads.
''' </summary>
Public Class PendingReportsShowEachOrderAndLoadWithoutIt
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly R As New ReportRunner("", 40, 60)

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
        R.Defaults("LableHading") = New Windows.Forms.Label
    End Sub

    Private Function Run(ByVal Proc As String, ByVal From As String, ByVal ParamArray Filters() As Object) As String()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            Return Rows(R.Run("MixReport2", Proc, New Object() {3, From, 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y"}.Concat(Filters).ToArray()))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Function

    ''' <summary>
    ''' Challan IC-5 (refcode 14): 10 Shirt at 450 on DN/1 and 5 at 400 on MR/1, each row its own
    ''' figures (15 ordered, not 30).
    ''' </summary>
    <Fact>
    Public Sub EachOrderRowShowsItsOwnVoucher()
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 10, 4500}, New Object() {"MR/1", 4, #6/20/2024#, 5, 2000}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) VALUES (14, 3, 1, ?, ?, ?, ?, ?, ?, 1, 1, ?, #6/25/2024#, 'IC-5', ?, 0, 0, ?, ?, '', '', '', '', '', 1)",
                New Object() {Co.Code(T(0)), T(0), T(1), Co.Code("Shop"), Co.Code("Shirt"), Co.Code("Main Store"), T(2), T(3), T(4), T(4)})
        Next
        Assert.Equal({"IC-5|18-06-2024|25-06-2024|DN/1||Shop|Pcs|10.00|||450.00|4,500.00", "IC-5|20-06-2024|25-06-2024|MR/1||Shop|Pcs|5.00|||400.00|2,000.00"},
                     Run("loadPendingInternalChallanItemwisedet", "01-06-2024", 0, "Shop", 1, "IC-5", 2, "Shirt", 8, "14", 9, "3"))
        Assert.Equal("15.00", R.Footer(7))
    End Sub

    ''' <summary>
    ''' From 20-Jun the orders of 18-Jun (DN/1) fall outside: the adjustment MR/1 of 4 still loads,
    ''' with prices on, as 4 adjusted and 4 pending over (shown as a magnitude).
    ''' </summary>
    <Fact>
    Public Sub AdjustmentLoadsWithItsOrderOutsideTheRange()
        Assert.Equal("IC-2|20-06-2024|25-06-2024|MR/1||Shop|Pcs||4.00|4.00|0.00|0.00",
                     Assert.Single(Run("loadPendingInternalChallanItemwisedet", "20-06-2024", 0, "Shop", 1, "IC-2", 2, "Shirt", 8, "8", 9, "3")))
        Assert.Equal("JW-1|20-06-2024|25-06-2024|MR/1||Ram Traders|Pcs||4.00|4.00||",
                     Assert.Single(Run("loadPendingJobWorkOutItemwisedet", "20-06-2024", 0, "Ram Traders", 1, "JW-1", 2, "Shirt", 8, "1", 9, "3")))
    End Sub
End Class

''' <summary>
''' Pending job charges challans with parameters (MixReport2.loadPendingJobChargesChallansParadet) and for sale (MixReport2.loadPendingJobChargesChallansSaleParadet): 6
''' Trouser at 800 ordered on JC-5 and 10 Shirt of another party on JC-6 under the same refcode;
''' adjustments of 8 and then 1 leave 2 and then 3 over, still priced at 800.
''' </summary>
Public Class PendingJobChargesChallansKeepTheirOwnOrderAndSign
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub PendingRunsFromTheItemsOrderAndKeepsItsSign()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            For Each P As Object() In {New Object() {"loadPendingJobChargesChallansParadet", 15, "PR/1"}, New Object() {"loadPendingJobChargesChallansSaleParadet", 16, "SR/1"}}
                For Each T As Object() In {New Object() {1, P(2), "Shyam and Sons", "Trouser", #6/17/2024#, "JC-5", 6, 4800}, New Object() {1, P(2), "Ram Traders", "Shirt", #6/17/2024#, "JC-6", 10, 3000},
                                           New Object() {2, "P/2", "Shyam and Sons", "Trouser", #6/24/2024#, "JC-5", -8, -6400}, New Object() {2, "S/2", "Shyam and Sons", "Trouser", #6/25/2024#, "JC-5", -1, -800}}
                    AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) VALUES (?, 3, ?, ?, ?, 9, ?, ?, ?, 1, 1, ?, #6/27/2024#, ?, ?, 0, 0, ?, ?, '', '', '', '', '', 1)",
                        New Object() {P(1), T(0), Co.Code(T(1)), T(1), Co.Code(T(2)), Co.Code(T(3)), Co.Code("Main Store"), T(4), T(5), T(6), T(7), T(7)})
                Next
                Dim L = New ReportRunner("", 40).Run("MixReport2", P(0), 0, "Shyam and Sons", 1, "JC-5", 2, "Trouser", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, CStr(P(1)), 9, "3")
                Assert.Equal({"JC-5|24-06-2024|27-06-2024|P/2||Shyam and Sons|Pcs||8.00|2.00|800.00|-1,600.00",
                              "JC-5|25-06-2024|27-06-2024|S/2||Shyam and Sons|Pcs||1.00|3.00|800.00|-2,400.00"}, Rows(L).Skip(1).ToArray())
            Next
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class

''' <summary>
''' Challan IC-7 (refcode 15): 5 Shirt to Shop at 450, 7 back on MR/1 (2 over) and 1 more on S/2,
''' so 3 over on S/2's row, not 1: the running pending keeps its sign from row to row.
''' </summary>
Public Class PendingChallansCarryANegativePendingBalance
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub LaterRowsContinueFromTheSignedBalance()
        For Each T As Object() In {New Object() {1, "DN/1", 11, #6/18/2024#, 5}, New Object() {2, "MR/1", 4, #6/20/2024#, -7}, New Object() {2, "S/2", 9, #6/22/2024#, -1}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) VALUES (15, 3, ?, ?, ?, ?, ?, ?, ?, 1, 1, ?, #6/25/2024#, 'IC-7', ?, 0, 0, ?, ?, '', '', '', '', '', 1)",
                New Object() {T(0), Co.Code(T(1)), T(1), T(2), Co.Code("Shop"), Co.Code("Shirt"), Co.Code("Main Store"), T(3), T(4), T(4) * 450, T(4) * 450})
        Next
        For Each P As String In {"loadPendingInternalChallanItemwiseParadet", "loadPendingInternalChallanMCwisedet", "loadPendingInternalChallanMCwiseParadet"}
            Dim L = New ReportRunner("", 40).Run("MixReport2", P, 0, "Shop", 1, "IC-7", 2, "Shirt", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, "15", 9, "3")
            Assert.Contains("||7.00|2.00|450.00|", Row(L, 1))
            Assert.Contains("||1.00|3.00|450.00|", Row(L, 2))
        Next
    End Sub
End Class

''' <summary>
''' Job JW-8 of Ram Traders: 5 at 450 out on DN/1 (18-Jun), 7 back on MR/1 (20-Jun, 2 over) and 1
''' more on S/2 (22-Jun), as job work out and finished goods of Trouser and as job work in of Shirt,
''' so 3 over on S/2's row, not 1, in each pending report with one unit chosen.
''' </summary>
Public Class PendingJobWorkCarriesANegativePendingBalance
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub LaterRowsContinueFromTheSignedBalance()
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 1, 5}, New Object() {"MR/1", 4, #6/20/2024#, 2, -7}, New Object() {"S/2", 4, #6/22/2024#, 2, -1}}
            For Each R As Object() In {New Object() {1, 3, "Trouser"}, New Object() {2, 11, "Shirt"}}
                AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V3, V6, V8, V11, V13, V15, V17, V18, RecType) VALUES (?, ?, ?, ?, ?, #6/25/2024#, ?, 'JW-8', 1, ?, ?, ?, 0, 0, 0, 0, ?, 0, 0, ?)",
                    New Object() {R(0), Co.Code(T(0)), T(1), T(0), T(2), T(3), Co.Code(R(2)), Co.Code("Ram Traders"), T(4), T(4) * 450, R(1)})
            Next
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, RecType, vchtype, PartyCode, ItemCode, v1, v2, v3, v10, v11, RefCode, MCCode) VALUES (1, ?, 'JW-8', ?, #6/25/2024#, ?, 3, ?, ?, ?, ?, 0, 0, ?, ?, 1, ?)",
                New Object() {Co.Code(T(0)), T(3), T(2), T(1), Co.Code("Ram Traders"), Co.Code("Trouser"), T(4), T(4) * 450, T(4) * 450, Co.Code("Main Store")})
        Next
        For Each P As Object() In {New Object() {"loadPendingJobWorkOutPartywisedet", "Y", "1", "3"}, New Object() {"loadPendingJobWorkOutPartywiseParadet", "Y", "1", "3"},
                                   New Object() {"loadPendingJobWorkInItemwiseParadet", "Y", "2", "11"}, New Object() {"loadPendingJobWorkInPartywisedet", "Y", "2", "11"},
                                   New Object() {"loadPendingfinishgoodsoutItemwiseParadet", "3", "", ""}, New Object() {"loadPendingfinishgoodsItemwiseParadet", "3", "", ""},
                                   New Object() {"loadPendingfinishgoodsOutPartywisedet", "Y", "3", ""}, New Object() {"loadPendingfinishgoodsPartywisedet", "Y", "3", ""},
                                   New Object() {"loadPendingfinishgoodsOutPartywiseParadet", "Y", "3", ""}, New Object() {"loadPendingfinishgoodsPartywiseParadet", "Y", "3", ""}}
            Dim R() As String = Rows(New ReportRunner("", 40).Run("MixReport2", P(0), 0, "Ram Traders", 1, "JW-8", 2, If(P(3) = "11", "Shirt", "Trouser"), 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, P(1), 8, P(2), 9, P(3))).Reverse().ToArray()
            Assert.Contains("||7.00|2.00", R(1))
            Assert.Contains("||1.00|3.00", R(0))
        Next
    End Sub
End Class

''' <summary>
''' The pending finished goods reports (MixReport2's loadPendingfinishgoods… reports,
''' out and in, item-wise and party-wise, with and without parameters) on
''' job JW-7 (rectype 7) of Ram Traders: 10 Shirt ordered on DN/1 and 5 on SR/1, 4 adjusted on S/2.
''' Each order row shows its own voucher (10 and 5, footer 15, not 15 twice and 30); 11 pending.
''' </summary>
Public Class PendingFinishedGoodsShowEachOrderVoucher
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub EachOrderRowShowsItsOwnQuantity()
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 1, 10}, New Object() {"SR/1", 11, #6/19/2024#, 1, 5}, New Object() {"S/2", 9, #6/20/2024#, 2, -4}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, RecType, vchtype, PartyCode, ItemCode, v1, v2, v3, v10, v11, RefCode, MCCode) VALUES (1, ?, 'JW-7', ?, #6/25/2024#, ?, 7, ?, ?, ?, ?, 0, 0, ?, ?, 1, ?)",
                New Object() {Co.Code(T(0)), T(3), T(2), T(1), Co.Code("Ram Traders"), Co.Code("Shirt"), T(4), T(4) * 450, T(4) * 450, Co.Code("Main Store")})
        Next
        For Each P As String In {"loadPendingfinishgoodsoutItemwisedet", "loadPendingfinishgoodsItemwisedet", "loadPendingfinishgoodsoutItemwiseParadet", "loadPendingfinishgoodsItemwiseParadet",
                                 "loadPendingfinishgoodsOutPartywisedet", "loadPendingfinishgoodsPartywisedet", "loadPendingfinishgoodsOutPartywiseParadet", "loadPendingfinishgoodsPartywiseParadet"}
            Dim R As New ReportRunner("", 40, 60)
            Dim L = R.Run("MixReport2", P, New Object() {0, "Ram Traders", 1, "JW-7", 2, "Shirt", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main"}.Concat(If(P.Contains("Partywise"), {7, "Y", 8, "7"}, {7, "7"})).ToArray())
            Assert.Equal({"10.00", "5.00", ""}, Rows(L).Select(Function(S) S.Split("|"c)(6)).ToArray())
            Assert.Contains("|4.00|11.00", Row(L, 2))
            Assert.Equal("15.00", R.Footer(6))
        Next
    End Sub
End Class

''' <summary>
''' The party-wise pending job work reports on another party's job of the same item and refcode:
''' JW-4 of Shyam and Sons, 23 Shirt out on SR/1 (MixReport2.loadPendingJobWorkOutPartywiseParadet), and JW-5 of Ram Traders, 20
''' Trouser in on SR/1 (MixReport2.loadPendingJobWorkInPartywisedet). JW-1 still shows its own 10 sent and 6 pending, not 33 and
''' 29; JW-2 its own 8 received and 5 pending, not 28 and 25.
''' </summary>
Public Class PendingJobWorkPartywiseShowsOnlyItsPartyAndJob
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub OrderedAndPendingAreThoseOfThePartysJob()
        For Each J As Object() In {New Object() {1, 3, "JW-4", "Shirt", "Shyam and Sons", 23, 10350}, New Object() {2, 11, "JW-5", "Trouser", "Ram Traders", 20, 16000}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V3, V6, V8, V11, V13, V15, V17, V18, RecType) VALUES (?, ?, 11, 'SR/1', #6/19/2024#, #6/26/2024#, 1, ?, 1, ?, ?, ?, 0, 0, 0, 0, ?, 0, 0, ?)",
                New Object() {J(0), Co.Code("SR/1"), J(2), Co.Code(J(3)), Co.Code(J(4)), J(5), J(6), J(1)})
        Next
        Dim F As Object() = {3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y"}
        Assert.Equal({"JW-1|18-06-2024|25-06-2024|DN/1||Shirt|Pcs|10.00|||450.00|4,500.00", "JW-1|20-06-2024|25-06-2024|MR/1||Shirt|Pcs||4.00|6.00|450.00|2,700.00"},
                     Rows(New ReportRunner("", 40).Run("MixReport2", "loadPendingJobWorkOutPartywiseParadet", F.Concat({0, "Ram Traders", 1, "JW-1", 2, "Shirt", 8, "1", 9, "3"}).ToArray())))
        Assert.Equal({"JW-2|19-06-2024|26-06-2024|ST/1||Trouser|Pcs|8.00|||800.00|6,400.00", "JW-2|21-06-2024|26-06-2024|SJ/1||Trouser|Pcs||3.00|5.00|800.00|4,000.00"},
                     Rows(New ReportRunner("", 40).Run("MixReport2", "loadPendingJobWorkInPartywisedet", F.Concat({0, "Shyam and Sons", 1, "JW-2", 2, "Trouser", 8, "2", 9, "11"}).ToArray())))
    End Sub
End Class

''' <summary>
''' Job JW-5 of Ram Traders (rectype 6): 10 Shirt at 450 on DN/1, which also holds 3 for job JW-6,
''' and 4 closed on MR/1; Shyam and Sons has 20 on SR/1 under JW-5. In the party-wise pending
''' finished goods reports (MixReport2.loadPendingfinishgoodsOutPartywisedet and
''' loadPendingfinishgoodsPartywisedet) the order row shows JW-5's own 10 (not 13) and the
''' closing row 6 pending (not 29), 2,700.00.
''' </summary>
Public Class PendingFinishedGoodsKeepToTheirPartyAndJob
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub OrderedAndPendingAreThoseOfThePartyAndJob()
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 1, "JW-5", "Ram Traders", 10}, New Object() {"DN/1", 11, #6/18/2024#, 1, "JW-6", "Ram Traders", 3},
                                   New Object() {"SR/1", 11, #6/19/2024#, 1, "JW-5", "Shyam and Sons", 20}, New Object() {"MR/1", 4, #6/20/2024#, 2, "JW-5", "Ram Traders", -4}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, RecType, vchtype, PartyCode, ItemCode, v1, v2, v3, v10, v11, RefCode, MCCode) VALUES (1, ?, ?, ?, #6/25/2024#, ?, 6, ?, ?, ?, ?, 0, 0, ?, ?, 1, ?)",
                New Object() {Co.Code(T(0)), T(4), T(3), T(2), T(1), Co.Code(T(5)), Co.Code("Shirt"), T(6), T(6) * 450, T(6) * 450, Co.Code("Main Store")})
        Next
        For Each P As String In {"loadPendingfinishgoodsOutPartywisedet", "loadPendingfinishgoodsPartywisedet"}
            Dim L = New ReportRunner("", 40).Run("MixReport2", P, 0, "Ram Traders", 1, "JW-5", 2, "Shirt", 3, "2024-06-01", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, "6")
            Assert.Equal({"JW-5|18-06-2024|25-06-2024||Shirt|Pcs|10.00|||450.00|4,500.00", "JW-5|20-06-2024|25-06-2024||Shirt|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
        Next
    End Sub
End Class

''' <summary>
''' From 20-Jun the order of JW-1 (DN/1, 18-Jun) falls outside: the party-wise pending job work
''' out and finished goods reports (MixReport2.loadPendingJobWorkOutPartywisedet,
''' loadPendingfinishgoodsOutPartywisedet and loadPendingfinishgoodsPartywisedet) still load MR/1's 4 with prices on,
''' 4 pending over, price and amount left blank.
''' </summary>
Public Class PendingPartywiseReportsLoadWithTheOrderOutsideTheRange
    Implements IClassFixture(Of PendingJobWorkCompany)

    <Fact>
    Public Sub ClosingRowLoadsWithoutItsOrder()
        For Each P As Object() In {New Object() {"loadPendingJobWorkOutPartywisedet", "1", "3", "MR/1|"}, New Object() {"loadPendingfinishgoodsOutPartywisedet", "3", "", ""}, New Object() {"loadPendingfinishgoodsPartywisedet", "3", "", ""}}
            Dim L = New ReportRunner("", 40).Run("MixReport2", P(0), 0, "Ram Traders", 1, "JW-1", 2, "Shirt", 3, "2024-06-20", 4, "2024-06-30", 5, "Dated", 6, "Main", 7, "Y", 8, P(1), 9, P(2))
            Assert.Equal({"JW-1|20-06-2024|25-06-2024|" & P(3) & "|Shirt|Pcs||4.00|4.00||"}, Rows(L))
        Next
    End Sub
End Class

''' <summary>
''' Job JW-10 of Ram Traders, Shirt of size L and XL: 10 L out on DN/1 (18-Jun), 6 XL on MR/1
''' (19-Jun), 4 L back on S/2 (22-Jun). Job work out with parameters (MixReport2.loadPendingJobWorkOutItemwiseParadet) for size L
''' shows DN/1 and S/2 only (6 pending), not XL's MR/1.
''' </summary>
Public Class PendingJobWorkOutKeepsItsParameters
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub OnlyRowsOfTheChosenParameterShow()
        For Each T As Object() In {New Object() {"DN/1", 11, #6/18/2024#, 1, 10, "L"}, New Object() {"MR/1", 4, #6/19/2024#, 1, 6, "XL"}, New Object() {"S/2", 9, #6/22/2024#, 2, -4, "L"}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, Method, JobID, SrNo, MasterCode1, MasterCode2, V3, V6, V8, V11, V13, V15, V17, V18, RecType, Para1, Para2, Para3, Para4, Para5) VALUES (1, ?, ?, ?, ?, #6/25/2024#, ?, 'JW-10', 1, ?, ?, ?, 0, 0, 0, 0, ?, 0, 0, 3, ?, '', '', '', '')",
                New Object() {Co.Code(T(0)), T(1), T(0), T(2), T(3), Co.Code("Shirt"), Co.Code("Ram Traders"), T(4), T(4) * 450, T(5)})
        Next
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            Dim L = New ReportRunner("", 40).Run("MixReport2", "loadPendingJobWorkOutItemwiseParadet", 0, "Ram Traders", 1, "JW-10", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "1", 9, "3", 10, "L")
            Assert.Equal({"JW-10|18-06-2024|25-06-2024|DN/1||Ram Traders|Pcs|10.00|||450.00|4,500.00",
                          "JW-10|22-06-2024|25-06-2024|S/2||Ram Traders|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class

''' <summary>
''' Challan IC-8 (refcode 17) of Shirt to Shop: 10 at 450 of size L on DN/1, 5 of size M on MR/1,
''' 4 of size L back on S/2. With size L chosen (MixReport2.loadPendingInternalChallanItemwiseParadet) only the L rows show: 10 ordered,
''' 4 adjusted, 6 pending (2,700), not MR/1's M as well.
''' </summary>
Public Class PendingChallansWithParametersKeepToTheChosenOnes
    Implements IClassFixture(Of PendingJobWorkCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As PendingJobWorkCompany)
        Co = Fixture.Co
    End Sub

    <Fact>
    Public Sub OnlyTheChosenParametersRowsShow()
        For Each T As Object() In {New Object() {1, "DN/1", 11, #6/18/2024#, 10, "L"}, New Object() {1, "MR/1", 4, #6/19/2024#, 5, "M"}, New Object() {2, "S/2", 9, #6/20/2024#, -4, "L"}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty, Amount, MarkupPrice, Para1, Para2, Para3, Para4, Para5, PostApprovalStatus) VALUES (17, 3, ?, ?, ?, ?, ?, ?, ?, 1, 1, ?, #6/25/2024#, 'IC-8', ?, 0, 0, ?, ?, ?, 'Blue', '', '', '', 1)",
                New Object() {T(0), Co.Code(T(1)), T(1), T(2), Co.Code("Shop"), Co.Code("Shirt"), Co.Code("Main Store"), T(3), T(4), T(4) * 450, T(4) * 450, T(5)})
        Next
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            Dim L = New ReportRunner("", 40).Run("MixReport2", "loadPendingInternalChallanItemwiseParadet", 0, "Shop", 1, "IC-8", 2, "Shirt", 3, "01-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "17", 9, "3", 10, "L")
            Assert.Equal({"IC-8|18-06-2024|25-06-2024|DN/1||Shop|Pcs|10.00|||450.00|4,500.00",
                          "IC-8|20-06-2024|25-06-2024|S/2||Shop|Pcs||4.00|6.00|450.00|2,700.00"}, Rows(L))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class

''' <summary>
''' Job work for sale JS-1 (MixReport2.loadPendingJobChargesChallansSaledet) from 20-Jun: its order SR/1 of 17-Jun falls outside, so
''' the ordered total is null; S/2's adjustment of 2 still loads, 2 pending over, with no price.
''' </summary>
Public Class PendingJobChargesChallansForSaleLoadWithoutTheirOrder
    Implements IClassFixture(Of PendingJobWorkCompany)

    <Fact>
    Public Sub AdjustmentLoadsWithItsOrderOutsideTheRange()
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        Try
            Dim L = New ReportRunner("", 40).Run("MixReport2", "loadPendingJobChargesChallansSaledet", 0, "Ram Traders", 1, "JS-1", 2, "Shirt", 3, "20-06-2024", 4, "30-06-2024", 5, "Dated", 6, "Main", 7, "Y", 8, "10", 9, "3")
            Assert.Equal("JS-1|22-06-2024|27-06-2024|S/2||Ram Traders|Pcs||2.00|2.00||", Assert.Single(Rows(L)))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
        End Try
    End Sub
End Class
