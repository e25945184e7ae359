Imports GALRAZO

''' <summary>
''' The challan, quotation, job work, production and sale analysis reports (part G), run as a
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
''' Shyam and Sons on 22-Jun (1 Trouser at 800).
''' </summary>
Public Class GReportsCompany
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
        Ref(102, 29, 1, "JCP/1", Trouser, 3, 120) : Ref(102, 29, 2, "P/1", Trouser, -2, -80)
        Challan(JOB_WORK_TRANSFER, "JT/1", #6/22/2024#, Shyam, 3, {New Object() {Shirt, 2.0, 30.0}})
        Ref(103, 59, 1, "JT/1", Shirt, 2, 60) : Ref(103, 59, 2, "P/1", Shirt, -1, -30)
        ' A sale and a purchase quotation, partly taken up by SO/1 and PO/1.
        Co.Code("SQ/1") = VoucherFixture.SaveInv(Co, SALE_QUOTATION, "SQ/1", #6/8/2024#, Ram, Co.Code("GST Sale"), {New Object() {Shirt, 10.0, 500.0}}, Nothing)
        Ref(91, 16, 1, "SQ/1", Shirt, 10, 5000) : Ref(91, 16, 2, "SO/1", Shirt, -4, -2000)
        Co.Code("PQ/1") = VoucherFixture.SaveInv(Co, PURCHASE_QUOTATION, "PQ/1", #6/9/2024#, Shyam, Co.Code("GST Purchase"), {New Object() {Trouser, 8.0, 700.0}}, Nothing)
        Ref(92, 16, 1, "PQ/1", Trouser, 8, 5600) : Ref(92, 16, 2, "PO/1", Trouser, -5, -3500)
        Challan(MATERIAL_RECEIPT, "PCR/2", #6/18/2024#, Shyam, 12, {New Object() {Trouser, 2.0, 800.0}})
        Ref(62, 10, 1, "PCR/2", Trouser, 2, 1600) : Ref(62, 10, 2, "PR/1", Trouser, -1, -800)
        ' The company's own item parameters, as the parameter configuration screen keeps them.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (-1, 2, 'Colour', 'Size')")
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
    Public Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal Item As Long, ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, SrNo, ItemSrNo, Dated, DueDate, RefNo, MainQty, Amount) " &
            "SELECT ?, ?, ?, VchCode, VchNo, VchType, V1, ?, ?, 1, 1, Dated, Dated, ?, ?, ? FROM Tran1 WHERE VchNo = ?",
            New Object() {RefCode, RecType, Method, Item, Co.Code("Main Store"), "R" & RefCode, Qty, Amount, VchNo})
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

Public Class PartGTests
    Implements IClassFixture(Of GReportsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String

    Public Sub New(ByVal Fixture As GReportsCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs report Proc of class Cls as a report window does: fresh labels, list, progress bar and
    ''' footer, the filters given by index (the others "N"), the stop flag cleared.
    ''' </summary>
    Private Function Run(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        ' Named rather than typed, so this file builds while part G's files are still out of the build.
        Dim Reports As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO." & Cls, True)
        Dim M As Reflection.MethodInfo = Reports.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 30).ToArray())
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
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Reports), Args)
        Footer = Args(Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer"))
        Return List
    End Function

    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Private Shared Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    ''' <summary>The row whose first cell is Text.</summary>
    Private Shared Function RowOf(ByVal List As Windows.Forms.ListView, ByVal Text As String) As String
        For i As Integer = 0 To List.Items.Count - 1
            If List.Items(i).Text = Text Then Return Row(List, i)
        Next
        Return Nothing
    End Function
End Class
