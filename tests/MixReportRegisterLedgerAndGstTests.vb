Imports GALRAZO

''' <summary>
''' The register, GST, ledger, stock and bill reports of MixReport, run as a report window runs
''' them, on MixReportCompany (VoucherFixture's June 2024 vouchers and what it adds to them).
''' Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class MixReportRegisterLedgerAndGstTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private VchCodeArg As Long
    Private ReadOnly Fx As MixReportCompany
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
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
        Dim M As Reflection.MethodInfo = GetType(MixReport).GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 40).ToArray())
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Dim FooterAt As Integer = -1
        Labels = New Dictionary(Of String, Windows.Forms.Label)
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
                If FooterAt < 0 Then FooterAt = i : Args(i) = New String(49) {} Else Args(i) = New String() {}
            ElseIf PT Is GetType(Windows.Forms.CheckBox) Then
                Args(i) = New Windows.Forms.CheckBox
            ElseIf PT Is GetType(Long) Then
                Args(i) = VchCodeArg
            ElseIf PT Is GetType(Boolean) Then
                Args(i) = False
            ElseIf PT Is GetType(Windows.Forms.Label) Then
                Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                Args(i) = Labels(Ps(i).Name)
            End If
        Next
        AppGlobals.reportAbort = False
        M.Invoke(New MixReport, Args)
        Footer = Args(FooterAt)
        Return List
    End Function

    <Fact>
    Public Sub RegistersByTypeListEachVoucherWithItsTaxes()
        ' S/1: 5000 + CGST and SGST 300 each + packing 100; S/2: 1400 + 84 each; all at 12%.
        Dim L = Run("loadSaleRegSalesTypeSummary", 0, "GST Sale", 1, "12", 2, F, 3, T)
        Assert.Equal({"16-06-2024|S/1|Ram Traders|5,700.00|5,000.00|0.00|300.00|300.00|100.00", "22-06-2024|S/2|Gita Stores|1,568.00|1,400.00|0.00|84.00|84.00|0.00"}, Rows(L))
        Assert.Equal("|||7,268.00|6,400.00|0.00|384.00|384.00|100.00", Totals(L))
        L = Run("loadPurchaseRegPurchaseTypeSummary", 0, "GST Purchase", 1, "12", 2, F, 3, T)
        Assert.Equal({"15-06-2024|P/1|Shyam and Sons|19,240.00|17,000.00|0.00|1,020.00|1,020.00|200.00", "24-06-2024|P/2|Hari Mills|4,200.00|3,750.00|0.00|225.00|225.00|0.00"}, Rows(L))
        Assert.Equal({"17-06-2024|SR/1|Ram Traders|672.00|600.00|0.00|36.00|36.00|0.00"}, Rows(Run("loadSaleReturnRegSalesTypeSummary", 0, "GST Sale", 1, "12", 2, F, 3, T)))
        L = Run("loadPurchaseReturnRegister2", 0, "ALL", 3, "ALL", 5, "--All Series--", 6, F, 7, T, 8, "Name", 9, "Y", 17, "N")
        Assert.Equal({"17-06-2024|PR/1|Shyam and Sons|07AAACR1234A1Z5|GST Purchase|896.00"}, Rows(L))
        ' No sale is taxed at 18%.
        Assert.Empty(Rows(Run("loadSaleRegSalesTypeSummary", 0, "GST Sale", 1, "18", 2, F, 3, T)))
    End Sub

    <Fact>
    Public Sub GstSummariesSplitInputOutputAndNotes()
        ' Input: P/1 17000 and P/2 3750, PR/1 -800; output: S/1 5000 and S/2 1400, SR/1 -600; 6% CGST and SGST each.
        Dim L = Run("loadGSTSummary_old1", 0, F, 1, T, 2, "Y", 3, "V")
        Assert.Equal({"Input GST|20,750.00|0.00|1,245.00|1,245.00|2,490.00", " @ 12% (Local)|20,750.00|0.00|1,245.00|1,245.00|2,490.00", "|||||",
                      "Dr/Cr Note (Input GST)|-800.00|0.00|-48.00|-48.00|-96.00", " @ 12% (Local)|-800.00|0.00|-48.00|-48.00|-96.00", "|||||",
                      "Output GST|6,400.00|0.00|384.00|384.00|768.00", " @ 12% (Local)|6,400.00|0.00|384.00|384.00|768.00", "|||||",
                      "Dr/Cr Note (Output GST)|-600.00|0.00|-36.00|-36.00|-72.00"}, Rows(L).Take(10).ToArray())
        Assert.Equal({" @ 12 % (Local)|-600.00|0.00|-36.00|-36.00|-72.00"}, Rows(Run("loadDrCrNoteOutputGST", 0, F, 1, T, 2, "V")))
        L = Run("loadAnnualCGSTSummary2", 0, "MONTHLY", 1, "Q1", 2, "June", 3, "Q1", 4, "June", 5, "12", 6, "Y")
        Assert.Equal({"15-06-2024||P/1|Shyam and Sons|17,000.00|1,020.00|1,020.00", "24-06-2024||P/2|Hari Mills|3,750.00|225.00|225.00", "17-06-2024||PR/1|Shyam and Sons|-800.00|-48.00|-48.00"}, Rows(L))
        Assert.Equal("||||19,950.00|1,197.00|1,197.00", Totals(L))
        L = Run("loadAnnualInputGSTSummary", 0, "MONTHLY", 1, "Q1", 2, "June", 4, "ALL", 5, "Nett Sale", 6, "Nett Purchase")
        Assert.Equal("Input GST| @ 12% (Local)|19,950.00|0.00|1,197.00|1,197.00|2,394.00", Row(L, 1))
        L = Run("loadAnnualOutputGSTSummary", 0, "QUARTERLY", 1, "Apr-Jun", 4, "ALL", 5, "Nett Sale", 6, "Nett Purchase")
        Assert.Equal("Output GST| @ 12% (Local)|-5,800.00|0.00|-348.00|-348.00|-696.00", Row(L, 1))
        ' By month the window hands a day of the month.
        Assert.Equal("Output GST| @ 12% (Local)|-5,800.00|0.00|-348.00|-348.00|-696.00", Row(Run("loadAnnualOutputGSTSummary", 0, "MONTHLY", 2, T, 4, "ALL", 5, "Nett Sale", 6, "Nett Purchase"), 1))
        Assert.Contains("Output GST|5,800.00|0.00|348.00|348.00", Rows(Run("loadGSTTaxCal", 0, F, 1, T)))
        ' Sales less returns of each item: Shirt 3000 + 1400 - 600, Trouser 2000.
        L = Run("loadItmWiseSalesGSTSumM2", 0, "ALL", 3, F, 4, T, 5, "Y")
        Assert.Equal({"Shirt|-3,800.00|-228.00|-3,800.00|-228.00", "Trouser|-2,000.00|-120.00|-2,000.00|-120.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadDrCrNoteOutputGST", 0, #7/1/2024#, 1, #7/31/2024#, 2, "V")))
    End Sub

    <Fact>
    Public Sub LedgerListsEachVoucherWithItsOtherSide()
        ' Ram Traders: opening 1500 Dr; S/1 5700 Dr, SR/1 672 Cr, R/1 4000 Cr, CR/1 150 Cr.
        Dim L = Run("loadLedgerAccWise2", 0, "ONE", 2, "Ram Traders", 3, F, 4, T, 5, "Name", 6, "Full Voucher Details", 7, "Y", 8, "Y", 12, "N", 13, "Y")
        Assert.Equal("Opening Balance : 1,500.00 Dr", Labels("Lbl_Header5").Text)
        Assert.Equal({"16-06-2024||S/1|Ram Traders : 5,700.00 Dr|5,700.00| |7,200.00 Dr|", "17-06-2024||SR/1|Ram Traders : 672.00 Cr| |672.00|6,528.00 Dr|",
                      "21-06-2024||R/1|Cash : 4,000.00 Dr| |4,000.00|2,528.00 Dr|", "23-06-2024||CR/1|Sales : 150.00 Dr| |150.00|2,378.00 Dr|"},
                     Rows(L).Where(Function(R) R.StartsWith("2") OrElse R.StartsWith("1")).ToArray())
        Assert.Contains("|||Packing : 100.00 Cr||||", Rows(L))
        Assert.Equal("Closing Balance : 2,378.00 Dr", Labels("Lbl_Footer4").Text.Trim())
        ' The group's accounts one after the other, each with its opening and closing.
        L = Run("loadLedgerAccWise2", 0, "GROUP", 1, "Local Debtors", 3, F, 4, T, 5, "Name", 6, "Full Voucher Details", 12, "N", 13, "Y")
        Assert.Equal({"||| *** Gita Stores ***    | | | ", "||| *** Ram Traders ***    | | | ", "||| *** Shyam and Sons ***    | | | "}, Rows(L).Where(Function(R) R.Contains("***")).ToArray())
        Assert.Contains("|||Closing Balance|||568.00 Dr", Rows(L))
        Assert.Empty(Rows(Run("loadLedgerAccWise2", 0, "ONE", 2, "Ram Traders", 3, #7/1/2024#, 4, #7/31/2024#, 5, "Name", 6, "Full Voucher Details", 12, "N", 13, "Y")))
    End Sub

    <Fact>
    Public Sub CreditLimitVarianceComparesBalancesWithTheLimit()
        ' No limits are set: Ram Traders owes 2378; the group nets Shyam and Sons' 13394 Cr against 2378 and 568 Dr.
        Assert.Equal({"Ram Traders|0.00|-2,378.00||2,378.00"}, Rows(Run("loadAccountWisecreditlimitvarience", 0, "ONE", 1, "Local Debtors", 2, "Ram Traders", 3, T, 4, "Y")))
        Assert.Equal({"Local Debtors|0.00|10,448.00|10,448.00|"}, Rows(Run("loadGroupWisecreditlimitvarience", 0, "GROUP", 1, "Local Debtors", 2, T, 3, "Y")))
        ' Before any voucher only the openings count.
        Assert.Equal({"Ram Traders|0.00|-1,500.00||1,500.00"}, Rows(Run("loadAccountWisecreditlimitvarience", 0, "ONE", 1, "Local Debtors", 2, "Ram Traders", 3, #5/31/2024#, 4, "Y")))
    End Sub

    <Fact>
    Public Sub SaleAnalysesByGroupCountSalesLessReturns()
        ' Sold: Shirt 5 (S/1) + 2 (S/2), Trouser 2; returned: Shirt 1 (SR/1). All in June, the first quarter.
        Dim L = Run("ItemwiseGrpMonthSaleAnalysis", 0, "N", 2, "Y", 3, "Y")
        Assert.StartsWith("Garments|0.00|0.00|0.00|0.00|8.00|", Row(L, 0))
        Assert.StartsWith("Garments|8.00|", Row(Run("ItemwiseGrpQtrSaleAnalysis", 0, "N", 2, "Y", 3, "Y"), 0))
        L = Run("PartywiseGrpMonthSaleAnalysis", 0, "N", 2, "Y", 3, "Y")
        Assert.StartsWith("Local Debtors|||||8.00|", Rows(L).Single(Function(R) R.StartsWith("Local Debtors")))
        L = Run("PartywiseGrpQtrSaleAnalysis", 0, "N", 2, "Y", 3, "Y")
        Assert.StartsWith("Local Debtors|8.00|", Rows(L).Single(Function(R) R.StartsWith("Local Debtors")))
        Assert.Equal("Cash-in-Hand||||||||||", Row(L, 0))
        L = Run("LoadonclickPartywiseGrpQtrSaleAnalysis", 0, "Local Debtors", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Gita Stores|2.00", "Ram Traders|6.00", "Shyam and Sons|"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(2))).ToArray())
        L = Run("loadonclickItemwiseGrpQtrSaleAnalysis", 0, "Garments", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Shirt|Pcs|6.00", "Trouser|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        ' Date range: sales 6400 at list price, returns 600, in two sales and one return.
        L = Run("loadItemWiseGrpDateRangeSaleAnalysis", 0, "N", 2, F, 3, T, 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Y", 9, "Sales And Sales Return")
        Assert.StartsWith("Garments|Unit|9.00|1.00|8.00|6,400.00|600.00|", Row(L, 0))
        Assert.EndsWith("|-696.00|2|1", Row(L, 0))
        ' By centre: all of it went out of Main Store, none of it (nor its GST) out of Shop.
        Assert.EndsWith("|-696.00|2|1", Row(Run("loadItemWiseGrpDateRangeSaleAnalysis", 0, "Y", 1, "Main Store", 2, F, 3, T, 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Y", 9, "Sales And Sales Return"), 0))
        Assert.Equal("Garments|Unit|0.00|0.00|0.00|0.00|0.00|0.00|0.00|0.00|0|0", Row(Run("loadItemWiseGrpDateRangeSaleAnalysis", 0, "Y", 1, "Shop", 2, F, 3, T, 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Y", 9, "Sales And Sales Return"), 0))
        L = Run("loadPartyWiseGrpDateRangeSaleAnalysis", 0, "N", 2, F, 3, T, 4, "Y", 5, "Y", 6, "Y", 7, "Sales And Sales Return")
        Assert.StartsWith("Local Debtors|Unit|9.00|1.00|8.00|", Row(L, 0))
        L = Run("loadSalesItemGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 6, "Y", 7, "N", 8, "Y", 9, "Nett Sale", 10, "Y", 12, "Garments")
        Assert.Equal({"Shirt|Units|6.00|3,800.00|633.33|-528.00|72.00|2.00|1.00", "Trouser|Units|2.00|2,000.00|1,000.00|-240.00|0.00|1.00|0.00"}, Rows(L))
        Assert.Equal({"Hari Mills|5.00|3,750.00|||||||5.00|3,750.00"}, Rows(Run("loadPurchasePartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Sundry Creditors")))
        Assert.Empty(Rows(Run("loadonclickItemwiseGrpQtrSaleAnalysis", 0, "Garments", 1, "Y", 2, "Shop", 3, "N", 4, "Y")))
    End Sub

    <Fact>
    Public Sub SaleTransactionsListTheVoucherLines()
        ' Shirt: S/1 5 at 600 and S/2 2 at 700 (taxable 3000 and 1400, before GST), SR/1 1 back.
        Dim L = Run("loadonclickItemTransSaleAnalysis", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Name", 6, "Y", 8, "Y", 10, "Sales And Sales Return")
        Assert.Equal({"16-06-2024|Ram Traders|S/1|5.00|Pcs|600.00|3,000.00|-360.00", "17-06-2024|Ram Traders|SR/1|1.00|Pcs|600.00|600.00|72.00", "22-06-2024|Gita Stores|S/2|2.00|Pcs|700.00|1,400.00|-168.00"}, Rows(L))
        Dim ShirtLines As String() = {"16-06-2024|Ram Traders|S/1|5.00|Pcs|600.00|3,000.00", "17-06-2024|Ram Traders|SR/1|1.00|Pcs|600.00|600.00", "22-06-2024|Gita Stores|S/2|2.00|Pcs|700.00|1,400.00"}
        Assert.Equal(ShirtLines, Rows(Run("loadonclickItemwiseTransQtrSaleAnalysis", 0, "Shirt", 1, "N", 3, #4/1/2024#, 4, #3/31/2025#, 5, "Y")))
        Assert.Equal(ShirtLines, Rows(Run("loadonclickItemwiseTransMonthSaleAnalysis", 0, "Shirt", 1, "N", 3, #4/1/2024#, 4, #3/31/2025#, 5, "Y")))
        Assert.Equal({"16-06-2024|S/1|7.00|Unit|5,000.00"}, Rows(Run("loadOnclickPartyWiseTransSaleAnalysis", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Y", 8, "Sales Only")))
        Assert.Equal({"16-06-2024|S/1|7|Unit|5000", "17-06-2024|SR/1|1|Unit|600"}, Rows(Run("loadonclickPartyiseTransMonthSaleAnalysis", 0, "Ram Traders", 1, "N", 3, #4/1/2024#, 4, #3/31/2025#, 5, "Y")))
        L = Run("loadParty_Transaction_Sales", 0, "Ram Traders", 1, "ALL", 4, "ALL", 7, F, 8, T, 11, "Y")
        Assert.Equal({"16-06-2024|S/1|7.00|Pcs|5,000.00", "17-06-2024|SR/1|-1.00|Pcs|-600.00"}, Rows(L))
        Assert.Equal("||6.00||4,400.00", Totals(L))
        L = Run("loadItemTransaction", 0, "Shirt", 1, "N", 3, F, 4, T, 5, SALE, 6, 0)
        Assert.Equal({"16-06-2024|Ram Traders|S/1|5.00|Pcs|600.00|3,000.00", "22-06-2024|Gita Stores|S/2|2.00|Pcs|700.00|1,400.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadItemTransaction", 0, "Shirt", 1, "N", 3, #7/1/2024#, 4, #7/31/2024#, 5, SALE, 6, 0)))
    End Sub

    <Fact>
    Public Sub StockReportsValueTheStockOfEachGroupAndCentre()
        ' Opening: Shirt 10 (4500), Trouser 5.5 (4400), in Main Store.
        ' The groups with no opening stock (MixReportCompany adds more) follow with zeros.
        Assert.Equal({"Garments|15.50|Units|8,900.00", "      General|0.00|Units|0.00"}, Rows(Run("loadOpeningStockGrouped", 0, "ALL", 2, "ALL", 4, #4/1/2024#, 6, "Y", 7, "Y", 8, "Name")).Take(2).ToArray())
        ' On 30-Jun: Shirt 26, Trouser 17.5 in all centres.
        Dim L = Run("loadGroupClsstk", 0, T, 1, "Garments", 2, "ALL", 3, "ALL", 5, "N", 6, "Y")
        Assert.Equal({"Shirt|Item|26.00|Pcs", "Trouser|Item|17.50|Pcs"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Equal({"Shirt|Item|26.00|Pcs", "Trouser|Item|17.50|Pcs"}, Rows(Run("loadGroupOpnstk", 0, T, 1, "Garments", 2, "ALL", 3, "ALL", 5, "N", 6, "Y")).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        ' Main Store: Shirt 22 and Trouser 15.5 after the transfers to Shop.
        L = Run("loadClosingStockMCWise2", 0, "ALL", 3, "ALL", 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "Y")
        Assert.StartsWith("Main Store|37.50|", Row(L, 0))
        ' Shirt: 10 + 20 bought, 7 sold, 1 returned; Trouser: 5.5 + 15 bought, 1 sent back, 2 sold.
        ' (MixReportCompany adds Kurta, Saree and Stole, left out here.)
        Dim Activity = Rows(Run("loadStockActivity", 0, F, 1, T, 2, "Y")).Where(Function(R) R.StartsWith("Shirt|") Or R.StartsWith("Trouser|"))
        Assert.Equal({"Shirt|10.00", "Trouser|5.50"}, Activity.Select(Function(R) String.Join("|", R.Split("|"c).Take(2))).ToArray())
        Assert.Equal({"20.00|9,000.00|30.00|0.00|0.00|7.00|1.00|24.00", "15.00|11,750.00|20.50|1.00|800.00|2.00|0.00|17.50"}, Activity.Select(Function(R) String.Join("|", R.Split("|"c).Skip(4).Take(8))).ToArray())
        Assert.Empty(Rows(Run("loadGroupClsstk", 0, T, 1, "General", 2, "ALL", 3, "ALL", 5, "N", 6, "Y")))
    End Sub

    <Fact>
    Public Sub BillsShowWhatIsStillPending()
        ' S/1's 5700, of which R/1 settled 4000; P/1's 19240 is unpaid.
        Dim L = Run("LoadBillReceivables2", 0, "ONE", 1, "Local Debtors", 2, "Ram Traders", 3, "ALL", 6, "All", 7, #4/1/2024#, 8, T, 9, T, 10, "Name", 11, "0", 21, "N")
        Assert.Equal("S/1||16-06-2024| 5,700.00| 1,700.00|16-06-2024|14", Row(L, 0))
        Assert.Equal("|||5,700.00|1,700.00||", Totals(L))
        L = Run("LoadBillsPayable2", 0, "ONE", 1, "Sundry Creditors", 2, "Shyam and Sons", 3, "ALL", 6, "All", 7, #4/1/2024#, 8, T, 9, T, 10, "Name", 11, "0", 21, "N")
        Assert.Equal({"P/1||15-06-2024| 19,240.00| 19,240.00|15-06-2024|15", "Total||| 19,240.00| 19,240.00||"}, Rows(L))
        ' Before the vouchers nothing was billed.
        Assert.Empty(Rows(Run("LoadBillsPayable2", 0, "ONE", 1, "Sundry Creditors", 2, "Shyam and Sons", 3, "ALL", 6, "All", 7, #4/1/2024#, 8, #5/31/2024#, 9, #5/31/2024#, 10, "Name", 11, "0", 21, "N")))
    End Sub

    <Fact>
    Public Sub BankEntriesListTheBanksVouchers()
        ' PY/1 paid 5000 from Bank, C/1 put 1000 into it.
        Dim L = Run("LoadBankAllEntries2", 0, "Bank", 1, F, 2, T, 3, "Name", 4, "Y", 5, "Y")
        Assert.Equal({"21-06-2024||PY/1|Shyam and Sons||5,000.00||5,000.00|||", "22-06-2024||C/1|Cash|1,000.00|||1,000.00||N.A|"}, Rows(L))
        Assert.Equal({"21-06-2024||PY/1|Shyam and Sons||5,000.00||5,000.00|||"}, Rows(Run("LoadBankAllEntries17sep", 0, "Bank", 1, F, 2, T, 3, "Name", 4, "Y", 5, "Y", 6, "All Entries")).Take(1).ToArray())
        Assert.Empty(Rows(Run("LoadBankAllEntries2", 0, "Bank", 1, #7/1/2024#, 2, #7/31/2024#, 3, "Name", 4, "Y", 5, "Y")))
        ' The reconciliation ledger runs a balance over them, J/1's 100 from Bank too; nothing is reconciled yet.
        L = Run("LoadReconcilationLedger", 0, "Bank", 1, F, 2, T, 4, "Single Account (Auto)", 11, "All", 15, "Y")
        Assert.Equal({"21-06-2024||PY/1|Shyam and Sons| |5,000.00|5,000.00 Cr.", "22-06-2024||J/1|Purchase| |100.00|5,100.00 Cr.", "22-06-2024||C/1|Cash|1,000.00| |4,100.00 Cr."},
                     Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.Equal("Closing Amt. : 4,100.00 Cr.", Labels("Lbl_Footer4").Text)
        Assert.Empty(Rows(Run("LoadReconcilationLedger", 0, "Bank", 1, F, 2, T, 4, "Single Account (Auto)", 11, "Reconciled Entries", 15, "Y")))
    End Sub

    <Fact>
    Public Sub ColumnarAnalysesPutPartiesBesideItems()
        ' Quantities sold (negative) and bought, party by item.
        Dim L = Run("loadSalesItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 8, F, 9, T, 11, "Main", 12, "Y", 13, "Y", 14, "Nett Sale")
        Assert.Equal("Item|Unit|Ram Traders|Amount|Gita Stores|Amount|Total Qty.|Total Amount", Columns(L))
        Assert.Equal({"Shirt|Pcs|-4.00|-2.00|-6.00", "Trouser|Pcs|-2.00||-2.00"}, Rows(L).Select(Function(R) R.Split("|"c)).Select(Function(C) String.Join("|", C(0), C(1), C(2), C(4), C(6))).ToArray())
        L = Run("loadPurchasePartyWiseColumnarAutoconfigured", 0, "ALL", 3, "ALL", 8, F, 9, T, 11, "Main", 12, "Y", 13, "Y", 14, "Nett Purchase")
        Assert.Equal({"Hari Mills|||5.00", "Shyam and Sons|20.00|9,000.00|9.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        L = Run("loadPurchaseItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 8, F, 9, T, 11, "Main", 12, "Y", 13, "Y", 14, "Nett Purchase")
        Assert.Equal("Item|Unit|Shyam and Sons|Amount|Hari Mills|Amount|Total Qty.|Total Amount", Columns(L))
        Assert.Equal({"Shirt|Pcs|20.00||20.00", "Trouser|Pcs|9.00|5.00|14.00"}, Rows(L).Select(Function(R) R.Split("|"c)).Select(Function(C) String.Join("|", C(0), C(1), C(2), C(4), C(6))).ToArray())
        Assert.Empty(Rows(Run("loadSalesItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 8, #7/1/2024#, 9, #7/31/2024#, 11, "Main", 12, "Y", 13, "Y", 14, "Nett Sale")))
    End Sub

    <Fact>
    Public Sub ListsShowTheMastersAndMessages()
        ' Shirt Kit makes Shirt from 2 Trouser.
        Dim L = Run("loadBOMList")
        Assert.StartsWith("Shirt Kit|Shirt|", Row(L, 0))
        Assert.Equal("|||Raw Material|Trouser|2.00", Row(L, 1))
        ' The messages shown on the voucher screens, which no screen of this project writes: one for sales, one for payments.
        For Each Msg As Object() In {New Object() {#6/10/2024#, SALE, "Festive offer"}, New Object() {#6/12/2024#, PAYMENT, "Cheques only"}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO DailyMassage ([Date], ValidUpDate, Vchtype, VchSeries, Msg1, Msg2, ValidDays) VALUES (?, ?, ?, 0, ?, '', 5)",
                                               New Object() {Msg(0), CDate(Msg(0)).AddDays(5), Msg(1), Msg(2)})
        Next
        L = Run("loadDailyMessageList", 0, "Sales", 1, "--All Series--", 2, F, 3, T)
        Assert.Equal(1, L.Items.Count)
        Assert.StartsWith("10-06-2024|15-06-2024|5|", Row(L, 0))
        Assert.EndsWith("|All Series|Festive offer|", Row(L, 0))
        Assert.Empty(Rows(Run("loadDailyMessageList", 0, "Sales", 1, "--All Series--", 2, #7/1/2024#, 3, #7/31/2024#)))
    End Sub

    <Fact>
    Public Sub AccountLedgerOfOnePartyListsItsVouchers()
        ' Ram Traders: opening 1500 Dr; S/1 5700 Dr, SR/1 672 Cr, R/1 4000 Cr, CR/1 150 Cr.
        Dim L = Run("LoadLedgerAccWiseOneParty", 0, "Ram Traders", 1, F, 2, T, 4, "Single Account (Auto)")
        Assert.Equal({"16-06-2024||S/1|Sales|5,700.00| |7,200.00 Dr", "17-06-2024||SR/1|Sales| |672.00|6,528.00 Dr", "21-06-2024||R/1|Cash| |4,000.00|2,528.00 Dr", "23-06-2024||CR/1|Sales| |150.00|2,378.00 Dr"}, Rows(L))
        Assert.Equal("||||5,700.00|4,822.00|", Totals(L))
        Assert.Equal("Closing Amt. : 2,378.00 Dr", Labels("Lbl_Footer4").Text)
        ' Full details add each voucher's other lines under it.
        L = Run("LoadLedgerAccWiseOneParty", 0, "Ram Traders", 1, F, 2, T, 4, "Full Voucher Details")
        Assert.Equal("16-06-2024||S/1|Ram Traders : 5,700.00 Dr|5,700.00|0.00|7,200.00 Dr", Row(L, 0))
        Assert.Equal({"|||Sales : 3,000.00 Cr|||", "|||CGST : 180.00 Cr|||"}, Rows(L).Skip(1).Take(2).ToArray())
        Assert.Equal(16, L.Items.Count)
        ' July has no voucher: the closing is the opening.
        Assert.Empty(Rows(Run("LoadLedgerAccWiseOneParty", 0, "Ram Traders", 1, #7/1/2024#, 2, #7/31/2024#, 4, "Single Account (Auto)")))
        Assert.Equal("Closing Amt. : 2,378.00 Dr", Labels("Lbl_Footer4").Text)
    End Sub

    <Fact>
    Public Sub MultiCurrencyLedgerConvertsAtTheVouchersRate()
        ' Payment PY/9 (26-Jun) of 10 USD at 80 to Global Imports, in a group of its own.
        Dim C As MasterConfig = Fx.Co.Config
        For Each Cur As String In {"USD", "EUR"}
            Assert.Equal("Saved", C.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = Cur, .PrintName = Cur, .MasterType = MasterConfig.eMasterType.Currency}, "Admin"))
            Fx.Co.Code(Cur) = C.AfterSaveMasterCode
        Next
        Assert.Equal("Saved", C.SetAccountGrpMaster(New MasterConfig.udtMasterAccGrp With {.Name = "Foreign Parties", .PrimaryGrp = True}, "Admin"))
        Dim Acc As New NewMasterService.udtMasterAcc
        Acc.Name = "Global Imports" : Acc.PrintName = Acc.Name : Acc.UnderGrp = C.AfterSaveMasterCode
        Assert.Equal("Saved", C.SetAccountMaster(Acc, "Admin"))
        Fx.Co.Code(Acc.Name) = C.AfterSaveMasterCode
        Dim PY As Long = VoucherFixture.SaveAcc(Fx.Co, PAYMENT, "PY/9", #6/26/2024#, {New Object() {Fx.Co.Code("Global Imports"), -10.0}, New Object() {Fx.Co.Code("Petty Cash"), 10.0}}, Nothing)
        ' The voucher screen's currency and rate (Tran1 V23, V24), which VoucherFixture leaves at home currency.
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V23 = " & Fx.Co.Code("USD") & ", V24 = 80 WHERE VchCode = " & PY)
        Dim Line As String() = {"26-06-2024||PY/9|Petty Cash|USD|10.00||800.00||800.00 Dr"}
        Assert.Equal(Line, Rows(Run("LoadMutliCurrencyLedger2", 0, "Global Imports", 1, "ALL", 5, F, 6, T)))
        Assert.Equal(Line, Rows(Run("LoadMutliCurrencyLedger2", 0, "Global Imports", 1, "ONE", 3, "USD", 5, F, 6, T)))
        Assert.Equal("Closing Amt.800.00 Dr", Labels("Lbl_Footer4").Text)
        Assert.Empty(Rows(Run("LoadMutliCurrencyLedger2", 0, "Global Imports", 1, "ONE", 3, "EUR", 5, F, 6, T)))
        Assert.Equal("Closing Amt. : 0.00", Labels("Lbl_Footer4").Text)
    End Sub

    <Fact>
    Public Sub EwayBillErrorsNameTheFirstFaultOfEachLine()
        ' P/2 from Hari Mills (Delhi, GSTIN of Delhi), who has no place set.
        VchCodeArg = Fx.Co.Code("P/2")
        Dim L = Run("loadEwayBillError")
        Assert.Equal(1, L.Items.Count)
        Assert.StartsWith("Party Place not found|||Supply Inward|P/2|24-06-2024|", Row(L, 0))
        Assert.Contains("|Hari Mills|07AAACH1234H1Z|", Row(L, 0))
        ' R/1 has no GST lines.
        VchCodeArg = Fx.Co.Code("R/1")
        Assert.Empty(Rows(Run("loadEwayBillError")))
    End Sub

    <Fact>
    Public Sub StockByCentreAndGroup()
        ' Opening: Shirt 10 (4500), Trouser 5.5 (4400), in Main Store.
        Assert.Equal({"Main Store|15.50|0.00|0.00|8,900.00"}, Rows(Run("loadOpeningStockMCWise", 0, "ALL", 3, "ALL", 6, #4/1/2024#, 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "N")))
        Assert.Empty(Rows(Run("loadOpeningStockMCWise", 0, "GROUP", 1, "General", 3, "ALL", 6, #4/1/2024#, 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "N")))
        ' Group closing stock on 17-Jun: Shirt 10 + 20 (P/1) - 5 (S/1) + 1 (SR/1), Trouser 5.5 + 10 - 2 - 1 (PR/1).
        Dim L = Run("loadGroupClsstk1", 0, #6/17/2024#, 1, "Garments", 2, "Y", 3, "ALL", 7, "Y")
        Assert.Equal({"Shirt|Item|26|Pcs", "Trouser|Item|12.5|Pcs"}, Rows(L).Skip(1).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Equal({"Shirt|Item|10|Pcs|4500", "Trouser|Item|5.5|Pcs|4400"}, Rows(Run("loadGroupClsstk1", 0, #6/14/2024#, 1, "Garments", 2, "N", 3, "ALL", 7, "Y")).Skip(1).ToArray())
    End Sub

    <Fact>
    Public Sub BinStockSumsTheVouchersOfEachBin()
        ' The bin the voucher screens put each line in (MasterBinItem.MasterCode2), and Shirt's
        ' alternate and sub units (Box, Dozen), which the item screen sets; put back afterwards.
        DatabaseHandles.Connection2.Execute("UPDATE MasterBinItem SET MasterCode2 = " & Fx.Co.Code("Rack A"))
        Try
            ' The vouchers' stock (the opening is not kept by bin): Main Store Shirt 12, Trouser 10; Shop 4 and 2.
            Dim L = Run("loadBinWiseItemWiseOpen", 0, T, 1, "ALL", 4, "ALL", 8, "Y", 9, "Y", 10, "N", 11, "N", 12, "Y")
            Assert.Equal({"Rack A|Main Store|Pcs|22.00", "Rack A|Shop|Pcs|6.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
            Assert.Equal("|||28.00||15,700.00", Totals(L))
            ' Before 15-Jun no voucher had stock.
            Assert.Empty(Rows(Run("loadBinWiseItemWiseOpen", 0, #6/14/2024#, 1, "ALL", 4, "ALL", 8, "Y", 9, "Y", 10, "N", 11, "N", 12, "Y")))
            DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V8 = " & Fx.Co.Code("Dozen") & " WHERE Code = " & Fx.Co.Code("Shirt"))
            L = Run("loadItemWiseBinWise2", 0, T, 1, "ONE", 3, "Shirt", 4, "ALL", 8, "Y", 9, "Y", 10, "Y", 11, "Y")
            Assert.Equal("Bin Name|Qty|Pcs|Main Price|Alt. Qty|Box|Alt. Price|Sub Qty|Dozen|Sub Price|Value", Columns(L))
            Assert.Equal({"Rack A|16.00|Pcs|434.38|0.00|Box|0.00|0.00|Dozen|0.00|6,950.00"}, Rows(L))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE MasterBinItem SET MasterCode2 = 0")
            DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V8 = 0 WHERE Code = " & Fx.Co.Code("Shirt"))
        End Try
    End Sub

    <Fact>
    Public Sub WorkOrderStatementsShowWhatIsStillToMake()
        ' WO/1 asks for 6 Shirt and 2 Blue Kurta (Stitching); SJ/1 made 1 Blue Kurta.
        Dim L = Run("loadGWorkOrderStatement", 0, "ALL", 3, "ALL", 6, F, 7, T, 9, "Main", 23, "All")
        Assert.Equal({"Shirt|Pcs|6.00", "Kurta|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        Assert.Empty(Rows(Run("loadGWorkOrderStatement", 0, "ALL", 3, "ALL", 6, #7/1/2024#, 7, #7/31/2024#, 9, "Main", 23, "All")))
        L = Run("loadWorkOrderStatementParadet", 0, "Kurta", 1, CStr(Fx.Co.Code("Stitching")), 8, "0", 7, "WO/1", 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 9, "Y")
        Assert.Equal("Date|Ref. No.|Tracking. No.|W.O. No.|Vch. Type|P1(Colour)|Unit|Generated Qty|Consumed Qty|Adj. Qty|Pending Qty", Columns(L))
        Assert.Equal({"18-06-2024|WO/1||WO/1||Blue|Pcs|2.00|||", "19-06-2024|SJ/1||SJ/1||Blue|Pcs|||1.00|1.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadWorkOrderStatementParadet", 0, "Kurta", 1, CStr(Fx.Co.Code("Stitching")), 8, "0", 7, "WO/9", 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 9, "Y")))
    End Sub

    <Fact>
    Public Sub ItemVsParameterListsLinesWhoseParametersDiffer()
        ' Issue DN/9 (5-Jul) of 5 Kurta to Gita Stores, its line's parameters 3 Red and 2 Blue.
        Dim DN As Long = VoucherFixture.SaveInv(Fx.Co, MATERIAL_ISSUE, "DN/9", #7/5/2024#, Fx.Co.Code("Gita Stores"), 0, {New Object() {Fx.Co.Code("Kurta"), 5.0, 400.0}}, Nothing)
        Dim AddParameter = Sub(SrNo As Integer, Colour As String, Qty As Double)
                               AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, RecType, AdjRecType, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrNo, SrNo, Para1, MainQty) VALUES (?, ?, 0, 0, 'DN/9', ?, ?, ?, ?, 1, ?, ?, ?)",
                                   New Object() {DN, MATERIAL_ISSUE, #7/5/2024#, #7/5/2024#, Fx.Co.Code("Kurta"), Fx.Co.Code("Main Store"), SrNo, Colour, Qty})
                           End Sub
        AddParameter(1, "Red", -3) : AddParameter(2, "Blue", -2)
        Assert.Empty(Rows(Run("LoadItemVsParameter2", 0, #7/31/2024#, 1, "Kurta", 2, "Main Store")))
        ' A third, Green, one too many.
        AddParameter(3, "Green", -1)
        Assert.Equal({"05-07-2024|DN/9||-5.00|-6.00"}, Rows(Run("LoadItemVsParameter2", 0, #7/31/2024#, 1, "Kurta", 2, "Main Store")))
        Assert.Empty(Rows(Run("LoadItemVsParameter2", 0, T, 1, "Kurta", 2, "Main Store")))
    End Sub

    ''' <summary>The footer's cells up to the list's last column, joined by "|".</summary>
    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function
    <Fact>
    Public Sub WorkOrderStatementPendingRunsOnPastTheOrder()
        ' WO/1's 2 Blue Kurta: SJ/1 made 1, SJ/2 (20-Jun) 3 more and SJ/3 (21-Jun) 1 more, so the
        ' pending runs 1, -2, -3 and shows 1, 2, 3. The company keeps two parameters while Kurtas
        ' keep one (Colour), and with both alternate and sub units "Both" shows each unit beside the main.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            For Each E As Object() In {New Object() {"SJ/2", #6/20/2024#, -3.0}, New Object() {"SJ/3", #6/21/2024#, -1.0}}
                AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus, V4, V5, V6, T1, T3, Para1, Para2, Para3, Para4, Para5) VALUES (8, 41, 2, ?, ?, ?, ?, ?, ?, 1, 1, ?, ?, ?, ?, 0, 1, ?, 0, 1, '', '', 'Blue', '', '', '', '')",
                    New Object() {Fx.Co.Code("SJ/1"), E(0), STOCK_JOURNAL, Fx.Co.Code("Ram Traders"), Fx.Co.Code("Kurta"), Fx.Co.Code("Main Store"), E(1), #6/30/2024#, E(0), E(2), Fx.Co.Code("Stitching")})
            Next
            AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter = 2
            Dim L = Run("loadWorkOrderStatementParadet", 0, "Kurta", 1, CStr(Fx.Co.Code("Stitching")), 8, "0", 7, "WO/1", 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 9, "Y")
            Assert.Equal({"18-06-2024|WO/1||WO/1||Blue|Pcs|2.00|||", "19-06-2024|SJ/1||SJ/1||Blue|Pcs|||1.00|1.00", "20-06-2024|SJ/2||SJ/2||Blue|Pcs|||3.00|2.00", "21-06-2024|SJ/3||SJ/3||Blue|Pcs|||1.00|3.00"}, Rows(L))
            Assert.Equal("|||||||2.00||5.00|6.00", Totals(L))
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = True
            L = Run("loadWorkOrderStatementParadet", 0, "Kurta", 1, CStr(Fx.Co.Code("Stitching")), 8, "0", 7, "WO/1", 2, F, 3, T, 4, "Name", 5, "Both", 6, "Date", 9, "Y")
            Assert.Equal(26, L.Columns.Count)
            Assert.Equal({"18-06-2024|WO/1||WO/1||Blue|Pcs|2.00|||", "19-06-2024|SJ/1||SJ/1||Blue|Pcs|||1.00|1.00"}, Rows(L).Take(2).Select(Function(R) String.Join("|", R.Split("|"c).Take(11))).ToArray())
        Finally
            AppGlobals.InventorySettings = Inv
            DatabaseHandles.Connection2.Execute("DELETE FROM VchItemRef WHERE RefCode = 8 AND VchNo IN ('SJ/2', 'SJ/3')")
        End Try
    End Sub
End Class

''' <summary>
''' Bills Receivable and Bills Payable for one account with the adjustment rows and narration
''' shown, ledger balance off, on MixReportCompany.
''' </summary>
Public Class BillAdjustmentTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AdjustmentRowsSitUnderTheirHeadsBesideTheNarration()
        ' S/1's 5700, of which R/1 (21-06-2024, 5 days on) settled 4000; P/1's 19240, of which
        ' PY/9 (25-06-2024, 10 days on) pays 1000. Each adjustment goes under Adj By to Adj. Amt,
        ' after the Narration column, for open bills and in the settled-bills mode alike.
        Dim Shyam As Long = Fx.Co.Code("Shyam and Sons")
        VoucherFixture.SaveAcc(Fx.Co, PAYMENT, "PY/9", #6/25/2024#, {New Object() {Shyam, -1000.0}, New Object() {Fx.Co.Code("Cash"), 1000.0}}, {VoucherFixture.NewBill(Shyam, "Adj. Ref.", "P/1", 1, -1000.0)})
        Dim R As New ReportRunner()
        For Each Settled As String In {"N", "Y"}
            Dim L = R.Run("MixReport", "LoadBillReceivables2", 0, "ONE", 1, "Local Debtors", 2, "Ram Traders", 3, "ALL", 6, "All", 7, #4/1/2024#, 8, #6/30/2024#, 9, #6/30/2024#, 10, "Name", 11, "0", 14, "Y", 15, "Y", 21, Settled)
            Assert.Equal("Ref. No.|Type|Dated|Reference Amt.|Pending Amt|Due Date|Days|Narration|Adj By|Dated|Clr. Days|Adj. Amt", Columns(L))
            Assert.Equal("|||||||||21-06-2024|5| 4,000.00", Row(L, 1))
            Assert.Equal("|||5,700.00|1,700.00|||||||4,000.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
            L = R.Run("MixReport", "LoadBillsPayable2", 0, "ONE", 1, "Sundry Creditors", 2, "Shyam and Sons", 3, "ALL", 6, "All", 7, #4/1/2024#, 8, #6/30/2024#, 9, #6/30/2024#, 10, "Name", 11, "0", 14, "Y", 15, "Y", 21, Settled)
            Assert.Equal("|||||||||25-06-2024|10| 1,000.00", Row(L, 1))
        Next
    End Sub
End Class

''' <summary>
''' Group-wise sale analysis of a day with only a sale return, and the month and quarter analyses
''' of a books year with a sale and a purchase of the next year, on MixReportCompany.
''' </summary>
Public Class NettSalesTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Fx As MixReportCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub NetReturnLowersTheNettSalesQuantity()
        ' 17-Jun: SR/1 takes 1 Shirt back from Ram Traders (Local Debtors) and nothing is sold.
        Dim L = R.Run("MixReport", "loadPartyWiseGrpDateRangeSaleAnalysis", 0, "N", 2, #6/17/2024#, 3, #6/17/2024#, 4, "Y", 5, "Y", 6, "Y", 7, "Sales And Sales Return")
        Assert.Equal({"Local Debtors|Unit|0.00|1.00|-1.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(5))).ToArray())
        Assert.Equal("-1.00", R.Footer(4))
        L = R.Run("MixReport", "loadPartyWiseGrpDateRangeSaleAnalysis", 0, "N", 2, #6/17/2024#, 3, #6/17/2024#, 4, "Y", 5, "N", 6, "Y", 7, "Nett Sale")
        Assert.Equal({"Local Debtors|Unit|-1.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(3))).ToArray())
    End Sub

    <Fact>
    Public Sub AMonthOrQuarterHoldsOnlyTheBooksYearsVouchers()
        ' Gita Stores bought 2 Shirt at 700 on 22-Jun-2024 (S/2) and buys 1 more on 20-Jun-2025,
        ' a June of the next year: the first quarter from April 2024 holds only the 2 and their
        ' 1400 (which the quantity layout shows negated, as it shows a sale's amount).
        VoucherFixture.SaveInv(Fx.Co, SALE, "S/25", #6/20/2025#, Fx.Co.Code("Gita Stores"), Fx.Co.Code("GST Sale"), {New Object() {Fx.Co.Code("Shirt"), 1.0, 700.0}}, Nothing)
        Dim L = R.Run("MixReport", "LoadonclickPartywiseGrpQtrSaleAnalysis", 0, "Local Debtors", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal("Gita Stores|2.00|-1,400.00|||||||2.00|-1,400.00", RowOf(L, "Gita Stores"))
        ' Local Debtors in June 2024: 5 + 2 + 2 sold for 3000 + 1400 + 2000, 1 Shirt back for 600,
        ' which the amount adds as the voucher gives it (tran2.v3 keeps the caller's sign).
        L = R.Run("MixReport", "PartywiseGrpQtrSaleAnalysis", 0, "N", 2, "Y", 3, "Y")
        Assert.Equal("Local Debtors|8.00|-7,000.00|||||||8.00|-7,000.00", RowOf(L, "Local Debtors"))
        L = R.Run("MixReport", "PartywiseGrpMonthSaleAnalysis", 0, "N", 2, "Y", 3, "Y")
        Assert.Equal("Local Debtors|||||8.00|-7,000.00" & New String("|"c, 18) & "|8.00|-7,000.00", RowOf(L, "Local Debtors"))
        ' Hari Mills sold 5 Trouser at 750 on 24-Jun-2024 (P/2) and 1 more on 24-Jun-2025.
        VoucherFixture.SaveInv(Fx.Co, PURCHASE, "P/25", #6/24/2025#, Fx.Co.Code("Hari Mills"), Fx.Co.Code("GST Purchase"), {New Object() {Fx.Co.Code("Trouser"), 1.0, 750.0}}, Nothing)
        L = R.Run("MixReport", "loadPurchasePartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Sundry Creditors")
        Assert.Equal("Hari Mills|5.00|3,750.00|||||||5.00|3,750.00", RowOf(L, "Hari Mills"))
    End Sub
End Class

''' <summary>
''' The one-party ledger's reconcile filter, the point ledgers and item versus parameter, on
''' MixReportCompany.
''' </summary>
Public Class LedgerAndPointTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub LedgerWithFullDetailsListsOnlyTheChosenReconcileState()
        ' Nothing of Ram Traders is reconciled: S/1, SR/1, R/1 and CR/1 are all un-reconciled.
        Dim R As New ReportRunner()
        Dim L = R.Run("MixReport", "LoadLedgerAccWiseOneParty", 0, "Ram Traders", 1, F, 2, T, 4, "Full Voucher Details", 11, "Un-Reconciled Entries")
        Assert.Equal({"S/1", "SR/1", "R/1", "CR/1"}, Rows(L).Select(Function(Rw) Rw.Split("|"c)(2)).Where(Function(No) No <> "").ToArray())
        Assert.Empty(Rows(R.Run("MixReport", "LoadLedgerAccWiseOneParty", 0, "Ram Traders", 1, F, 2, T, 4, "Full Voucher Details", 11, "Reconciled Entries")))
        Assert.Equal("Closing Amt. : 1,500.00 Dr", R.Labels("Lbl_Footer4").Text)
    End Sub

    <Fact>
    Public Sub PointLedgersRunOnFromTheOpeningPoints()
        ' Ram Traders: 100 points earned in May; on S/1 (16-Jun) 50 earned and 20 redeemed, each
        ' point worth 1. No screen of this project writes VchPoints.
        Dim S1 As Long = Fx.Co.Code("S/1")
        For Each P As Object() In {New Object() {0, #5/10/2024#, 1, 100.0}, New Object() {S1, #6/16/2024#, 1, 50.0}, New Object() {S1, #6/16/2024#, 2, -20.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO VchPoints (VchCode, VchType, Dated, RefNo, Method, MasterCode1, Points, PerPts, PointsVal) VALUES (?, 9, ?, 'S/1', ?, ?, ?, 1, ?)",
                                               New Object() {P(0), P(1), P(2), Fx.Co.Code("Ram Traders"), P(3), P(3)})
        Next
        Dim Loyalty As ConfigurationInfo.udtLoyalityPoints = AppGlobals.LoyaltyPointsSettings
        Try
            ' Points kept on the account masters.
            AppGlobals.LoyaltyPointsSettings.MaintCustMast = 1
            Dim R As New ReportRunner()
            Dim L = R.Run("MixReport", "LoadPointLedger", 0, "Ram Traders", 1, F, 2, T, 3, "N")
            Assert.Equal({"16-06-2024|S/1||||50.00||150.00", "16-06-2024|S/1|||||20.00|130.00"}, Rows(L))
            Assert.Equal("Closing Point : 130.00", R.Labels("Lbl_Footer2").Text)
        Finally
            AppGlobals.LoyaltyPointsSettings = Loyalty
        End Try
        Dim R2 As New ReportRunner()
        Assert.Equal({"16-06-2024|S/1||50.00|20.00|130.00"}, Rows(R2.Run("MixReport", "LoadPointLedger270224", 0, "Ram Traders", 1, F, 2, T, 3, "N")))
        Assert.Equal("Opening Balance : 100.00", R2.Labels("Lbl_Header5").Text)
        ' The voucher's drill-down without the value columns: its two lines, each with the voucher's totals.
        Assert.Equal({"16-06-2024|S/1||50|-20", "16-06-2024|S/1||50|-20"}, Rows(R2.Run("MixReport", "LoadPointLedger2", 0, "Ram Traders", 1, F, 2, T, 3, "N", 4, CStr(S1))))
    End Sub

    <Fact>
    Public Sub ItemVsParameterListsALineWithoutParameters()
        ' Issue DN/8 (3-Jul) of 2 Kurta, whose line has no parameter rows.
        VoucherFixture.SaveInv(Fx.Co, MATERIAL_ISSUE, "DN/8", #7/3/2024#, Fx.Co.Code("Gita Stores"), 0, {New Object() {Fx.Co.Code("Kurta"), 2.0, 400.0}}, Nothing)
        Assert.Equal({"03-07-2024|DN/8||-2.00|"}, Rows(New ReportRunner().Run("MixReport", "LoadItemVsParameter2", 0, #7/31/2024#, 1, "Kurta", 2, "Main Store")))
    End Sub
End Class

''' <summary>More MixReport reports, each on its own MixReportCompany.</summary>
Public Class LedgerAndColumnarTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub LedgerBalancesFollowTheDateAndCountEachOpeningOnce()
        ' Sales: S/1 5000 Cr (16-06), SR/1 600 Dr (17-06), S/2 1400 Cr (22-06), CR/1 150 Dr (23-06).
        Dim L = R.Run("MixReport", "loadLedgerAccWise2", 0, "ALL", 3, F, 4, T, 5, "Name", 6, "Single Account (Auto)", 12, "N", 13, "Y")
        Assert.Contains("22-06-2024||S/2|Gita Stores| |1,400.00|5,800.00 Cr", Rows(L))
        Assert.Contains("23-06-2024||CR/1|Ram Traders|150.00| |5,650.00 Cr", Rows(L))
        ' Two IGST ledgers, 100 and 50 Dr at the start; 30 and 20 Cr before June, 10 and 5 Cr to
        ' the first in June: 150 - 50 - 15 = 85 Dr.
        Dim C As MasterConfig = Fx.Co.Config
        For Each A As Object() In {New Object() {"IGST A", 100.0}, New Object() {"IGST B", 50.0}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = 118 : Acc.TaxType = 0 : Acc.OpnBal = A(1) : Acc.OpnBalDRCR = 1
            Assert.Equal("Saved", C.SetAccountMaster(Acc, "Admin")) : Fx.Co.Code(A(0)) = C.AfterSaveMasterCode
        Next
        For Each J As Object() In {New Object() {"JX/1", #5/10/2024#, "IGST A", 30.0}, New Object() {"JX/2", #5/11/2024#, "IGST B", 20.0}, New Object() {"JX/3", #6/10/2024#, "IGST A", 10.0}, New Object() {"JX/4", #6/11/2024#, "IGST A", 5.0}}
            VoucherFixture.SaveAcc(Fx.Co, JOURNAL, J(0), J(1), {New Object() {Fx.Co.Code(J(2)), J(3)}, New Object() {Fx.Co.Code("Cash"), -J(3)}}, Nothing)
        Next
        Assert.EndsWith("|85.00 Dr", Rows(R.Run("MixReport", "loadGSTSummary_old1", 0, F, 1, T, 2, "Y", 3, "V")).Single(Function(Rw) Rw.StartsWith("IGST|")))
    End Sub

    <Fact>
    Public Sub PartyColumnarGivesEachPartyOneRow()
        ' Garments sold less returned: Ram Traders 7 - 1 for 5000 - 600, Gita Stores 2 for 1400.
        Dim L = R.Run("MixReport", "loadSalesPartyWiseColumnarAutoConfigured", 0, "ALL", 3, "GROUP", 4, "Garments", 8, F, 9, T, 11, "Main", 12, "Y", 14, "Nett Sale")
        Assert.Equal({"Ram Traders|-6.00|-4,400.00", "Gita Stores|-2.00|-1,400.00"}, Rows(L))
        Assert.Equal("All Party ", R.Labels("Lbl_Header2").Text)
        Assert.Equal("Item Group : Garments", R.Labels("Lbl_Header3").Text)
    End Sub

    <Fact>
    Public Sub OpeningStockByMCValuesEachItemAtItsOwnRate()
        ' Main Store: Shirt 22 at P/1's 450 and Trouser 15.5 at P/2's 750, 9900 + 11625. Shop bought
        ' nothing: only its opening value, 0. With masterbundle rows too, and by the last rate.
        Dim Saved = AppGlobals.InventorySettings
        Try
            For Each M As Integer In {1, 2}
                Dim S = Saved : S.StkValueMethod = M : AppGlobals.InventorySettings = S
                Dim L = R.Run("MixReport", "loadOpeningStockMCWise", 0, "ALL", 3, "ALL", 6, T, 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "Y")
                If M = 1 Then Assert.Equal("Main Store|37.50|0.00|0.00|21,525.00", Row(L, 0))
                Assert.Equal("Shop|6.00|0.00|0.00|0.00", Row(L, 1))
            Next
        Finally
            AppGlobals.InventorySettings = Saved
        End Try
    End Sub
End Class

''' <summary>
''' The columnar sales analyses and the bin stock of one centre, on MixReportCompany: Ram Traders
''' bought 5 Shirt and 2 Trouser (S/1) and sent 1 Shirt back (SR/1), Gita Stores 2 Shirt (S/2),
''' all from Main Store; both are Local Debtors.
''' </summary>
Public Class ColumnarSalesAndBinTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    Private Function Cells(ByVal L As Windows.Forms.ListView, ByVal ParamArray At() As Integer) As String()
        Return Rows(L).Select(Function(S) String.Join("|", At.Select(Function(i) S.Split("|"c)(i)))).ToArray()
    End Function

    <Fact>
    Public Sub ColumnarSalesAddUpOnlyTheShownCustomersAndCentre()
        ' By customer group: one column, Shirt 4 + 2, Trouser 2; none to Sundry Creditors.
        Dim L = R.Run("MixReport", "loadSalesItemGroupWiseColumnarAutoConfigured", 0, "ALL", 2, "GROUP", 3, "Local Debtors", 6, "Date", 8, F, 10, T, 14, "Nett Sale")
        Assert.Equal({"Garments|Pcs|-6.00|-6.00", "Garments|Pcs|-2.00|-2.00"}, Rows(L))
        Assert.Empty(Rows(R.Run("MixReport", "loadSalesItemGroupWiseColumnarAutoConfigured", 0, "ALL", 2, "GROUP", 3, "Sundry Creditors", 6, "Date", 8, F, 10, T, 14, "Nett Sale")))
        L = R.Run("MixReport", "loadSalesItemGroupWiseColumnarAutoConfigured", 0, "ALL", 2, "ALL", 6, "Date", 8, F, 10, T, 13, "Y", 14, "Nett Sale")
        Assert.Equal({"-4.00|-2.00|-6.00", "-2.00||-2.00"}, Cells(L, 2, 3, 4))
        ' One customer: the total is hers alone.
        L = R.Run("MixReport", "loadSalesItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ONE", 5, "Gita Stores", 8, F, 9, T, 11, "Main", 12, "Y", 14, "Nett Sale")
        Assert.Equal({"Shirt|Pcs|-2.00|-1,400.00|-2.00|-1,400.00"}, Rows(L))
        ' S/9: Ram Traders buys 3 more Shirt at 500 from Shop, so his Shirt comes from two centres.
        Dim H = VoucherFixture.NewInvVoucher(Fx.Co, SALE, "S/9", #6/25/2024#, Fx.Co.Code("Ram Traders"), Fx.Co.Code("GST Sale"), {New Object() {Fx.Co.Code("Shirt"), 3.0, 500.0}}, Nothing)
        H.MatCent = Fx.Co.Code("Shop") : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
        Assert.True(New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True) > 0)
        L = R.Run("MixReport", "loadSalesItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 8, F, 9, T, 11, "Main", 12, "Y", 14, "Nett Sale")
        Assert.Equal("Shirt|Pcs|-7.00|-3,900.00|-2.00|-1,400.00|-9.00|-5,300.00", Row(L, 0))
        Assert.Equal({"-7.00|-2.00|-9.00", "-2.00||-2.00"}, Cells(R.Run("MixReport", "loadSalesItemGroupWiseColumnarAutoConfigured", 0, "ALL", 2, "ALL", 6, "Date", 8, F, 10, T, 14, "Nett Sale"), 2, 3, 4))
        ' Main Store alone: S/9 is left out of the total too.
        L = R.Run("MixReport", "loadSalesItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 6, "Y", 7, "Main Store", 8, F, 9, T, 11, "Main", 12, "Y", 14, "Nett Sale")
        Assert.Equal("Shirt|Pcs|-4.00|-2,400.00|-2.00|-1,400.00|-6.00|-3,800.00", Row(L, 0))
        Assert.Equal({"-4.00|-2.00|-6.00", "-2.00||-2.00"}, Cells(R.Run("MixReport", "loadSalesItemGroupWiseColumnarAutoConfigured", 0, "ALL", 2, "ALL", 4, "Y", 5, "Main Store", 6, "Date", 8, F, 10, T, 14, "Nett Sale"), 2, 3, 4))
    End Sub

    <Fact>
    Public Sub BinStockOfOneCentreCountsOnlyThatCentre()
        ' The bin the voucher screens put each line in. Before 25-Jun Shop holds what ST/1 brought:
        ' Shirt 4 (1800) and Trouser 2 (1600); Main Store holds 22 more in the same bin.
        DatabaseHandles.Connection2.Execute("UPDATE MasterBinItem SET MasterCode2 = " & Fx.Co.Code("Rack A"))
        Dim L = R.Run("MixReport", "loadBinWiseItemWiseOpen", 0, #6/25/2024#, 1, "ALL", 4, "Under MC", 5, "Shop", 8, "N", 9, "Y", 12, "Y")
        Assert.Equal({"Rack A|Pcs|6.00|566.67|3,400.00"}, Rows(L))
        Assert.Equal("||6.00||3,400.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
    End Sub
End Class

''' <summary>
''' Stock by centre for one item, the GST payable row, the group closing stock's footer and the
''' bundle ledger of one centre, on MixReportCompany.
''' </summary>
Public Class StockByCentreTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub StockByCentreKeepsToTheItemAndFootsItsRows()
        ' Main Store holds Shirt 22 (and Trouser 15.5): one item counts only its own stock.
        Assert.StartsWith("Main Store|22.00|", Row(R.Run("MixReport", "loadClosingStockMCWise2", 0, "ONE", 2, "Shirt", 3, "ALL", 6, T, 7, "Name", 8, "Main", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 13, "Y"), 0))
        ' At the latest purchase rate in Main Store: Shirt 22 x 450, Trouser 15.5 x 750 (P/2); the footer adds the rows.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.StkValueMethod = 1
            Dim L = R.Run("MixReport", "loadGroupClsstk", 0, T, 1, "Garments", 2, "ALL", 3, "ONE", 4, "Main Store", 5, "N", 6, "Y")
            Assert.Equal({"Shirt|Item|22.00|Pcs|9,900.00", "Trouser|Item|15.50|Pcs|11,625.00"}, Rows(L))
            Assert.Equal("||37.50||21,525.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub

    <Fact>
    Public Sub GstPayableShowsACarriedCreditAsNegative()
        ' June: input CGST and SGST 1245 each against output 348 each, so 897 of each is carried forward.
        Assert.Contains("GST Payable|-14,950.00|0.00|-897.00|-897.00", Rows(R.Run("MixReport", "loadGSTTaxCal", 0, F, 1, T)))
    End Sub

    <Fact>
    Public Sub BundleLedgerOfOneCentre()
        ' P/1's Shirt line in Main Store as a bundle line, which the bundle screen outside this project writes.
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterBundle (VchCode, VchType, VchNo, VchItemSrno, GridSN, Dated, ItemCode, MCCode, BinCode, SrNo, GridItemCode, MainQty, MainUnit, MainPrice) VALUES (" &
            Fx.Co.Code("P/1") & ", 2, 'P/1', 1, 1, '2024-06-15', " & Fx.Co.Code("Shirt") & ", " & Fx.Co.Code("Main Store") & ", 0, 1, " & Fx.Co.Code("Shirt") & ", 20, " & Fx.Co.Code("Pcs") & ", 450)")
        Try
            ' Main Store's opening 10 Shirt, then P/1's 20 at 450.
            Dim L = R.Run("MixReport", "loadBundlingItemsStockLedgerbundle", 0, "Shirt", 1, "ONE", 3, "Main Store", 4, "ALL", 7, F, 8, T, 9, "name", 10, "Main", 11, "Y")
            Assert.Equal({"15-06-2024||P/1|20.00|450.00|9,000.00||||30.00"}, Rows(L))
            Assert.Equal("All Bin, Opn Bal : 10.00(Pcs)/-", R.Labels("Lbl_Header3").Text)
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM MasterBundle WHERE VchNo = 'P/1'")
        End Try
    End Sub
End Class

''' <summary>
''' The bank's entries of all kinds, on MixReportCompany: each amount counts once in the footer.
''' </summary>
Public Class BankEntriesFooterTests
    Implements IClassFixture(Of MixReportCompany)

    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
    End Sub

    <Fact>
    Public Sub BankEntriesFootEachAmountOnce()
        ' Rows: PY/1 withdrawal 5000 (bank 5000); J/1 Purchase 300 out and Cash 200 in (bank 100); C/1 deposit 1000 (bank 1000).
        R.Run("MixReport", "LoadBankAllEntries17sep", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 4, "Y", 5, "Y", 6, "All Entries")
        Assert.Equal({"1,200.00", "5,300.00", "6,100.00"}, {R.Footer(4), R.Footer(5), R.Footer(7)})
    End Sub
End Class

''' <summary>
''' The group opening stock valued by the latest purchases, on MixReportCompany with one more sale.
''' </summary>
Public Class GroupOpeningStockValueTests
    Implements IClassFixture(Of MixReportCompany)

    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
    End Sub

    <Fact>
    Public Sub LatestPurchasesValueOnlyTheStockLeft()
        ' S/9 sells 10 Trouser on 1-Jul, leaving 5.5 in Main Store: P/2's 5 at 750, then 0.5 of P/1's 10 at 800.
        VoucherFixture.SaveInv(Fx.Co, SALE, "S/9", #7/1/2024#, Fx.Co.Code("Ram Traders"), Fx.Co.Code("GST Sale"), {New Object() {Fx.Co.Code("Trouser"), 10.0, 900.0}}, Nothing)
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.StkValueMethod = 0
            Dim L = R.Run("MixReport", "loadGroupOpnstk", 0, #7/2/2024#, 1, "Garments", 2, "N", 3, "ONE", 4, "Main Store", 5, "N", 6, "Y")
            ' Shirt 22: P/1's 20 at 450 and 2 of the opening 10 worth 4500.
            Assert.Equal({"Shirt|Item|22.00|Pcs|9,900.00", "Trouser|Item|5.50|Pcs|4,150.00"}, Rows(L))
            Assert.Equal("14,050.00", R.Footer(4))
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub
End Class

''' <summary>The stock activity of an item sold below its cost, on MixReportCompany with one more sale.</summary>
Public Class StockActivityLossTests
    Implements IClassFixture(Of MixReportCompany)

    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub ALossShowsAsANegativeProfit()
        ' S/9 sells 1 Trouser at 500 on 1-Jul; by then 17.5 Trouser are worth 13750 (5.5 at 800,
        ' 10 at 800 from P/1, 2 sold and 1 sent back at 800, 5 at 750 from P/2), 785.71 each.
        VoucherFixture.SaveInv(Fx.Co, SALE, "S/9", #7/1/2024#, Fx.Co.Code("Ram Traders"), Fx.Co.Code("GST Sale"), {New Object() {Fx.Co.Code("Trouser"), 1.0, 500.0}}, Nothing)
        Dim L = R.Run("MixReport", "loadStockActivity", 0, #7/1/2024#, 1, #7/31/2024#, 2, "Y")
        Assert.EndsWith("|500.00|785.71|-285.71", RowOf(L, "Trouser"))
        Assert.Equal("-285.71", R.Footer(16))
        ' The other form costs it at the opening rate alone: (4400 + 8000 + 3750 - 800) / 19.5
        ' less the 2 sold leaves 17.5 worth 13775.64, 787.18 each.
        L = R.Run("MixReport", "loadStockActivity_123565", 0, #7/1/2024#, 1, #7/31/2024#, 2, "Y")
        Assert.EndsWith("|500.00|787.18|-287.18", RowOf(L, "Trouser"))
        Assert.Equal("-287.18", R.Footer(16))
    End Sub
End Class

''' <summary>
''' A bank opening without a second account, the group closing stock of one centre, before a
''' bundle and of an item without stock, and the stock status of moved items only, on MixReportCompany.
''' </summary>
Public Class OpeningsAndStockFiltersTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Fx As MixReportCompany
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
        Fx = Fixture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub BankEntriesListAnOpeningWithoutASecondAccount()
        ' An opening deposit of 300 on 10-Jun that names no other account (the bank reconciliation screen keeps these).
        AccountingVoucherUDT.RunParamQuery("INSERT INTO BankRCOpn (SrNo, MasterCode1, V1, Type, Narration, Vchno, EntryDate, InstType, InstNo, Status) VALUES (9, ?, 300, 0, 'Cheque deposit', 'OB/9', ?, '3', '000125', 0)",
            New Object() {Fx.Co.Code("Bank"), #6/10/2024#})
        Try
            Dim L = R.Run("MixReport", "LoadBankAllEntries2", 0, "Bank", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Name", 4, "Y", 5, "Y")
            Assert.Equal("10-06-2024|Opn|OB/9||300.00||||Cheque deposit|CHQ|000125", Row(L, 0))
            ' With C/1's 1000.
            Assert.Equal("1,300.00", R.Footer(4))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM BankRCOpn WHERE Vchno = 'OB/9'")
        End Try
    End Sub

    <Fact>
    Public Sub GroupClosingStockKeepsToTheCentreAndTheDate()
        ' On 17-Jun in Main Store: Shirt 10 + 20 (P/1) - 5 (S/1) + 1 (SR/1), Trouser 5.5 + 10 - 2 - 1 (PR/1).
        Dim L = R.Run("MixReport", "loadGroupClsstk1", 0, #6/17/2024#, 1, "Garments", 2, "Y", 3, "ONE", 4, "Main Store", 7, "Y")
        Assert.Equal({"Shirt|Item|26|Pcs", "Trouser|Item|12.5|Pcs"}, Rows(L).Skip(1).Select(Function(Rw) String.Join("|", Rw.Split("|"c).Take(4))).ToArray())
        ' A bundle of 20 Shirt on 15-Jun (the bundle screen outside this project writes it) is not yet stock on 14-Jun.
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterBundle (VchCode, VchType, VchNo, VchItemSrno, GridSN, Dated, ItemCode, MCCode, BinCode, SrNo, GridItemCode, MainQty, MainUnit, MainPrice, GrdTag_GrdAmount) VALUES (" &
            Fx.Co.Code("P/1") & ", 2, 'P/1', 1, 1, '2024-06-15', " & Fx.Co.Code("Shirt") & ", " & Fx.Co.Code("Main Store") & ", 0, 1, " & Fx.Co.Code("Shirt") & ", 20, " & Fx.Co.Code("Pcs") & ", 450, 9000)")
        Try
            Assert.StartsWith("Shirt|Item|10|Pcs|", Row(R.Run("MixReport", "loadGroupClsstk1", 0, #6/14/2024#, 1, "Garments", 2, "Y", 3, "ALL", 7, "Y"), 1))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM MasterBundle WHERE VchNo = 'P/1'")
        End Try
        ' Kurta has no stock by 17-Jun; its row opens Kurta's ledger.
        L = R.Run("MixReport", "loadGroupClsstk1", 0, #6/17/2024#, 1, "Kurtas", 2, "N", 3, "ALL", 7, "Y")
        Assert.Equal({"Kurta|Item|0|Pcs|0"}, Rows(L))
        Assert.StartsWith("StockLedgerItemWise;Kurta;", CStr(L.Items(0).Tag))
    End Sub

    <Fact>
    Public Sub StockStatusOfMovedItemsLeavesOutTheOpeningInEachUnit()
        ' June in the main unit, openings left out: Shirt in 20 (P/1), out 5 + 2 - 1 (S/1, S/2, SR/1);
        ' Trouser in 10 + 5 - 1 (P/1, P/2, PR/1), out 2 (S/1).
        Dim L = R.Run("MixReport", "loadStockStatusDetailes2", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "MOVED ONLY", 10, "N", 11, "N", 12, "N", 16, "Main")
        Assert.Equal({"Shirt|Pcs|0.00|20.00|6.00|14.00", "Trouser|Pcs|0.00|14.00|2.00|12.00"}, Rows(L))
        ' In all units with prices each figure stands under its heading: Shirt's 20 in at 450 (P/1).
        L = R.Run("MixReport", "loadStockStatusDetailes2", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "MOVED ONLY", 10, "N", 11, "Y", 12, "N", 16, "All")
        Dim Heads As String() = Columns(L).Split("|"c), Shirt As String() = RowOf(L, "Shirt").Split("|"c)
        Assert.Equal({"20.00", "450.00", "9,000.00", "9,000.00", "6.00", "14.00"}, {"Qty. In(Main)", "Price(Main)", "Amt. In(Main)", "Amt. In(Sub)", "Qty. Out(Main)", "Cl. Qty(Main)"}.Select(Function(H) Shirt(Array.IndexOf(Heads, H, Array.IndexOf(Heads, "Qty. In(Main)")))).ToArray())
    End Sub
End Class

''' <summary>
''' Bill-wise profitability and the payables of all accounts, on MixReportCompany.
''' </summary>
Public Class BillProfitAndPayablesTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub BillWiseProfitIsEachBillsSalesLessItsCost()
        ' Shirt from Main Store: S/1 5 at 600 and S/2 2 at 700, each bill with its own sales.
        Dim L = R.Run("MixReport", "loadProfitabilityBillWise2", 0, "ONE", 2, "Main Store", 3, "--All Series--", 4, "Name", 5, #6/1/2024#, 6, #6/30/2024#, 7, "Y")
        Dim Shirt = Rows(L).Where(Function(S) S.Contains("|Shirt|")).Select(Function(S) S.Split("|"c)).ToArray()
        Assert.Equal({"3,000.00", "1,400.00"}, Shirt.Select(Function(C) C(6)).ToArray())
        For Each C In Shirt
            Assert.Equal(CDbl(C(6)) - CDbl(C(7)), CDbl(C(8)))
        Next
    End Sub

    <Fact>
    Public Sub PayablesOfAllAccountsListTheBillsOwed()
        ' Owed: P/1 19240 to Shyam and Sons, P/2 4200 to Hari Mills, SR/1 672 to Ram Traders; not the sales.
        Dim L = R.Run("MixReport", "LoadBillsPayable2", 0, "ALL", 3, "ALL", 7, #4/1/2024#, 8, #6/30/2024#, 9, #6/30/2024#, 10, "Name", 11, 0, 14, "N", 15, "N", 17, "N", 18, "N", 21, "N")
        Assert.Equal({"Hari Mills|P/2| 4,200.00", "Ram Traders|SR/1| 672.00", "Shyam and Sons|P/1| 19,240.00"},
                     Rows(L).Where(Function(S) Not S.StartsWith("Total")).Select(Function(S) String.Join("|", S.Split("|"c)(0), S.Split("|"c)(1), S.Split("|"c)(4))).ToArray())
    End Sub
End Class

''' <summary>
''' The production variance in all three units, on MixReportCompany: WO/1 asks for 6 Shirt and
''' 2 Blue Kurta by Stitching, SJ/1 makes 2 Shirt and 1 Kurta.
''' </summary>
Public Class ProductionVarianceInAllUnitsTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EveryUnitBlockKeepsItsColumns()
        Dim L = R.Run("MixReport", "loadGWorkOrderStatement", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#, 9, "All", 23, "All")
        Assert.Equal("Item|Main Unit|Qty. as Per Bom Generated|Qty. as Per Bom Consumed|Issued Qty|Variance Qty|Alt Unit|Qty. as Per Bom Generated|Qty. as Per Bom Consumed|Issued Qty|Variance Qty|Sub Unit|Qty. as Per Bom Generated|Qty. as Per Bom Consumed|Issued Qty|Variance Qty|Variance %(per.)", Columns(L))
        ' Kurta (its alternate and sub unit Pcs): 2 asked, 1 made, so issued -1 and 1 pending,
        ' 1 / -1 = -100%; nothing in the other units.
        Assert.Equal("Kurta|Pcs|2.00||-1.00|1.00|Pcs|0.00||0.00|0.00|Pcs|0.00||0.00|0.00|-100.00", RowOf(L, "Kurta"))
    End Sub
End Class

''' <summary>
''' The items generated on work orders by size (the third parameter), on MixReportCompany: WO/1's
''' 2 Blue Kurta by Stitching, given size M here.
''' </summary>
Public Class ItemGeneratedBySizeTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner()
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EachSizeHasItsColumn()
        ' Three parameters for all items (the configuration screen), and WO/1's Kurta line with its
        ' size as the work order screen keeps it; neither is written by this project.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2, P3) VALUES (-1, 3, 'Colour', 'Shade', 'Size')")
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET Para3 = 'M' WHERE RefCode = 8")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, VchNo, VchDate, Dated, ItemCode, ItemSrNo, SrNo, Para1, Para2, Para3, MainQty, ProcessCode) VALUES (?, 30, 'WO/1', ?, ?, ?, 3, 1, 'Blue', '', 'M', 2, ?)",
            New Object() {Co.Code("WO/1"), #6/18/2024#, #6/18/2024#, Co.Code("Kurta"), Co.Code("Stitching")})
        Try
            Dim L = R.Run("MixReport", "StockJobCardParm", 0, "ALL", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#)
            Assert.Equal("Date|W/O No|style|Process|Colour|Shade|Size()|Size(M)|Total Qty.", Columns(L))
            ' The 2 Kurta under size M, none under the empty size.
            Assert.Equal({"18-06-2024|WO/1|Kurta|Stitching|Blue|||2|2"}, Rows(L))
            Assert.Equal("|||||||2.00|2.00", String.Join("|", R.Footer.Take(L.Columns.Count)))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE ItemGrpCode = -1")
            DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET Para3 = '' WHERE RefCode = 8")
            DatabaseHandles.Connection2.Execute("DELETE FROM ItemParameterDetails WHERE VchNo = 'WO/1'")
        End Try
    End Sub
End Class

''' <summary>
''' The purchase columnar analyses by account group and with opening items, on MixReportCompany, with
''' P/3 (24-Jun) of 2 Trouser at 750 from Hari Mills into Shop, beside P/2's 5 into Main Store.
''' </summary>
Public Class PurchaseColumnarTwoStoresTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub ASuppliersCellAddsUpBothStores()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/3", #6/24/2024#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 2.0, 750.0}}, Nothing)
        H.MatCent = Co.Code("Shop") : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
        ' Hari Mills, the one supplier of Sundry Creditors: 5 + 2 Trouser.
        Dim L = R.Run("MixReport", "loadPurchaseItemWiseColumnar1", 0, "ALL", 3, "GROUP", 4, "Sundry Creditors", 8, #6/1/2024#, 9, #6/30/2024#, 11, "Main", 12, "N", 14, "Nett Purchase")
        Assert.Equal({"Trouser|Pcs|7.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(3))).ToArray())
        ' By item group, opening items asked for too.
        L = R.Run("MixReport", "loadPurchaseItemGroupWiseColumnarAutoconfigured", 0, "ALL", 2, "ALL", 6, "Date", 8, #6/1/2024#, 10, #6/30/2024#, 11, "Main", 12, "N", 13, "Y", 14, "Nett Purchase")
        ' Garments' Shirt: 20 from Shyam and Sons (P/1); Trouser: 10 - 1 (PR/1) from Shyam and Sons, 5 + 2 from Hari Mills.
        Assert.Equal({"Garments|Pcs|20.00||20.00", "Garments|Pcs|9.00|7.00|16.00"}, Rows(L))
    End Sub
End Class

''' <summary>
''' The purchase columnar analyses in the alternate unit, on MixReportCompany, with P/3 (24-Jun) of 2
''' Trouser (0.2 Box) at 750 from Hari Mills.
''' </summary>
Public Class PurchaseColumnarAlternateUnitTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub TotalQtyIsInTheChosenUnit()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/3", #6/24/2024#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 2.0, 750.0}}, Nothing)
        H.GridInfo(0).AltUnit = Co.Code("Box") : H.GridInfo(0).AltQty = 0.2 : H.GridInfo(0).udtVchItemMCBinRef(0).AltQty = 0.2
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        ' Of Trouser's purchases only P/3 is stored in Box (0.2); in Pcs the total is 9 + 5 + 2.
        ' Item, Shyam and Sons, Hari Mills, Total Qty.
        Dim L = R.Run("MixReport", "loadPurchaseItemWiseColumnarAutoConfigured", 0, "ALL", 3, "ALL", 8, #6/1/2024#, 9, #6/30/2024#, 11, "Alternate", 12, "Y", 13, "Y", 14, "Nett Purchase")
        Assert.Equal("Trouser|0.00|0.20|0.20", String.Join("|", RowOf(L, "Trouser").Split("|"c).Where(Function(C, i) i Mod 2 = 0)))
        ' Item, Hari Mills, Total Qty.
        L = R.Run("MixReport", "loadPurchaseItemWiseColumnarforone", 0, "ONE", 2, "Trouser", 3, "ONE", 5, "Hari Mills", 8, #6/1/2024#, 9, #6/30/2024#, 11, "Alternate", 12, "Y", 14, "Nett Purchase")
        Assert.Equal("Trouser|0.20|0.20", String.Join("|", RowOf(L, "Trouser").Split("|"c).Where(Function(C, i) i Mod 2 = 0)))
    End Sub
End Class

''' <summary>
''' The purchase return register by account group, on MixReportCompany: PR/1 (17-Jun, 896) is Shyam
''' and Sons', an account of Local Debtors, a group under Sundry Debtors.
''' </summary>
Public Class PurchaseReturnRegisterGroupTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub AGroupListsTheReturnsOfItsAccounts()
        Dim Row As String = "17-06-2024|PR/1|Shyam and Sons|07AAACR1234A1Z5|GST Purchase|896.00"
        Assert.Equal({Row}, Rows(R.Run("MixReport", "loadPurchaseReturnRegister2", 0, "GROUP", 1, "Local Debtors", 3, "ALL", 5, "--All Series--", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "Y", 17, "N")))
        ' The accounts of the groups under the chosen one count too; Sundry Creditors has none of them.
        Assert.Equal({Row}, Rows(R.Run("MixReport", "loadPurchaseReturnRegister2", 0, "GROUP", 1, "Sundry Debtors", 3, "ALL", 5, "--All Series--", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "Y", 17, "N")))
        Assert.Empty(Rows(R.Run("MixReport", "loadPurchaseReturnRegister2", 0, "GROUP", 1, "Sundry Creditors", 3, "ALL", 5, "--All Series--", 6, #6/1/2024#, 7, #6/30/2024#, 8, "Name", 9, "Y", 17, "N")))
    End Sub
End Class
