Imports GALRAZO

''' <summary>
''' The tax and analysis reports of VATReportModule, GSTRepModule, TDSTCSRepModule,
''' SaleAnalysRepModule and PurAnalysRepModule, run as a report window runs them, on VoucherFixture's
''' company with its June 2024 vouchers (P/1 purchase of 20 Shirt at 450 and 10 Trouser at 800 from
''' Shyam and Sons, S/1 sale of 5 Shirt at 600 and 2 Trouser at 1000 to Ram Traders, SR/1 return of
''' 1 Shirt, PR/1 return of 1 Trouser, all at GST 6% + 6%), plus: the company record (financial
''' year and books from 1-Apr-2024, English dates), the report working file and the Nepali dates
''' (CreateCompDB.TmpDatabase), TDS category Contractors (limit 30000) with a deduction of 100 from
''' Shyam and Sons' payment PY/1 of 5000 and its deposit by contra C/1, TCS of 40 collected on Ram
''' Traders' receipt R/1 (the three saved again with their TDS or TCS details, as the voucher window
''' saves them) and Shyam and Sons' GSTR-2A invoice P/1. Nothing in the program writes MasterTDSConfig,
''' Master2 or GST2ASummary (screens and the GST portal import outside this project do), so those
''' rows are inserted.
''' Dates show in the form the reports build their Jet date literals from (dd-MMM-yyyy).
''' </summary>
Public Class TaxReportsCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        Dim Category As New MasterConfig.udtMasterGeneral
        Category.Name = "Contractors" : Category.PrintName = Category.Name : Category.MasterType = 201
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Category, "Admin"))
        Co.Code("Contractors") = Co.Config.AfterSaveMasterCode
        ' Reference T/1: 100 (2%) deducted on 21-Jun from PY/1's 5000, deposited on 7-Jul by challan CH-7.
        Dim Shyam As Long = Co.Code("Shyam and Sons"), Bank As Long = Co.Code("Bank")
        For Each T As Object() In {New Object() {1, "PY/1", PAYMENT, VoucherFixture.JunDate.AddDays(6), New Object() {New Object() {Shyam, -5000.0}, New Object() {Bank, 5000.0}}, #6/21/2024#, 5000.0, ""},
                                   New Object() {2, "C/1", CONTRA, VoucherFixture.JunDate.AddDays(7), New Object() {New Object() {Bank, -1000.0}, New Object() {Co.Code("Cash"), 1000.0}}, #7/7/2024#, 0.0, "CH-7"}}
            Dim Tds As New AccountingVoucherUDT.udtAccTDS
            Tds.Method = T(0) : Tds.RefNo = "T/1" : Tds.RefCode = 1 : Tds.SrNo = 1 : Tds.MasterCode1 = Shyam : Tds.Mastercode2 = Co.Code("Contractors")
            Tds.EntryDate = T(5) : Tds.DateOfCr = T(5) : Tds.VchAmt = T(6) : Tds.TDSRate = 2 : Tds.TDSAmt = 100 : Tds.ChalanNo = T(7) : Tds.Quater = 1
            VoucherFixture.SaveAcc(Co, T(2), T(1), T(3), T(4), Nothing, Co.Code(T(1)), {Tds})
        Next
        ' Shyam and Sons deducted at payment (Master2 V10 = 2), Contractors' limit of 30000 a year for payees of category 0.
        DatabaseHandles.Connection2.Execute("UPDATE Master2 SET V10 = 2 WHERE Code = " & Co.Code("Shyam and Sons"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterTDSConfig (MasterCode, Dated, SNo, PayeeCategory, ThreasHoldLimit, TDSWithPAN, TDSWithoutPAN) VALUES (" & Co.Code("Contractors") & ", #01-Apr-2024#, 1, 0, 30000, 2, 20)")
        ' Reference C/1: 40 (1%) collected under 206C (A) on R/1's 4000 from Ram Traders, 4040 in all;
        ' R/1 saved with it twice, as the voucher window saves a change (the second replaces its row).
        Dim Ram As Long = Co.Code("Ram Traders")
        Dim Tcs As New AccountingVoucherUDT.udtAccTCS
        Tcs.Method = 1 : Tcs.RefNo = "C/1" : Tcs.MasterCode1 = Ram : Tcs.MasterCode2 = Ram : Tcs.EntryDate = #6/21/2024# : Tcs.DateOfCredit = #6/21/2024#
        Tcs.VchAmt = 4000 : Tcs.TCSRate = 1 : Tcs.TCSAmt = 40 : Tcs.OtherAmt = 4040 : Tcs.CategoryCode = "206C" : Tcs.SubCategoryCode = "A"
        For I As Integer = 1 To 2
            VoucherFixture.SaveAcc(Co, RECEIPT, "R/1", VoucherFixture.JunDate.AddDays(6), {New Object() {Co.Code("Cash"), -4000.0}, New Object() {Ram, 4000.0}}, {VoucherFixture.NewBill(Ram, "Adj. Ref.", "S/1", 2, 4000.0)}, Co.Code("R/1"), Nothing, {Tcs})
        Next
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, InvType, TotalAmt) VALUES (1, '07AAACR1234A1Z5', #15-Jun-2024#, 'P/1', 'R', 0)")
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, TotalAmt, TaxableAmt, TaxRate, CGST, SGST) VALUES (2, '07AAACR1234A1Z5', #15-Jun-2024#, 'P/1', 19040, 17000, 12, 1020, 1020)")
        Call New CreateCompDB().TmpDatabase(TmpName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        If AuditConnection.State = 1 Then AuditConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class

Public Class TaxAndAnalysisReportTests
    Implements IClassFixture(Of TaxReportsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner()

    Public Sub New(ByVal Fixture As TaxReportsCompany)
        Co = Fixture.Co
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs report Proc of class [Module] as a report window does (see ReportRunner), the unset filters "N".</summary>
    Private Function Run(ByVal [Module] As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run([Module], Proc, Filters) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

    ''' <summary>The column headings joined by "|".</summary>
    Private Shared Function Heads(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
    End Function

    ''' <summary>The footer totals from Index on, joined by "|".</summary>
    Private Function Foot(ByVal Index As Integer, ByVal Count As Integer) As String
        Return String.Join("|", Footer.Skip(Index).Take(Count))
    End Function
    ' ---------------------------------------------------------------- Sale analysis
    <Fact>
    Public Sub ItemWiseSalesDateRangeListsEachItemsSalesAndReturns()
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise2", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y", 19, "Sales Only")
        Assert.Equal("Standard - Date/Voucher - Wise", Labels("LableHading").Text)
        Assert.Equal("Item Name|Unit|Sale Qty|Sales Amt|Avg Price|GST Amt (Sale)|No. of vch (Sale)", Heads(List))
        Assert.Equal("Shirt|Pcs|5.00|3,000.00|600.00|360.00|1.00", RowOf(List, "Shirt"))
        Assert.Equal("Trouser|Pcs|2.00|2,000.00|1,000.00|240.00|1.00", RowOf(List, "Trouser"))
        Assert.Equal("7.00|5,000.00", Foot(2, 2))

        List = Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise2", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y", 19, "Sales Return Only")
        Assert.Equal("Shirt|Pcs|1.00|600.00|600.00|72.00|1.00", Row(List, 0))

        ' The item sale report of the other layout, sales and returns side by side.
        List = Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise3", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y", 19, "Sales And Sales Return")
        Assert.Equal("Item Wise Sales (Date Range)", Labels("LableHading").Text)
        Assert.Equal("Trouser|Pcs|2.00|0.00|2.00|2,000.00|0.00|2,000.00|1,000.00|240.00|0.00|1.00|0.00", RowOf(List, "Trouser"))
        Assert.Equal("7.00|1.00", Foot(2, 2))

        Assert.Equal(0, Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise2", 0, "ONE", 2, "Shirt", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, #7/1/2024#, 13, #7/31/2024#, 14, "Name", 15, "Main", 16, "Y", 19, "Sales Only").Items.Count)
    End Sub

    <Fact>
    Public Sub PartyWiseSalesByMonthAndQuarterTotalTheYear()
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Month", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "June", 11, "Name", 12, "Main", 13, "Y")
        Assert.Equal("Account Name|Main Unit|April Qty.|April Amt.|May Qty.|May Amt.|June Qty.|June Amt.|Total Qty|Total Amt", Heads(List))
        ' June's 7 sold less 1 returned, at 5000 less 600.
        Assert.Equal("Ram Traders|Pcs|0.00|0.00|0.00|0.00|6.00|4,400.00|6.00|4,400.00", Row(List, 0))
        Assert.Equal(0, Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Month", 0, "ONE", 2, "Ram Traders", 3, "ALL", 6, "ALL", 9, "April", 10, "May", 11, "Name", 12, "Main", 13, "Y").Items.Count)

        List = Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Month11", 0, "ALL", 3, "ALL", 6, "ALL", 9, #4/1/2024#, 10, #3/31/2025#, 11, "Name", 12, "Main", 13, "N", 14, "Y")
        Assert.StartsWith("Ram Traders|||||6.00|4,400.00|", Row(List, 0))
        Assert.EndsWith("|6.00|4,400.00", Row(List, 0))
        ' The sale and its return are two vouchers of June: the footer counts each once.
        Assert.Equal("6.00|4,400.00", Foot(5, 2))
        Assert.Equal("6.00|4,400.00", Foot(25, 2))
        ' A July sale to Ram Traders without item lines has no quantity or amount: the report still runs, June as it was.
        Dim S3 As Long = VoucherFixture.SaveInv(Co, SALE, "S/3", #7/10/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {}, Nothing)
        Try
            List = Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Month11", 0, "ALL", 3, "ALL", 6, "ALL", 9, #4/1/2024#, 10, #3/31/2025#, 11, "Name", 12, "Main", 13, "N", 14, "Y")
            Assert.StartsWith("Ram Traders|||||6.00|4,400.00|", Row(List, 0))
            Assert.EndsWith("|6.00|4,400.00", Row(List, 0))
        Finally
            For Each Tbl As String In {"Tran2", "MasterOpening", "BillSettlement", "VchTransport", "Tran1"}
                DatabaseHandles.Connection2.Execute("DELETE FROM " & Tbl & " WHERE VchCode = " & S3)
            Next
        End Try

        List = Run("SaleAnalysRepModule", "loadSale_Analysis_ItemWise_Quaterly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Item Basic Amount")
        Assert.Equal("Shirt|Pcs|4.00|2,400.00|0|0|0|0|0|0|4.00|2,400.00", Row(List, 0))
        Assert.Equal("Trouser|Pcs|2.00|2,000.00|0|0|0|0|0|0|2.00|2,000.00", Row(List, 1))
        Assert.Equal(0, Run("SaleAnalysRepModule", "loadSale_Analysis_ItemWise_Quaterly", 0, "ONE", 2, "Nobody", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Item Basic Amount").Items.Count)
    End Sub

    <Fact>
    Public Sub ItemGroupWiseSalesNetTheGroupsSalesAndReturns()
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSalesItemGroupWiseStandardDateRange1", 0, "Y", 1, "Main Store", 2, F, 3, T, 4, "Y", 5, "Name", 6, "Y", 7, "Y", 8, "Y", 9, "Nett Sale", 10, "Y")
        Assert.Equal("Item Group Wise Sales (Date Range)", Labels("LableHading").Text)
        ' One sale voucher and one return: 7 - 1 pieces for 5000 - 600.
        Assert.StartsWith("Garments|Units|6.00|4,400.00|733.33|", RowOf(List, "Garments"))
        Assert.EndsWith("|1.00|1.00", RowOf(List, "Garments"))
        ' Listing only the groups that sold gives the same row: 12% GST, 600 on the sale and 72 on its return, above zero as their amounts.
        Dim AllGroups As String = RowOf(List, "Garments")
        List = Run("SaleAnalysRepModule", "loadSalesItemGroupWiseStandardDateRange1", 0, "Y", 1, "Main Store", 2, F, 3, T, 4, "Y", 5, "Name", 6, "Y", 7, "N", 8, "Y", 9, "Nett Sale", 10, "Y")
        Assert.Equal("Garments|Units|6.00|4,400.00|733.33|600.00|72.00|1.00|1.00", AllGroups)
        Assert.Equal(AllGroups, RowOf(List, "Garments"))
        Assert.Equal("600.00|72.00", Foot(5, 2))

        List = Run("SaleAnalysRepModule", "loadSalesItemGroupWiseStandardMonthly", 0, "Y", 1, "Main Store", 2, "ALL", 3, "Garments", 4, "N", 5, "N")
        Assert.Equal("Garments|||6.00||||||||||6.00", RowOf(List, "Garments"))

        List = Run("SaleAnalysRepModule", "loadSalesItemGroupWiseStandardQuarterly", 0, "Y", 1, "Main Store", 2, "N", 3, "Y", 4, "Y", 7, "Garments")
        Assert.Equal("Garments|6.00|4,400.00|||||||6.00|4,400.00", RowOf(List, "Garments"))
        Assert.Equal("General|||||||||0.00|0.00", RowOf(List, "General"))
    End Sub

    <Fact>
    Public Sub ItemAndPartyCrossAnalysesShowEachPartysItems()
        ' Summarized over every party, price and amount from the items' basic amounts.
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadAllPartyAllItemSaleAnalysis", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Summarized")
        Assert.Equal("Item Name|Qty|Unit|Price|Amount", Heads(List))
        Assert.Equal("Shirt|4.00|Pcs|600.00|2,400.00", Row(List, 0))
        Assert.Equal("Trouser|2.00|Pcs|1,000.00|2,000.00", Row(List, 1))
        List = Run("SaleAnalysRepModule", "loadAllPartyAllItemSaleAnalysis", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Detailed")
        Assert.Equal("*******  Ram Traders  *******  ||||", Row(List, 0))
        Assert.Equal("Shirt|4.00|Pcs|600.00|2,400.00", Row(List, 1))

        List = Run("SaleAnalysRepModule", "loadAllItemAllPartySaleAnalysis", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "N", 7, "N", 8, "ItemWise")
        Assert.Equal("Ram Traders|5.00|Pcs|600.00|3,000.00", Row(List, 1))
        List = Run("SaleAnalysRepModule", "loadAllItemAllPartySaleAnalysis", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Summarized")
        Assert.Equal("Trouser|2.00|Pcs|1,000.00|2,000.00", Row(List, 1))

        List = Run("SaleAnalysRepModule", "loadPartyWise_ItemWise_21062024", 0, "ONE", 2, "Ram Traders", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 14, "Summarized", 15, "Item Cost Amount")
        Assert.Equal("Shirt|5.00|Pcs|600.00|3,000.00", Row(List, 0))
        Assert.Equal("Trouser|2.00|Pcs|1,000.00|2,000.00", Row(List, 1))
        List = Run("SaleAnalysRepModule", "loadPartyWise_ItemWise_21062024", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 14, "Detailed", 15, "Item Basic Amount")
        Assert.Equal("*******  Ram Traders  *******  ||||", Row(List, 0))
        Assert.StartsWith("Shirt|4.00|Pcs|", Row(List, 1))

        List = Run("SaleAnalysRepModule", "loadItemWise_PartyWise12", 0, "ONE", 2, "Trouser", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 14, "ItemWise", 15, "Item Basic Amount")
        Assert.Equal(1, List.Items.Count)
        Assert.StartsWith("Ram Traders|2.00|Pcs|", Row(List, 0))
        Assert.Equal(0, Run("SaleAnalysRepModule", "loadItemWise_PartyWise12", 0, "ONE", 2, "Trouser", 3, "ALL", 6, "ALL", 9, #7/1/2024#, 10, #7/31/2024#, 11, "Y", 14, "ItemWise", 15, "Item Basic Amount").Items.Count)
    End Sub

    <Fact>
    Public Sub OnePartyAndOneItemAnalysesListTheirSales()
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadOneParty_OneItem_Wise", 0, "Ram Traders", 1, "Trouser", 2, "ALL", 5, F, 6, T, 7, "Y", 8, "N", 9, "N")
        Assert.Equal("Vch No.|Dated|Qty|Unit|Price|Amount", Heads(List))
        Assert.Equal("S/1|16-06-2024|2.00|Pcs|1,000.00|2,000.00", Row(List, 0))

        List = Run("SaleAnalysRepModule", "loadItemPartyTransactionSaleAnalys", 0, "Ram Traders", 1, "Shirt", 2, "ALL", 5, F, 6, T, 7, "Y", 8, "N", 9, "N", 10, "Item Cost Amount")
        Assert.Equal("16-06-2024|S/1||5.00|Pcs|600.00|3,000.00", Row(List, 0))
        Assert.StartsWith("17-06-2024|SR/1||-1.00|Pcs|", Row(List, 1))

        List = Run("SaleAnalysRepModule", "loadOneItem_GroupParties", 0, "Local Debtors", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Sales Only", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 15, "Y")
        Assert.Equal("Ram Traders;12 Main Road   |07AAACR1234A1Z5|5.00|3,000.00|600.00|360.00|1.00", Row(List, 0))
        List = Run("SaleAnalysRepModule", "loadOneItem_GroupParties", 0, "Local Debtors", 1, "Shirt", 2, "Y", 3, "Main Store", 4, F, 5, T, 6, "Net Sale", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "N", 12, "N", 15, "Y")
        Assert.StartsWith("Ram Traders;12 Main Road   |07AAACR1234A1Z5|4.00|2,400.00|600.00", Row(List, 0))

        List = Run("SaleAnalysRepModule", "loadSalesOnePartyGroupItems", 0, "Garments", 1, "Ram Traders", 2, "N", 4, F, 5, T, 6, "Sales Only", 7, "Name", 8, "Y", 9, "N", 10, "Y", 11, "Y", 13, "N", 14, "N")
        Assert.Equal("Shirt|Pcs|5.00|360.00|1.00", Row(List, 0))
        Assert.Equal("Trouser|Pcs|2.00|240.00|1.00", Row(List, 1))
        List = Run("SaleAnalysRepModule", "loadSalesOnePartyGroupGroupItems", 0, "Garments", 1, "Local Debtors", 2, "Y", 3, "Main Store", 4, F, 5, T, 6, "Net Sale", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "N", 13, "N", 14, "N")
        Assert.StartsWith("Shirt|Pcs|4.00|2,400.00|600.00", Row(List, 0))
        Assert.StartsWith("Trouser|Pcs|2.00|2,000.00|1,000.00", Row(List, 1))
    End Sub
    <Fact>
    Public Sub NepaliQuarterlyItemSalesFollowTheNepaliYear()
        ' The Nepali days around the quarters of the year 2080/81 (Shrawan 2080 to Asar 2081), in
        ' the Nepali calendar file the program reads them from.
        Dim Days As Object() = {New Object() {"2080-04-01", #7/17/2023#}, New Object() {"2080-06-30", #10/17/2023#}, New Object() {"2080-07-01", #10/18/2023#},
                                New Object() {"2080-09-29", #1/14/2024#}, New Object() {"2080-10-01", #1/15/2024#}, New Object() {"2080-12-19", #4/1/2024#},
                                New Object() {"2080-12-30", #4/12/2024#}, New Object() {"2081-01-01", #4/13/2024#}, New Object() {"2081-03-31", #7/15/2024#}}
        Try
            For Each D As Object() In Days
                Dim P() As String = CStr(D(0)).Split("-"c)
                AuditConnection.Execute("INSERT INTO Nepalidate (NepaliDate, RomanDate, NepaliDay, NepaliMonth, NepaliYear, NepaliDaysInMonth) VALUES ('" & D(0) & "', #" & Format(D(1), "dd-MMM-yyyy") & "#, " & Val(P(2)) & ", " & Val(P(1)) & ", " & Val(P(0)) & ", 30)")
            Next
            Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSale_Analysis_ItemWise_Quaterly_Nepal", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Item Basic Amount")
            Assert.Equal("Item Name|Main Unit|Q1 Qty.|Amt.|Q2 Qty.|Amt.|Q3 Qty.|Amt.|Q4 Qty.|Amt.|Total Qty|Total Amt", Heads(List))
            ' June 2024 is in Jestha/Asar 2081, the fourth quarter.
            Assert.Equal("Shirt|Pcs|0.00|0.00|0.00|0.00|0.00|0.00|4.00|2,400.00|4.00|2,400.00", RowOf(List, "Shirt"))
        Finally
            AuditConnection.Execute("DELETE FROM Nepalidate WHERE NepaliYear IN (2080, 2081)")
        End Try
    End Sub
    <Fact>
    Public Sub PartyWiseSalesByQuarterAndByItem()
        ' The quarter's quantity nets June's 7 sold and 1 returned; Trouser was not returned.
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Quater", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Y")
        Assert.Equal("Party Wise Sales (Quarterly)", Labels("LableHading").Text)
        Assert.StartsWith("Ram Traders|07AAACR1234A1Z5|6.00|", Row(List, 0))
        Assert.Equal(0, Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Quater", 0, "ONE", 2, "Shyam and Sons", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Y").Items.Count)
        ' A July sale to Ram Traders without item lines has no amount: the second quarter stays blank.
        Dim S3 As Long = VoucherFixture.SaveInv(Co, SALE, "S/3", #7/10/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {}, Nothing)
        Try
            List = Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Quater", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Y")
            Assert.Equal({"", ""}, {List.Items(0).SubItems(4).Text, List.Items(0).SubItems(5).Text})
        Finally
            For Each Tbl As String In {"Tran2", "MasterOpening", "BillSettlement", "VchTransport", "Tran1"}
                DatabaseHandles.Connection2.Execute("DELETE FROM " & Tbl & " WHERE VchCode = " & S3)
            Next
        End Try

        List = Run("SaleAnalysRepModule", "loadPartyWise_ItemWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 15, "Item Cost Amount")
        Assert.Equal("Party Name|Item Name|Qty|Unit|Price|Amount", Heads(List))
        Assert.StartsWith("Ram Traders|Shirt|4.00|Pcs|", Row(List, 0))
        Assert.Equal("|Trouser|2.00|Pcs|1,000.00|2,000.00", Row(List, 1))
        Assert.Equal(0, Run("SaleAnalysRepModule", "loadPartyWise_ItemWise", 0, "ONE", 2, "Shyam and Sons", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "N", 13, "N", 15, "Item Cost Amount").Items.Count)
    End Sub

    ' ---------------------------------------------------------------- Party group analyses
    <Fact>
    Public Sub PartyGroupWiseSalesAndPurchasesSumTheGroupsParties()
        ' Ram Traders and Shyam and Sons stand under Local Debtors.
        Dim List As Windows.Forms.ListView = Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardDateRange1", 0, "N", 2, F, 3, T, 5, "Y", 7, "Sales And Sales Return", 8, "Y")
        Assert.Equal("Local Debtors|Unit|7.00|1.00|6.00|5,000.00|600.00|4,400.00|1.00|1.00", RowOf(List, "Local Debtors"))
        List = Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardDateRange1", 0, "N", 2, #7/1/2024#, 3, #7/31/2024#, 5, "Y", 7, "Nett Sale", 8, "N")
        Assert.Equal("Local Debtors|Unit|0.00|0.00", RowOf(List, "Local Debtors"))

        ' By party, the party's name and then its figures under their headings.
        List = Run("SaleAnalysRepModule", "loadSale_Analysis_Party_Date_VchNo_Wise1", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 16, "Y", 17, "Y", 19, "Sales And Sales Return")
        Assert.Equal("Party Name|GSTIN|Sale Qty|Return Qty|Nett Sale Qty|Sale Amt|Return Amt|Nett Sale Amt", Heads(List))
        Assert.Equal("Ram Traders|gst|7.00|1.00|6.00|5,000.00|600.00|4,400.00", Row(List, 0))
        ' A party that sold nothing: its group's row, blank and zero.
        List = Run("SaleAnalysRepModule", "loadSale_Analysis_Party_Date_VchNo_Wise1", 0, "ONE", 2, "Shyam and Sons", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 16, "Y", 17, "Y", 19, "Sales And Sales Return")
        Assert.Equal("|gst|0.00|0.00|0.00|0.00|0.00|0.00", Row(List, 0))

        ' By month: June's sale (7 for 5000) less its return (1 for 600) in June's columns.
        List = Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardMonthly1", 0, "N", 3, "Y", 4, "ALL")
        Assert.StartsWith("Local Debtors|||||6.00|4,400.00|||", RowOf(List, "Local Debtors"))

        List = Run("PurAnalysRepModule", "loadPurchasePartyGroupWiseStandardDateRange", 0, "N", 2, F, 3, T, 5, "Y", 7, "Purchase Only", 8, "Y")
        Assert.Equal("Local Debtors|Unit|30.00|17,000.00|1.00", RowOf(List, "Local Debtors"))
        ' By month and by quarter: 30 bought less 1 returned in June, the first quarter.
        List = Run("PurAnalysRepModule", "loadPurchasePartyGroupWiseStandardMonthly", 0, "N", 3, "Y", 4, "ALL")
        Assert.StartsWith("Local Debtors|||||29.00|", RowOf(List, "Local Debtors"))
        List = Run("PurAnalysRepModule", "loadPurchasePartyGroupWiseStandardQuarterly", 0, "N", 3, "Y", 4, "ALL")
        Assert.StartsWith("Local Debtors|29.00|", RowOf(List, "Local Debtors"))
    End Sub

    <Fact>
    Public Sub PartyGroupMonthlySalesFooterCountsEachVoucherOnce()
        ' June's sale (7 for 5000) and its return (1 for 600), the group's row and the footer alike.
        Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardMonthly1", 0, "N", 3, "Y", 4, "ALL")
        Assert.Equal("6.00|4,400.00", Foot(5, 2))
    End Sub
    ' ---------------------------------------------------------------- Purchase analysis
    <Fact>
    Public Sub ItemAndPartyWisePurchasesForADateRange()
        Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseItemWiseStandardDateVoucherWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "N", 18, "Y")
        Assert.Equal("Standard - Date/Voucher - Wise", Labels("LableHading").Text)
        Assert.Equal("Item Name|Hsncode|Unit|Qty|Price|Amount|No. of Vch", Heads(List))
        Assert.Equal("Shirt|6205|Pcs|20.00|450.00|9,000.00|1.00", RowOf(List, "Shirt"))
        ' 10 bought and 1 returned.
        Assert.StartsWith("Trouser|6205|Pcs|9.00|", RowOf(List, "Trouser"))

        List = Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardDateVoucherWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "N", 18, "Y")
        Assert.Equal("Party Wise Purchase (Date Range)", Labels("LableHading").Text)
        Assert.StartsWith("Shyam and Sons|07AAACR1234A1Z5|", Row(List, 0))
        Assert.Equal(0, Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardDateVoucherWise", 0, "ONE", 2, "Ram Traders", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 18, "Y").Items.Count)
    End Sub

    <Fact>
    Public Sub PurchasesByMonthAndQuarter()
        For Each P As String In {"loadPurchaseItemWiseStandardMonthly", "loadPurchaseItemWiseStandardMonthly_0033"}
            Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", P, 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "June", 11, "Name", 12, "Main", 13, "Y", 14, "Y", 15, "Item Basic Amount")
            Assert.Equal("Standard - Monthly", Labels("LableHading").Text)
            Assert.Equal("Shirt|Pcs|||||||20.00|450.00|9,000.00", String.Join("|", Row(List, 0).Split("|"c).Take(11)))
        Next
        ' From June, past the books' first month: June's purchases under June, its first heading.
        Dim June As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseItemWiseStandardMonthly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "June", 10, "June", 11, "Name", 12, "Main", 13, "Y", 14, "Y", 15, "Item Basic Amount")
        Assert.Equal("Item Name|Main Unit|June Qty.| Price| Amount|Total Qty|Total Amt", Heads(June))
        Assert.Equal("Shirt|Pcs|20.00|450.00|9,000.00|20.00|9,000.00", Row(June, 0))
        Dim Quarters As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseItemWiseStandardQuarterly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Item Basic Amount")
        Assert.Equal("Shirt|Pcs|20.00|9,000.00|||||||20.00|9,000.00", Row(Quarters, 0))
        Assert.StartsWith("Trouser|Pcs|9.00|", Row(Quarters, 1))

        Dim Parties As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardMonthly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "June", 11, "Name", 12, "Main", 13, "N", 14, "N")
        Assert.Equal("Shyam and Sons|||17,000.00||||||||||17,000.00", Row(Parties, 0))
        Parties = Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardQuarterly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Name", 10, "Main", 11, "Y", 12, "Y")
        Assert.Equal("Shyam and Sons|07AAACR1234A1Z5|30.00|17,000.00|||||||30.00|17,000.00", Row(Parties, 0))
    End Sub

    <Fact>
    Public Sub MonthlyItemQuantitiesWithPriceButNoAmountsFillEveryMonth()
        ' With the price (14) but not the amounts (13), only quantities: June's 20 Shirt and the total.
        Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseItemWiseStandardMonthly_0033", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "June", 11, "Name", 12, "Main", 13, "N", 14, "Y", 15, "Item Basic Amount")
        Assert.Equal("Shirt|Pcs|||20.00||||||||||20.00", Row(List, 0))
    End Sub

    <Fact>
    Public Sub ItemGroupWisePurchasesNetTheReturns()
        Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseItemGroupWiseStandardDateRange", 0, "Y", 1, "Main Store", 2, F, 3, T, 4, "Y", 5, "Name", 6, "Y", 7, "N", 8, "Y", 9, "Nett Purchase", 10, "Y")
        Assert.Equal("Item Group Wise Purchase Analysis (Date Range)", Labels("LableHading").Text)
        ' 30 bought for 17000 and 1 returned for 800; GST 1020 + 1020 on the purchase.
        Assert.StartsWith("Garments|||29.00|16,200.00|558.62|2,040.00|", Row(List, 0))
        Assert.EndsWith("|1.00|1.00", Row(List, 0))

        List = Run("PurAnalysRepModule", "loadPurchaseItemGroupWiseStandardMonthly", 0, "Y", 1, "Main Store", 2, "ALL", 3, "Garments", 4, "Y", 5, "Y")
        Assert.StartsWith("Garments|0.00|0.00|0.00|0.00|30.00|17,000.00|", RowOf(List, "Garments"))
        List = Run("PurAnalysRepModule", "loadPurchaseItemGroupWiseStandardQuarterly", 0, "N", 1, "Main Store", 3, "Y", 4, "Y")
        Assert.Equal("Garments|30.00|17,000.00|0.00|0.00|0.00|0.00|0.00|0.00|30.00|17,000.00", RowOf(List, "Garments"))
    End Sub

    <Fact>
    Public Sub OneItemAndOnePartyPurchaseAnalyses()
        Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", "loadPurchaseOneItemAllParties", 0, "Trouser", 1, "N", 3, F, 4, T, 5, "Purchase Only", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "N", 14, "Y")
        Assert.Equal("Party Name & Address|GST No.|Purchase Qty|Purchase Amt|Avg Price|GST Amt (Purchase)", Heads(List))
        Assert.Equal("Shyam and Sons;12 Main Road   |07AAACR1234A1Z5|10.00|8,000.00|800.00|960.00", Row(List, 0))
        List = Run("PurAnalysRepModule", "loadPurchaseOneItemAllParties", 0, "Trouser", 1, "N", 3, F, 4, T, 5, "Purchase Return Only", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "N", 14, "Y")
        Assert.StartsWith("Shyam and Sons;12 Main Road   |07AAACR1234A1Z5|1.00|800.00|800.00|", Row(List, 0))
        List = Run("PurAnalysRepModule", "loadPurchaseOneItemGroupofParties", 0, "Local Debtors", 1, "Trouser", 2, "N", 4, F, 5, T, 6, "Purchase Only", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 12, "N", 15, "Y")
        Assert.Equal("Shyam and Sons;12 Main Road   |07AAACR1234A1Z5|10.00|8,000.00|800.00|960.00", Row(List, 0))
        List = Run("PurAnalysRepModule", "loadPurchaseOneItemGroupAllParties", 0, "Garments", 1, "N", 3, F, 4, T, 5, "Purchase Only", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "N", 14, "Y")
        Assert.Equal("Shyam and Sons;12 Main Road   |07AAACR1234A1Z5|30.00|17,000.00|566.67|2,040.00", Row(List, 0))

        For Each P As Object() In {New Object() {"loadPurchaseOnePartyAllItems", 0, "Shyam and Sons"}, New Object() {"loadPurchaseOnePartyGroupAllItems", 0, "Local Debtors"}}
            List = Run("PurAnalysRepModule", P(0), P(1), P(2), 1, "N", 3, F, 4, T, 5, "Purchase Only", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "N", 12, "N", 13, "N")
            Assert.Equal("Shirt|Pcs|20.00|9,000.00|450.00|1,080.00", Row(List, 0))
            Assert.Equal("Trouser|Pcs|10.00|8,000.00|800.00|960.00", Row(List, 1))
        Next
        List = Run("PurAnalysRepModule", "loadPurchaseOnePartyGroupofItems", 0, "Garments", 1, "Shyam and Sons", 2, "N", 4, F, 5, T, 6, "Nett Purchase", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "N", 13, "N", 14, "N")
        Assert.StartsWith("Trouser|Pcs|9.00|", Row(List, 1))
        ' A party that bought nothing lists every item with nothing bought.
        List = Run("PurAnalysRepModule", "loadPurchaseOnePartyAllItems", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Purchase Only", 6, "Name", 7, "Y")
        Assert.Equal({"Shirt|Pcs|0.00", "Trouser|Pcs|0.00"}, {Row(List, 0), Row(List, 1)})
    End Sub

    <Fact>
    Public Sub OnePartyGroupAnalysesShowAllSeventeenColumns()
        ' Alt and sub quantity, purchases and returns, amounts, tax and voucher counts all on.
        For Each P As Object() In {New Object() {"loadPurchaseOnePartyGroupAllItems", 0, "Local Debtors", 1, "N", 3, F, 4, T, 5, "Purchase And Purchase Return", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 12, "Y", 13, "Y"},
                                   New Object() {"loadPurchaseOnePartyGroupofItems", 0, "Garments", 1, "Shyam and Sons", 2, "N", 4, F, 5, T, 6, "Purchase And Purchase Return", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 13, "Y", 14, "Y"}}
            Dim List As Windows.Forms.ListView = Run("PurAnalysRepModule", CStr(P(0)), P.Skip(1).ToArray())
            Assert.Equal(17, List.Columns.Count)
            ' 20 Shirt at 450, none returned, GST 6% + 6% of 9000, in one purchase voucher.
            Assert.EndsWith("|20.00|0.00|20.00|9,000.00|0.00|9,000.00|450.00|1,080.00|0.00|1.00|0.00", RowOf(List, "Shirt"))
        Next
    End Sub
    ' ---------------------------------------------------------------- VAT registers and returns
    <Fact>
    Public Sub VATRegistersListEachBillsItems()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATRegister_PurchaseBillWise", 0, F, 1, T, 2, "Y", 5, "Y")
        Assert.Equal("Purchase Register", Labels("LableHading").Text)
        ' GST Purchase is a local type (region 0): 20 Shirt at 450, taxable purchase with its SGST of 6%.
        Assert.Equal("15-06-2024|P/1||Shyam and Sons||Shirt|20.00|Pcs|9,000.00|0.00|9,000.00|540.00|0.00|0.00|0.00|0.00", Row(List, 0))
        Assert.StartsWith("17-06-2024|PR/1||Shyam and Sons||Trouser|1.00|Pcs|-800.00|", Row(List, 2))
        Assert.Equal("16,200.00", Footer(8))

        List = Run("VATReportModule", "LoadVATRegister_SaleBillWise", 0, F, 1, T, 2, "Y", 5, "Y")
        Assert.Equal("Sales Register", Labels("LableHading").Text)
        ' GST Sale is local too: 5 Shirt at 600 taxable, SGST 180.
        Assert.StartsWith("16-06-2024|S/1||Ram Traders||Shirt|-5.00|Pcs|3,000.00|0.00|3,000.00|180.00|0.00|", Row(List, 0))
        Assert.Equal("4,400.00", Footer(8))

        List = Run("VATReportModule", "LoadVATRegister_PurchaseReturnBillWise", 0, F, 1, T, 4, "Y")
        Assert.Equal("Purchase Return Book", Labels("LableHading").Text)
        Assert.StartsWith("17-06-2024|PR/1|Shyam and Sons||Trouser|-1.00|Pcs|800.00|", Row(List, 0))
        List = Run("VATReportModule", "LoadVATRegister_SaleReturnBillWise", 0, F, 1, T, 4, "Y")
        Assert.StartsWith("17-06-2024|SR/1|Ram Traders||Shirt|1.00|Pcs|600.00|", Row(List, 0))

        Assert.Equal(0, Run("VATReportModule", "LoadVATRegister_PurchaseBillWise", 0, #7/1/2024#, 1, #7/31/2024#, 2, "Y", 5, "Y").Items.Count)
    End Sub

    <Fact>
    Public Sub MonthlyVATRegisterCountsTheMonthsInvoices()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadMonthlyVATRegister", 0, "Purchase Register", 1, F, 2, T, 3, "Y")
        Assert.Equal("Monthly VAT Register - Purchase", Labels("LableHading").Text)
        Assert.Equal("June|2|16,200.00|0.00|16,200.00|972.00|0.00|0.00|0.00|0.00", Row(List, 0))
        List = Run("VATReportModule", "LoadMonthlyVATRegister", 0, "Sales Register", 1, F, 2, T, 3, "Y")
        Assert.Equal("June|2|4,400.00|0.00|4,400.00|264.00|0.00|0.00|0.00|0.00", Row(List, 0))
        ' The row opens the bill-wise register for the month.
        Assert.StartsWith("VATRegister_SaleBillWise;01-Jun-2024;30-Jun-2024;Y;", CStr(List.Items(0).Tag))
    End Sub

    <Fact>
    Public Sub VATReturnAndItsDetails()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATReports_VAT_Return", 0, F, 1, T)
        Assert.Equal("VAT Return", Labels("LableHading").Text)
        Assert.Equal(" 1.1 Taxable Sales|4,400.00|0.00|264.00", RowOf(List, " 1.1 Taxable Sales"))
        Assert.Equal(" 2.1 Taxable Purchase|16,200.00|972.00|0.00", RowOf(List, " 2.1 Taxable Purchase"))
        Assert.Equal("7. Net Tax Payable (5-6) Rs.|||-708.00", RowOf(List, "7. Net Tax Payable (5-6) Rs."))
        Assert.Equal(" Number of Sales Invoice|||1", RowOf(List, " Number of Sales Invoice"))

        List = Run("VATReportModule", "LoadVATReports_VAT_Return_Detailed", 0, F, 1, T, 2, "Taxable_Sales")
        Assert.Equal("1.1 Taxable Sales", Labels("LableHading").Text)
        Assert.Equal({"16-06-2024|S/1||Ram Traders|5,000.00|300.00", "17-06-2024|SR/1||Ram Traders|-600.00|-36.00"}, {Row(List, 0), Row(List, 1)})
        List = Run("VATReportModule", "LoadVATReports_VAT_Return_Detailed", 0, F, 1, T, 2, "Taxable_Purchase")
        Assert.Equal("16,200.00|972.00", Foot(4, 2))
    End Sub

    <Fact>
    Public Sub VATSummariesByRateAndType()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATSummaries_PurchaseVATSummary", 0, F, 1, T)
        Assert.Equal("Purchase VAT Summary", Labels("LableHading").Text)
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("Local-12%|17,000.00|2,040.00|800.00|96.00|16,200.00|1,944.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATSummaries_SaleVATSummary", 0, F, 1, T)
        Assert.Equal("Local-12%|5,000.00|600.00|600.00|72.00|4,400.00|528.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATSummaries_PurchaseTypeWiseSummary", 0, F, 1, T)
        Assert.Equal("GST Purchase|17,000.00|2,040.00|800.00|96.00|16,200.00|1,944.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATSummaries_SaleTypeWiseSummary", 0, F, 1, T)
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("GST Sale|5,000.00|600.00|600.00|72.00|4,400.00|528.00", Row(List, 0))

        ' P/1's 20 Shirt: 9000 and its CGST and SGST of 540 each.
        List = Run("VATReportModule", "LoadVATSummaries_Purchase", 0, F, 1, T, 2, "0", 3, "12")
        Assert.Equal("15-06-2024|P/1|Shyam and Sons|10,080.00|1,080.00|Main Store", Row(List, 0))
        List = Run("VATReportModule", "LoadVATSummaries_Sales", 0, F, 1, T, 2, "0", 3, "12")
        Assert.Equal("4,928.00|528.00", Foot(3, 2))

        ' Tax is CGST + SGST, and Other Amount the voucher's packing charge.
        List = Run("VATReportModule", "LoadVATSummaries_PurchaseTypeWiseRegister", 0, F, 1, T, 2, "All")
        Assert.Equal("15-06-2024|P/1|Shyam and Sons|GST Purchase|19,240.00|19,040.00|17,000.00|2,040.00|200.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATSummaries_SaleTypeWiseRegister", 0, F, 1, T, 2, "ONE", 3, "GST Sale")
        Assert.Equal("16-06-2024|S/1|Ram Traders|GST Sale|5,700.00|5,600.00|5,000.00|600.00|100.00", Row(List, 0))
        Assert.Equal(0, Run("VATReportModule", "LoadVATSummaries_SaleTypeWiseRegister", 0, #7/1/2024#, 1, #7/31/2024#, 2, "All").Items.Count)
    End Sub

    <Fact>
    Public Sub VATSummaryAndItsDrillDown()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATSummaries_VATSummary", 0, F, 1, T)
        Assert.Equal("Vat Summary", Labels("LableHading").Text)
        ' Purchases and sales at 12%, each with its return.
        Assert.Equal({"VAT 12%|17,000.00|2,040.00|800.00|96.00|16,200.00|1,944.00", "VAT 12%|5,000.00|600.00|600.00|72.00|4,400.00|528.00"},
                     List.Items.Cast(Of Windows.Forms.ListViewItem).Where(Function(I) I.Text = "VAT 12%").Select(Function(I) ReportLists.Row(List, I.Index)).ToArray())
        List = Run("VATReportModule", "LoadVATSummaries_VATSummary1", 0, F, 1, T)
        Assert.Equal(" 1.4 VAT 12 %|17,000.00|2,040.00|800.00|96.00|16,200.00|1,944.00", Row(List, 1))
        List = Run("VATReportModule", "LoadVATSummaries_VATSummaryOnEnter", 0, F, 1, T, 2, "12", 3, "Sale", 4, "Local")
        Assert.Equal({"16-06-2024|S/1|Ram Traders||5,700.00|5,000.00|600.00", "17-06-2024|SR/1|Ram Traders||-672.00|-600.00|-72.00"}, {Row(List, 0), Row(List, 1)})
    End Sub

    <Fact>
    Public Sub NepalVATSummaryReportSumsTheNepaliMonth()
        ' The month columns are those of a company keeping Nepali dates; June falls in Asar.
        AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD
        Try
            Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATSumReport", 0, "Date-Wise", 1, "01-06-2024", 2, F, 3, "30-06-2024", 4, T)
            Assert.Equal("VATSumReport|Asar Qty.|Total", Heads(List))
            Assert.Equal("Taxable Sales|5,000.00|5,000.00", RowOf(List, "Taxable Sales"))
        Finally
            AppGlobals.Comp_CompanyDateType = ""
        End Try
    End Sub

    <Fact>
    Public Sub AnnexureThirteenSplitsPartiesSalesAndPurchases()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATReports_VATAnnaxure13Debitor", 0, F, 1, T, 2, "0")
        Assert.Equal("Debitor Annaxure", Labels("LableHading").Text)
        ' Parties under the 1,00,000 limit are summed on one line.
        Assert.Equal("|Party Sales and Balances Under 1,00,000.00|1,500.00|0.00|4,400.00|4,400.00|2,378.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATReports_VATAnnaxure13", 0, F, 1, T, 2, "Debitor Annaxure")
        Assert.Equal("Debitor Annaxure", Labels("LableHading").Text)
        List = Run("VATReportModule", "LoadVATReports_VATAnnaxure13creditor", 0, F, 1, T, 2, "0")
        Assert.Equal("|Party Purchase and Balances Under 1,00,000.00|700.00|0.00|0.00|16,200.00|0.00|16,200.00|13,794.00", Row(List, 0))
        List = Run("VATReportModule", "LoadVATReports_VATAnnaxure13combined", 0, F, 1, T, 2, "0")
        Assert.StartsWith("|Party Sales/Purchase and Balances Under 1,00,000.00|2,200.00|", Row(List, 0))

        List = Run("VATReportModule", "LoadAnnaxure13_OnEnter2", 0, Co.Code("Ram Traders") & "," & Co.Code("Shyam and Sons"), 1, F, 2, T, 3, "Both")
        Assert.Equal("|Ram Traders|1,500.00|0.00|0.00|0.00|0.00|0.00|0.00|4,400.00|4,400.00|2,378.00 Dr", Row(List, 0))
        Assert.Equal("|Shyam and Sons|700.00|0.00|0.00|16,200.00|0.00|16,200.00|0.00|0.00|0.00|13,794.00 Cr", Row(List, 1))
        List = Run("VATReportModule", "LoadAnnaxure13_OnEnter1", 0, "Ram Traders", 1, F, 2, T, 3, "Debitor Annaxure")
        Assert.Equal(" Opening Bal : 1,500.00 Dr", Labels("Lbl_Header3").Text)
        Assert.Equal({"16-06-2024||S/1|Sales|5,700.00|5,000.00|600.00", "17-06-2024||SR/1|Sales|-672.00|-600.00|-72.00"}, {Row(List, 0), Row(List, 1)})
    End Sub

    <Fact>
    Public Sub ConfirmationOfVATAndBalanceOfAParty()
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATandBal", 0, "Ram Traders", 1, F, 2, T, 3, "Y")
        Assert.Equal("Confirmation Of VAT And Balance", Labels("LableHading").Text)
        Assert.Equal("Sales|0.00|5,000.00|300.00|5,300.00", RowOf(List, "Sales"))
        Assert.Equal("Net Sales|0.00|4,400.00|264.00|4,664.00", RowOf(List, "Net Sales"))
        Assert.Equal("Account Balance (Closing) : |2,378.00 Dr|||", RowOf(List, "Account Balance (Closing) : "))
    End Sub

    <Fact>
    Public Sub InvalidTaxRateAndReconciliationReports()
        ' The item's rate (its category's CGST) against the voucher's.
        Dim List As Windows.Forms.ListView = Run("VATReportModule", "LoadVATReports_InvalidTaxRateSaleLocal", 0, F, 1, T)
        Assert.Equal("Invalid Tax Rate In Sale", Labels("LableHading").Text)
        Assert.Equal("16-06-2024||S/1|Shirt|6.00|12.00|3,360.00|180.00", Row(List, 0))
        Assert.Equal(3, Run("VATReportModule", "LoadVATReports_InvalidTaxRateSale", 0, F, 1, T, 2, "Local").Items.Count)
        Assert.Equal(3, Run("VATReportModule", "LoadVATReports_InvalidTaxRateSalecombined", 0, F, 1, T).Items.Count)
        Assert.Equal(0, Run("VATReportModule", "LoadVATReports_InvalidTaxRateSaleExport", 0, F, 1, T).Items.Count)
        List = Run("VATReportModule", "LoadVATReports_InvalidTaxRatePurchase", 0, F, 1, T, 2, "Local")
        Assert.Equal("15-06-2024||P/1|Shirt|6.00|12.00|10,080.00|540.00", Row(List, 0))
        Assert.Equal(3, Run("VATReportModule", "LoadVATReports_InvalidTaxRatePurchase", 0, F, 1, T, 2, "Combined").Items.Count)

        List = Run("VATReportModule", "LoadVATReports_ReconcileAccountPurchaseTax", 0, F, 1, T, 2, "0")
        Assert.Equal("Reconcile Account with Purchase", Labels("LableHading").Text)
        Assert.Equal("|||VAT|17,000.00|0.00|0.00|0.00", Row(List, 1))
        List = Run("VATReportModule", "LoadVATReports_ReconcileAccountSaleTax", 0, F, 1, T, 2, "0")
        Assert.Equal("|||VAT|5,000.00|0.00|0.00|0.00", Row(List, 1))
    End Sub

    ' ---------------------------------------------------------------- GST reconciliation
    ''' <summary>The rows a GST reconciliation left in the report working file, as "T2 T3 V1 V2 V4 V6".</summary>
    Private Shared Function LoadData() As String()
        Dim Rows As New List(Of String)
        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn("SELECT T2, T3, V1, V2, V4, V6 FROM ReportLoadData ORDER BY V1, Dated1, T2", 1)
        Do Until rs.EOF
            Rows.Add(rs!T2.Value & " " & rs!T3.Value & " " & rs!V1.Value & " " & rs!V2.Value & " " & rs!V4.Value & " " & rs!V6.Value)
            rs.MoveNext()
        Loop
        Return Rows.ToArray()
    End Function

    <Fact>
    Public Sub GSTReconciliationsPutBooksAndReturnsSideBySide()
        Run("GSTRepModule", "loadReconcileGSTR2APartyWiseDetail", 0, "N", 2, F, 3, T, 6, "V", 9, "V")
        ' The books' purchase and debit note (V1 1) and the supplier's GSTR-2A invoice (V1 2).
        Assert.Equal({"P/1 B2B 1 19240 17000 1020", "PR/1 CDRN 1 896 -800 -48", "P/1 B2B 2 19040 17000 1020"}, LoadData())
        Run("GSTRepModule", "loadReconcileGSTR2BPartyWiseDetail", 0, "N", 2, F, 3, T, 6, "V", 9, "V")
        Assert.Equal({"P/1 B2B 1 19240 17000 1020", "PR/1 B2B 1 896 -800 -48"}, LoadData())
        Run("GSTRepModule", "load_GSTR_IMS_Detail", 0, "N", 2, F, 3, T, 6, "V", 9, "V")
        Assert.Equal({"P/1 B2B 1 19240 17000 1020", "PR/1 B2B 1 -896 800 48"}, LoadData())

        Run("GSTRepModule", "loadReconcileGSTR1_Details", 0, F, 1, T, 5, "N")
        ' The sale (vchtype 9) and its return (3) to Ram Traders, by GSTIN.
        Assert.Equal(2, LoadData().Length)
        Assert.StartsWith("07AAACR1234A1Z5 Ram Traders 2 ", LoadData()(0))
    End Sub

    ' ---------------------------------------------------------------- TDS and TCS
    <Fact>
    Public Sub Form26QAndItsAnnexureShowTheQuartersDeposits()
        Dim List As Windows.Forms.ListView = Run("TDSTCSRepModule", "loadForm26Q", 0, "1", 1, "1")
        Assert.Equal("Form 26Q", Labels("LableHading").Text)
        Assert.Equal("1|Contractors|100.00|0.00||0.00|100.00||CH-7|CH-7|07-07-2024|", Row(List, 0))
        Assert.Equal(0, Run("TDSTCSRepModule", "loadForm26Q", 0, "Q2", 1, "1").Items.Count)

        List = Run("TDSTCSRepModule", "loadForm26QAnnexure", 0, "Contractors", 1, "1")
        Assert.Equal("TDS Category: Contractors", Labels("Lbl_Header4").Text)
        Assert.StartsWith("1|T/1|||Shyam and Sons||21-06-2024|5,000.00|100.00|100.00|21-06-2024|2.00|", Row(List, 0))

        ' Form 27EQ and its annexure show their columns and the quarter only.
        List = Run("TDSTCSRepModule", "loadForm27EQ", 0, "1")
        Assert.Equal("For the Quarter : 1", Labels("Lbl_Header4").Text)
        Assert.Equal(0, List.Items.Count)
        Assert.Equal(0, Run("TDSTCSRepModule", "loadForm27EQAnnexure", 0, "1").Items.Count)
    End Sub

    <Fact>
    Public Sub TDSDetailsAuditAndPaymentsOfThePeriod()
        Dim List As Windows.Forms.ListView = Run("TDSTCSRepModule", "loadTDSDeductionNS", 0, "ALL", 2, "All", 3, F, 4, T, 5, T, 6, "N")
        Assert.StartsWith("Contractors|T/1|Shyam and Sons|5,000.00|21-06-2024|2.00|100.00|||100.00|21-06-2024|100.00|07-07-2024|CH-7|", Row(List, 0))
        List = Run("TDSTCSRepModule", "loadAuditReport", 0, F, 1, T)
        Assert.Equal("TDS Audit Report", Labels("LableHading").Text)
        Assert.StartsWith("Contractors||Shyam and Sons|5,000.00|", Row(List, 0))
        Assert.EndsWith("|2.00||100.00|100.00", Row(List, 0))

        List = Run("TDSTCSRepModule", "loadTDSOnPayment", 0, "ALL", 3, F, 4, T)
        Assert.Equal("PAN|Accounts|Payment For Full F.Y.|Payment During Period|Eligible Payment|TDS Rate(%)|TDS Deductible|TDS Deducted", Heads(List))
        Assert.StartsWith("Without PAN|Shyam and Sons|5,000.00|5,000.00|", Row(List, 0))
        List = Run("TDSTCSRepModule", "loadTDSOnPayment2", 0, "ALL", 3, F, 4, T)
        Assert.Equal("21-Jun-2024||Shyam and Sons|5,000.00", Row(List, 0))
        Assert.Equal(0, Run("TDSTCSRepModule", "loadTDSOnPayment2", 0, "ONE", 2, "Ram Traders", 3, F, 4, T).Items.Count)
    End Sub

    <Fact>
    Public Sub TCSCollectionsOnReceipts()
        Dim List As Windows.Forms.ListView = Run("TDSTCSRepModule", "loadTCSCollectionDetails", 0, "ALL", 3, F, 4, T, 5, T, 7, "Name")
        Assert.StartsWith("206C|A|C/1|Ram Traders|4,000.00|21-06-2024|1.00|40.00|||4,040.00|21-06-2024|", Row(List, 0))
        ' Once, R/1's 4000 with its 1% (40), 4040 in all.
        Assert.Equal(1, List.Items.Count)
        Assert.Equal("4,000.00|||40.00|||4,040.00", Foot(4, 7))
        List = Run("TDSTCSRepModule", "loadRecieptsEligibleForTCS", 0, F, 1, T, 2, "Ram Traders")
        Assert.StartsWith("|Ram Traders|4,000.00|4,000.00|", Row(List, 0))
        Assert.EndsWith("|1.00||4,040.00", Row(List, 0))
        List = Run("TDSTCSRepModule", "loadRecieptsEligibleForTCS3", 0, F, 1, T, 2, "Ram Traders")
        Assert.Equal("21-06-2024|R/1|Ram Traders|4,040.00", Row(List, 0))
        Assert.Equal(0, Run("TDSTCSRepModule", "loadRecieptsEligibleForTCS3", 0, F, 1, T, 2, "Shyam and Sons").Items.Count)
    End Sub

    <Fact>
    Public Sub ASuppliersCreditNoteKeepsItsTaxRateInTheReconciliation()
        ' The supplier's credit note CN/1 (type C): 800 taxable at 12%, its amounts turned negative as the books' notes are.
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, Type, TotalAmt) VALUES (1, '07AAACR1234A1Z5', #20-Jun-2024#, 'CN/1', 'C', 0)")
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, TotalAmt, TaxableAmt, TaxRate, CGST, SGST) VALUES (2, '07AAACR1234A1Z5', #20-Jun-2024#, 'CN/1', 896, 800, 12, 48, 48)")
        Try
            Run("GSTRepModule", "loadReconcileGSTR2APartyWiseDetail", 0, "N", 2, F, 3, T, 6, "V", 9, "V")
            Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn("SELECT T3, V2, V3, V4 FROM ReportLoadData WHERE T2 = 'CN/1'", 1)
            Assert.Equal("CDRN -896 12 -800", rs!T3.Value & " " & rs!V2.Value & " " & rs!V3.Value & " " & rs!V4.Value)
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM GST2ASummary WHERE VchNo = 'CN/1'")
        End Try
    End Sub
End Class

''' <summary>
''' A working company (CompanyFixture.MakeWorking) with items Pen (GST 12%) and Ink (GST 5%) in
''' Pcs, buyer Asha Buyers and supplier Gita Mills, and, through the voucher save in the Local
''' types (which post the tax to the CGST and SGST ledgers): P/1 10-May (10 Pen at 100, 20 Ink at
''' 50), S/1 20-May (2 Pen at 150), S/2 5-Jun (10 Ink at 80, 1 Pen at 150), P/2 10-Jun (5 Pen at
''' 100), fixed-mode orders PO/1 12-Jun (4 Pen at 100) and SO/1 14-Jun (6 Ink at 80); in July, in
''' the Local types or, marked Central, the Central types (their lines taxed in IGST at the item's
''' rate): P/3 2-Jul (10 Pen at 100, 20 Ink at 50), P/4 3-Jul Central (20 Ink at 60), PR/1 8-Jul
''' (4 Ink at 50), PR/2 9-Jul Central (5 Ink at 60), S/3 15-Jul (5 Pen at 150), S/4 16-Jul Central
''' (10 Ink at 80), SR/1 20-Jul (1 Pen at 150); and indent IN/1's reference (7-Jun, 10 Pen for
''' 1000), which the indent screens outside this project write, under the record types the two
''' indent statements read (37 and 38).
''' </summary>
Public Class PenAndInkCompany
    Inherits CompanyFixture
    Public ReadOnly Co As New MastersFixture.MastersCompany

    Public Sub New()
        Co.Config = Config : Co.Code = MakeWorking()
        Dim U As New MasterConfig.udtMasterUnit
        U.Name = "Pcs" : U.PrintName = U.Name
        Save(U.Name, Config.SetUnitMaster(U, "Admin"))
        Dim G As New MasterConfig.udtMasterItemGrp
        G.Name = "Stationery" : G.PrimaryGrp = True
        Save(G.Name, Config.SetItemGrpMaster(G, "Admin"))
        For Each I As String() In {New String() {"Pen", "GST 12%"}, New String() {"Ink", "GST 5%"}}
            Dim Itm As New MasterConfig.udtMasterItem
            Itm.Name = I(0) : Itm.PrintName = I(0) : Itm.UnderGrp = Co.Code("Stationery") : Itm.MainUnit = Co.Code("Pcs") : Itm.TaxCategory = Co.Code(I(1)) : Itm.MaintainStk = True
            Save(Itm.Name, Config.SetItemMaster(Itm, "Admin"))
        Next
        For Each A As Object() In {New Object() {"Asha Buyers", 116}, New Object() {"Gita Mills", 117}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = A(1)
            Save(Acc.Name, Config.SetAccountMaster(Acc, "Admin"))
        Next
        Dim Pen As Long = Co.Code("Pen"), Ink As Long = Co.Code("Ink")
        For Each V As Object() In {New Object() {PURCHASE, "P/1", #5/10/2024#, New Object() {New Object() {Pen, 10.0, 100.0}, New Object() {Ink, 20.0, 50.0}}},
                                   New Object() {SALE, "S/1", #5/20/2024#, New Object() {New Object() {Pen, 2.0, 150.0}}},
                                   New Object() {SALE, "S/2", #6/5/2024#, New Object() {New Object() {Ink, 10.0, 80.0}, New Object() {Pen, 1.0, 150.0}}},
                                   New Object() {PURCHASE, "P/2", #6/10/2024#, New Object() {New Object() {Pen, 5.0, 100.0}}},
                                   New Object() {PURCHASE_ORDER, "PO/1", #6/12/2024#, New Object() {New Object() {Pen, 4.0, 100.0}}},
                                   New Object() {SALE_ORDER, "SO/1", #6/14/2024#, New Object() {New Object() {Ink, 6.0, 80.0}}},
                                   New Object() {PURCHASE, "P/3", #7/2/2024#, New Object() {New Object() {Pen, 10.0, 100.0}, New Object() {Ink, 20.0, 50.0}}},
                                   New Object() {PURCHASE, "P/4", #7/3/2024#, New Object() {New Object() {Ink, 20.0, 60.0}}, "Central"},
                                   New Object() {PURCHASE_RETURN, "PR/1", #7/8/2024#, New Object() {New Object() {Ink, 4.0, 50.0}}},
                                   New Object() {PURCHASE_RETURN, "PR/2", #7/9/2024#, New Object() {New Object() {Ink, 5.0, 60.0}}, "Central"},
                                   New Object() {SALE, "S/3", #7/15/2024#, New Object() {New Object() {Pen, 5.0, 150.0}}},
                                   New Object() {SALE, "S/4", #7/16/2024#, New Object() {New Object() {Ink, 10.0, 80.0}}, "Central"},
                                   New Object() {SALE_RETURN, "SR/1", #7/20/2024#, New Object() {New Object() {Pen, 1.0, 150.0}}}}
            Dim Selling As Boolean = V(0) = SALE Or V(0) = SALE_ORDER Or V(0) = SALE_RETURN
            Dim Region As String = If(V.Length > 4, V(4), "Local")
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), Co.Code(If(Selling, "Asha Buyers", "Gita Mills")), Co.Code(Region & If(Selling, " Sale", " Purchase")), V(3), Nothing)
            If Region = "Central" Then
                For I As Integer = 0 To H.GridInfo.Length - 1
                    With H.GridInfo(I)
                        .IGSTPer = .CGSTPer + .SGSTPer : .IGSTAmt = .CGSTAmt + .SGSTAmt
                        .CGSTPer = 0 : .SGSTPer = 0 : .CGSTAmt = 0 : .SGSTAmt = 0
                    End With
                Next
            End If
            H.Rectype = Const_Management.GetVchRectypeID(V(0), "Fixed Mode", "").newRectypeID
            Call New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        For Each RecType As Integer In {37, 38}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, ItemCode, Dated, DueDate, RefNo, MainQty, Amount, MCCode, PartyCode) VALUES (1, " & RecType & ", 1, 90, 'IN/1', 31, " & Pen & ", #07-Jun-2024#, #17-Jun-2024#, 'IN/1', 10, 1000, " & Co.Code("Main Store") & ", 0)")
        Next
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Config.AfterSaveMasterCode
    End Sub
End Class

''' <summary>Tax and order reports on PenAndInkCompany, in June and July 2024.</summary>
Public Class PenAndInkTaxAndOrderTests
    Implements IClassFixture(Of PenAndInkCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As PenAndInkCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub VATSummariesAndTheTaxCalculationTakeJunesFiguresByRate()
        ' June: bought P/2 500 at 12% (30 + 30); sold 800 at 5% (20 + 20) and 150 at 12% (9 + 9).
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATSummaries_VATSummary", 0, F, 1, T)
        Assert.Equal({"VAT 12%|500.00|60.00|0.00|0.00|500.00|60.00", "VAT 5%|800.00|40.00|0.00|0.00|800.00|40.00"}, {Row(L, 4), Row(L, 8)})
        Assert.Equal("2.00", R.Footer(6))
        L = R.Run("VATReportModule", "LoadVATSummaries_SaleVATSummary", 0, F, 1, T)
        Assert.Equal({"Local-5%|800.00|40.00|||800.00|40.00", "Local-12%|150.00|18.00|||150.00|18.00"}, Rows(L))
        Assert.Equal("950.00|58.00", String.Join("|", R.Footer.Skip(1).Take(2)))
        ' A range with purchases and no return: P/2's 500 and its 60.
        Assert.Equal({"Local-12%|500.00|60.00|||500.00|60.00"}, Rows(R.Run("VATReportModule", "LoadVATSummaries_PurchaseVATSummary", 0, F, 1, T)))
        ' May leaves 67 of CGST and of SGST in hand (85 bought less 18 sold); June adds 30 - 29.
        L = R.Run("MixReport", "loadGSTSummary_old1", 0, F, 1, T, 2, "N", 3, "V")
        Assert.Equal({"Opening Balance||0.00|67.00|67.00|134.00", "GST Payable||0.00|68.00|68.00|136.00"}, {RowOf(L, "Opening Balance"), RowOf(L, "GST Payable")})
    End Sub

    <Fact>
    Public Sub PurchaseReturnRegistersKeepToTheOnePurchaseTypeAsked()
        Dim JulF As Date = #7/1/2024#, JulT As Date = #7/31/2024#
        ' PR/1: 4 Ink at 50, 200 + 5 + 5; PR/2: 5 Ink at 60, 300 + 15.
        For Each E As String() In {New String() {"Local Purchase", "08-07-2024|PR/1", "210.00", "4.00"}, New String() {"Central Purchase", "09-07-2024|PR/2", "315.00", "5.00"}}
            Assert.Equal({E(1) & "|Gita Mills|" & E(0) & "|" & E(2)}, Rows(R.Run("AccRepModule", "loadPurchaseReturnRegister", 0, "ALL", 3, "ONE", 4, E(0), 5, "--All Series--", 6, JulF, 7, JulT, 8, "Name")))
            Assert.Equal({E(1) & "|Gita Mills|" & E(0) & "|" & E(2)}, Rows(R.Run("AccRepModule", "loadPurchaseReturnRegister", 0, "ONE", 2, "Gita Mills", 3, "ONE", 4, E(0), 5, "--All Series--", 6, JulF, 7, JulT, 8, "Name")))
            Assert.Equal({E(1) & "|Gita Mills|" & E(0) & "|" & E(2)}, Rows(R.Run("MixReport", "loadPurchaseReturnRegister2", 0, "ALL", 3, "ONE", 4, E(0), 5, "--All Series--", 6, JulF, 7, JulT, 8, "Name", 17, "N")))
            Assert.Equal({E(1) & "|Gita Mills|Ink|" & E(0) & "|" & E(3) & "|Pcs"}, Rows(R.Run("InvRepModule", "loadInvRegStdPurchaseReturnRegister", 0, "ALL", 3, "ONE", 4, E(0), 5, "--All Series--", 6, JulF, 7, JulT, 8, "Name")))
        Next
    End Sub

    <Fact>
    Public Sub JulysVATReportsTakeEachVoucherByItsRegionRateAndRange()
        Dim JulF As Date = #7/1/2024#, JulT As Date = #7/31/2024#
        ' Sales: S/3 750 local (SGST 45), SR/1 150 back (SGST 9), S/4 800 inter-state (IGST 40).
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadMonthlyVATRegister", 0, "Sales Register", 1, JulF, 2, JulT, 3, "Y")
        Assert.Equal({"July|3|1,400.00|0.00|600.00|36.00|800.00|40.00|0.00|0.00"}, Rows(L))
        ' Purchases: P/3 2000 local (SGST 60 + 25), PR/1 200 back (SGST 5); P/4 1200 inter-state
        ' (IGST 60), PR/2 300 back (IGST 15).
        L = R.Run("VATReportModule", "LoadMonthlyVATRegister", 0, "Purchase Register", 1, JulF, 2, JulT, 3, "Y")
        Assert.Equal({"July|4|2,700.00|0.00|1,800.00|80.00|900.00|45.00|0.00|0.00"}, Rows(L))
        ' The purchase return book: PR/1 local (200 without its tax, SGST 5), PR/2 inter-state (300, IGST 15).
        L = R.Run("VATReportModule", "LoadVATRegister_PurchaseReturnBillWise", 0, JulF, 1, JulT, 4, "N")
        Assert.Equal({"08-07-2024|PR/1|Gita Mills||200.00|0.00|200.00|5.00|0.00|0.00|0.00|0.00", "09-07-2024|PR/2|Gita Mills||300.00|0.00|0.00|0.00|300.00|15.00|0.00|0.00"}, Rows(L))
        L = R.Run("VATReportModule", "LoadVATRegister_PurchaseReturnBillWise", 0, JulF, 1, JulT, 4, "Y")
        Assert.Equal({"08-07-2024|PR/1|Gita Mills||Ink|-4.00|Pcs|200.00|0.00|200.00|5.00|0.00|0.00|0.00|0.00", "09-07-2024|PR/2|Gita Mills||Ink|-5.00|Pcs|300.00|0.00|0.00|0.00|300.00|15.00|0.00|0.00"}, Rows(L))

        ' Each type and rate with its own July purchases and returns, tax CGST + SGST or IGST.
        L = R.Run("VATReportModule", "LoadVATSummaries_PurchaseVATSummary", 0, JulF, 1, JulT)
        Assert.Equal({"Local-5%|1,000.00|50.00|200.00|10.00|800.00|40.00", "Local-12%|1,000.00|120.00|||1,000.00|120.00", "Import-5%|1,200.00|60.00|300.00|15.00|900.00|45.00"}, Rows(L))
        Assert.Equal("3,200.00|230.00|500.00|25.00|2,700.00|205.00", String.Join("|", R.Footer.Skip(1).Take(6)))
        ' Days with returns only.
        L = R.Run("VATReportModule", "LoadVATSummaries_PurchaseVATSummary", 0, #7/8/2024#, 1, #7/9/2024#)
        Assert.Equal({"Local-5%|||200.00|10.00|-200.00|-10.00", "Import-5%|||300.00|15.00|-300.00|-15.00"}, Rows(L))
        L = R.Run("VATReportModule", "LoadVATSummaries_SaleVATSummary", 0, JulF, 1, JulT)
        Assert.Equal({"Local-12%|750.00|90.00|150.00|18.00|600.00|72.00", "Import-5%|800.00|40.00|||800.00|40.00"}, Rows(L))
        Assert.Equal("1,550.00|130.00|150.00|18.00|1,400.00|112.00", String.Join("|", R.Footer.Skip(1).Take(6)))
    End Sub

    <Fact>
    Public Sub JulysBillWiseRegistersAndTypeSummariesTakeEachVoucherByItsRegion()
        Dim JulF As Date = #7/1/2024#, JulT As Date = #7/31/2024#
        ' Local P/3 2000 (SGST 60 + 25) and PR/1 200 (SGST 5) taxable; Central P/4 1200 (IGST 60) and PR/2 300 (IGST 15) imports.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATRegister_PurchaseBillWise", 0, JulF, 1, JulT, 2, "Y", 5, "N")
        Assert.Equal({"02-07-2024|P/3|Purc|Gita Mills||2,000.00|0.00|2,000.00|85.00|0.00|0.00|0.00|0.00", "03-07-2024|P/4|Purc|Gita Mills||1,200.00|0.00|0.00|0.00|1,200.00|60.00|0.00|0.00",
                      "08-07-2024|PR/1|PRtn|Gita Mills||-200.00|0.00|-200.00|-5.00|0.00|0.00|0.00|0.00", "09-07-2024|PR/2|PRtn|Gita Mills||-300.00|0.00|0.00|0.00|-300.00|-15.00|0.00|0.00"}, Rows(L))
        ' Local S/3 750 (SGST 45) and SR/1 150 (SGST 9) taxable; Central S/4 800 zero rated, its
        ' buyer holding no country.
        L = R.Run("VATReportModule", "LoadVATRegister_SaleBillWise", 0, JulF, 1, JulT, 2, "Y", 5, "N")
        Assert.Equal({"15-07-2024|S/3|Sale|Asha Buyers||750.00|0.00|750.00|45.00|0.00|||", "16-07-2024|S/4|Sale|Asha Buyers||800.00|0.00|0.00|0.00|800.00|||",
                      "20-07-2024|SR/1|SRtn|Asha Buyers||-150.00|0.00|-150.00|-9.00|0.00|||"}, Rows(L))
        Assert.Equal({"20-07-2024|SR/1|Asha Buyers||150.00|0.00|150.00|9.00|0.00|||"}, Rows(R.Run("VATReportModule", "LoadVATRegister_SaleReturnBillWise", 0, JulF, 1, JulT, 4, "N")))
        ' July's only, tax CGST + SGST + IGST: Local 2000 / 170 less 200 / 10; Central 1200 / 60 less 300 / 15.
        L = R.Run("VATReportModule", "LoadVATSummaries_PurchaseTypeWiseSummary", 0, JulF, 1, JulT)
        Assert.Equal({"Local Purchase|2,000.00|170.00|200.00|10.00|1,800.00|160.00", "Central Purchase|1,200.00|60.00|300.00|15.00|900.00|45.00"}, Rows(L))
        ' Local 750 / 90 less 150 / 18; Central 800 / 40.
        L = R.Run("VATReportModule", "LoadVATSummaries_SaleTypeWiseSummary", 0, JulF, 1, JulT)
        Assert.Equal({"Local Sale|750.00|90.00|150.00|18.00|600.00|72.00", "Central Sale|800.00|40.00|||800.00|40.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub IGSTInputSummaryTakesTheClaimedMonthWithItsYear()
        ' P/4 (3-Jul, 1200 at IGST 5%, 60), its input tax claimed in March 2025 (the ITC screen
        ' outside this project writes the claim): within April to March.
        DatabaseHandles.Connection2.Execute("UPDATE GSTSummary SET ITCClaimedMonth = 3, ITCClaimedYear = 2025 WHERE VchNo = 'P/4'")
        Try
            Dim L As Windows.Forms.ListView = R.Run("MixReport", "loadIGSTSummary2", 0, #4/1/2024#, 1, #3/31/2025#, 2, "5", 5, "InputGstSummary", 7, "V", 8, "Y")
            Assert.Equal({"03-07-2024|Purc|P/4|Gita Mills|1,200.00|60.00"}, Rows(L))
            ' Claimed in July 2025, it is not July 2024's.
            DatabaseHandles.Connection2.Execute("UPDATE GSTSummary SET ITCClaimedMonth = 7 WHERE VchNo = 'P/4'")
            Assert.Empty(Rows(R.Run("MixReport", "loadIGSTSummary2", 0, #7/1/2024#, 1, #7/31/2024#, 2, "5", 5, "InputGstSummary", 7, "V", 8, "Y")))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE GSTSummary SET ITCClaimedMonth = 0, ITCClaimedYear = 0 WHERE VchNo = 'P/4'")
        End Try
    End Sub

    <Fact>
    Public Sub IndentAndOrderStatementsReadEachFilterFromItsOwnSlot()
        ' The indent lines by parameter: to-date in 7, unit in 8, amount in 9, parameters from 10.
        For Each P As String In {"loadIndentwiseStatementReportParadet", "loadIndentwiseStatementReportPurReqParadet"}
            Dim L As Windows.Forms.ListView = R.Run("MixReport2", P, 0, "Pen", 1, "Main Store", 5, "1", 6, F, 7, T, 8, "Main", 9, "Y", 10, "", 11, "", 12, "", 13, "", 14, "")
            Assert.StartsWith("07-06-2024|IN/1||Pen|Pcs|10.00||1,000.00", Row(L, 0))
        Next
        For Each Mode As String In {"Dated", "Due"}
            ' The orders fall due on their day: 4 Pen at 100 and 6 Ink at 80.
            Dim L As Windows.Forms.ListView = R.Run("MixReport2", "loadPurcOrderWO", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, Mode)
            Assert.Equal({"12-06-2024|PO/1|Gita Mills|Pen|4.00|Pcs|100.00|400.00"}, Rows(L))
            L = R.Run("MixReport2", "loadSalesOrderWO", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, Mode)
            Assert.Equal({"14-06-2024|SO/1|Asha Buyers|Ink|6.00|Pcs|80.00|480.00"}, Rows(L))
        Next
    End Sub
End Class

''' <summary>
''' TaxReportsCompany plus P/2 of 15-Jul-2024 from Shyam and Sons: 2 Shirt at 450 in Pcs and 1 Shirt
''' at 4000 in Box, so July holds Shirt in two units.
''' </summary>
Public Class TwoUnitsPurchaseCompany
    Inherits TaxReportsCompany

    Public Sub New()
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #7/15/2024#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"),
                                                                                            {New Object() {Co.Code("Shirt"), 2.0, 450.0}, New Object() {Co.Code("Shirt"), 1.0, 4000.0}}, Nothing)
        H.GridInfo(1).MainUnit = Co.Code("Box") : H.GridInfo(1).PerUnitSelection = Co.Code("Box")
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Sub
End Class

''' <summary>Purchase analyses on TwoUnitsPurchaseCompany.</summary>
Public Class TwoUnitsPurchaseAnalysesTests
    Implements IClassFixture(Of TwoUnitsPurchaseCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As TwoUnitsPurchaseCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub MonthlyItemPurchasesTotalAMonthWithTwoUnitsOnce()
        Dim L As Windows.Forms.ListView = R.Run("PurAnalysRepModule", "loadPurchaseItemWiseStandardMonthly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "July", 11, "Name", 12, "Main", 13, "Y", 14, "Y", 15, "Item Basic Amount")
        ' June 20 at 450; July 2 at 450 and 1 at 4000 (3 for 4900, 1633.33 each): 23 for 13900.
        Assert.EndsWith("|20.00|450.00|9,000.00|3.00|1,633.33|4,900.00|23.00|13,900.00", RowOf(L, "Shirt"))
        ' July's 4900 once in its footer; with Trouser's 9 (10 bought, 1 returned) 32 in all.
        Assert.Equal({"4,900.00", "32.00"}, {R.Footer(13), R.Footer(14)})
    End Sub

    <Fact>
    Public Sub PartyWisePurchasesCountAVoucherInTwoUnitsOnce()
        ' July: P/2 alone, 3 Shirt for 4900 (1633.33 each).
        Dim L As Windows.Forms.ListView = R.Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardDateVoucherWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, #7/1/2024#, 13, #7/31/2024#, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y")
        Assert.Equal({"Shyam and Sons|07AAACR1234A1Z5|3.00|1,633.33|4,900.00|1"}, Rows(L))
    End Sub

    <Fact>
    Public Sub NepaliDatePartyMonthlyPurchasesTakeTheEndMonth()
        ' April to June: June's P/1 of 9000 + 8000 for Shyam and Sons.
        AppGlobals.Comp_CompanyDateType = CompanyDateTypeAD
        Try
            Dim L As Windows.Forms.ListView = R.Run("PurAnalysRepModule", "loadPurchasePartyWiseStandardMonthly", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "June", 11, "Name", 12, "Main", 13, "N", 14, "N")
            Assert.Equal({"Shyam and Sons|||17,000.00||||||||||17,000.00"}, Rows(L))
        Finally
            AppGlobals.Comp_CompanyDateType = ""
        End Try
    End Sub
End Class

''' <summary>TaxReportsCompany plus S/2 of 15-Jul-2024 to Ram Traders: 3 Shirt at 610.50 (1831.50), a month of sales without a return.</summary>
Public Class JulySaleCompany
    Inherits TaxReportsCompany

    Public Sub New()
        VoucherFixture.SaveInv(Co, SALE, "S/2", #7/15/2024#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 3.0, 610.5}}, Nothing)
    End Sub
End Class

''' <summary>Sale analyses on JulySaleCompany, June and July: Shirt 8 sold for 4831.50 and 1 returned for 600, Trouser 2 sold for 2000.</summary>
Public Class JulySaleAnalysesTests
    Implements IClassFixture(Of JulySaleCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #7/31/2024#

    Public Sub New(ByVal Fixture As JulySaleCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub NettSaleItemRowsCountSalesUpAndReturnsDown()
        ' Shirt's sale row: 8 for 4831.50, 603.94 each, 12% GST 579.78; its return row -1 for -600.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise2", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y", 19, "Nett Sale")
        Assert.Contains("Shirt|Pcs|8.00|4,831.50|603.94|579.78|0.00|2.00|0.00", Rows(L))
        Assert.Equal({"9.00", "6,231.50"}, {R.Footer(2), R.Footer(3)})
    End Sub

    <Fact>
    Public Sub NetSaleGivesAnItemOneRowOfSalesLessReturns()
        ' Shirt: 8 - 1 for 4831.50 - 600, 604.50 each; GST 579.78 on sales and 72 on the return.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSale_Analysis_Item_Date_VchNo_Wise3", 0, "ALL", 3, "ALL", 6, "ALL", 9, "Date-Wise", 11, F, 13, T, 14, "Name", 15, "Main", 16, "Y", 17, "Y", 18, "Y", 19, "Net Sale")
        Assert.Equal({"Trouser|Pcs|2.00|2,000.00|1,000.00|240.00|0.00|1.00|0.00", "Shirt|Pcs|7.00|4,231.50|604.50|579.78|72.00|2.00|1.00"}, Rows(L))
        Assert.Equal({"9.00", "6,231.50"}, {R.Footer(2), R.Footer(3)})
    End Sub

    <Fact>
    Public Sub PartyMonthlySalesWithoutUnitTakeEachMonthsOwnReturns()
        ' No unit column (slot 12 none of Main, Alternate, Sub); June 7 - 1 for 5000 - 600, July 3 for 1831.50.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSale_Analysis_PartyWise_Month", 0, "ALL", 3, "ALL", 6, "ALL", 9, "April", 10, "July", 11, "Name", 12, "N", 13, "Y")
        Assert.Equal({"Ram Traders|0.00|0.00|0.00|0.00|6.00|4,400.00|3.00|1,831.50|9.00|6,231.50"}, Rows(L))
    End Sub

    <Fact>
    Public Sub PricesKeepTheirFraction()
        ' July: 3 Shirt for 1831.50, 610.50 each; no alternate quantity sold, so its price shows 0.
        Dim Jul As Date = #7/1/2024#
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadAllPartyAllItemSaleAnalysis", 0, "ALL", 3, Jul, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Summarized")
        Assert.Equal({"Shirt|3.00|Pcs|610.50|1,831.50"}, Rows(L))
        L = R.Run("SaleAnalysRepModule", "loadAllItemAllPartySaleAnalysis", 0, "ALL", 3, Jul, 4, T, 5, "Y", 6, "N", 7, "N", 8, "Summarized")
        Assert.Equal({"Shirt|3.00|Pcs|610.50|1,831.50"}, Rows(L))
        L = R.Run("SaleAnalysRepModule", "loadOneParty_OneItem_Wise", 0, "Ram Traders", 1, "Shirt", 2, "ALL", 5, Jul, 6, T, 7, "Y", 8, "Y", 9, "N")
        Assert.Equal({"S/2|15-07-2024|3.00|Pcs|610.50|0.00|Box|0.00|1,831.50"}, Rows(L))
    End Sub
End Class

''' <summary>Sale analyses by party group and by party and item, on TaxReportsCompany.</summary>
Public Class SaleAnalysesByPartyAndItemTests
    Implements IClassFixture(Of TaxReportsCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As TaxReportsCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub PartyGroupMonthlySalesTotalQuantityHasTheMonthsSign()
        ' June: 7 sold less 1 returned, in June's columns and in the year's total alike.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardMonthly1", 0, "N", 3, "Y", 4, "ALL")
        Assert.EndsWith("|6.00|4,400.00", RowOf(L, "Local Debtors"))
        Assert.Equal("6.00", R.Footer(25))
    End Sub

    <Fact>
    Public Sub PartyWiseItemSalesWithEveryUnitColumn()
        ' Price, alternate and sub units all shown: twelve columns, Trouser (2 at 1000) has no alternate or sub quantity.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadPartyWise_ItemWise", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "Y", 13, "Y", 15, "Item Basic Amount")
        Assert.Equal("|Trouser|2.00|Pcs|1,000.00|0.00||0.00|0.00||0.00|2,000.00", Row(L, 1))
    End Sub

    <Fact>
    Public Sub PartyWiseItemSalesPriceAnItemWithNoAlternateQuantity()
        ' No alternate or sub quantity sold: those prices are 0, not a division by zero.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadPartyWise_ItemWise_21062024", 0, "ALL", 3, "ALL", 6, "ALL", 9, F, 10, T, 11, "Y", 12, "Y", 13, "Y", 14, "Summarized", 15, "Item Basic Amount")
        Assert.Equal("Trouser|2.00|Pcs|1,000.00|0.00|Box|0.00|0.00|Box|0.00|2,000.00", RowOf(L, "Trouser"))
    End Sub

    <Fact>
    Public Sub SalesAndReturnsAveragePriceIsTheNetAmountOverTheNetQuantity()
        ' Shirt: 5 sold for 3000, 1 returned for 600, so 4 for 2400 at 600.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSalesOnePartyGroupItems", 0, "Garments", 1, "Ram Traders", 2, "N", 4, F, 5, T, 6, "Sales And Sales Return", 7, "Name", 8, "Y", 9, "Y", 10, "N", 11, "N", 13, "N", 14, "N")
        Assert.Equal("Shirt|Pcs|5.00|1.00|4.00|3,000.00|600.00|2,400.00|600.00", RowOf(L, "Shirt"))
        L = R.Run("SaleAnalysRepModule", "loadOneItem_GroupParties", 0, "Local Debtors", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Sales And Sales Return", 7, "Name", 8, "N", 9, "N", 10, "Y", 11, "N", 12, "N", 15, "Y")
        Assert.Equal({"Ram Traders|5.00|1.00|4.00|3,000.00|600.00|2,400.00|600.00"}, Rows(L))
    End Sub
End Class

''' <summary>Prices of the item-wise party-wise and the party group's group items sales on JulySaleCompany.</summary>
Public Class SaleAnalysesPricesTests
    Implements IClassFixture(Of JulySaleCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As JulySaleCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub ItemWisePartyPriceKeepsItsFraction()
        ' July: Ram Traders 3 Shirt for 1831.50, 610.50 each.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadItemWise_PartyWise12", 0, "ONE", 2, "Shirt", 3, "ALL", 6, "ALL", 9, #7/1/2024#, 10, #7/31/2024#, 11, "Y", 12, "N", 13, "N", 14, "ItemWise", 15, "Item Basic Amount")
        Assert.Equal({"Ram Traders|3.00|Pcs|610.50|1,831.50"}, Rows(L))
    End Sub

    <Fact>
    Public Sub GroupItemsSalesAndReturnsAveragePriceIsTheNetAmountOverTheNetQuantity()
        ' Shirt, June and July: 8 sold for 4831.50, 1 returned for 600, so 7 for 4231.50 at 604.50.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSalesOnePartyGroupGroupItems", 0, "Garments", 1, "Local Debtors", 2, "N", 4, #6/1/2024#, 5, #7/31/2024#, 6, "Sales And Sales Return", 7, "Name", 8, "Y", 9, "Y", 10, "N", 11, "N", 13, "N", 14, "N")
        Assert.Equal("Shirt|Pcs|8.00|1.00|7.00|4,831.50|600.00|4,231.50|604.50", RowOf(L, "Shirt"))
    End Sub
End Class

''' <summary>
''' TaxReportsCompany plus a June of the next books year, in the same year file (as the Tally import
''' writes every voucher there): S/3 of 16-Jun-2025 to Ram Traders, 1 Shirt at 600, and P/3 of
''' 15-Jun-2025 from Shyam and Sons, 1 Shirt at 450.
''' </summary>
Public Class NextYearJuneCompany
    Inherits TaxReportsCompany

    Public Sub New()
        VoucherFixture.SaveInv(Co, SALE, "S/3", #6/16/2025#, Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 1.0, 600.0}}, Nothing)
        VoucherFixture.SaveInv(Co, PURCHASE, "P/3", #6/15/2025#, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Co.Code("Shirt"), 1.0, 450.0}}, Nothing)
    End Sub
End Class

''' <summary>Party group analyses by month and by quarter on NextYearJuneCompany: June 2025 is not the books year's June.</summary>
Public Class PartyGroupAnalysesOfTheBooksYearTests
    Implements IClassFixture(Of NextYearJuneCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As NextYearJuneCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub MonthlySalesHoldOnlyTheBooksYearsJune()
        ' June 2024: 7 sold for 5000 less 1 returned for 600; S/3 would make it 7 for 5000.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardMonthly1", 0, "N", 3, "Y", 4, "ALL")
        Assert.Equal("Local Debtors|||||6.00|4,400.00" & New String("|"c, 19) & "6.00|4,400.00", RowOf(L, "Local Debtors"))
    End Sub

    <Fact>
    Public Sub QuarterlySalesHoldOnlyTheBooksYearsJune()
        ' The amounts with GST: S/1's 3360 + 2240 less SR/1's 672; S/3 would add to them.
        Dim L As Windows.Forms.ListView = R.Run("SaleAnalysRepModule", "loadSalesPartyGroupWiseStandardQuarterly", 0, "N", 3, "Y", 4, "ALL")
        Dim Cells() As String = RowOf(L, "Local Debtors").Split("|"c)
        Assert.Equal({"4,928.00", "4,928.00"}, {Cells(2), Cells(10)})
    End Sub

    <Fact>
    Public Sub MonthlyPurchasesHoldOnlyTheBooksYearsJune()
        ' June 2024: 30 bought less 1 returned; P/3 would make it 30.
        Dim L As Windows.Forms.ListView = R.Run("PurAnalysRepModule", "loadPurchasePartyGroupWiseStandardMonthly", 0, "N", 3, "Y", 4, "ALL")
        Dim Cells() As String = RowOf(L, "Local Debtors").Split("|"c)
        Assert.Equal({"29.00", "29.00"}, {Cells(5), Cells(25)})
    End Sub

    <Fact>
    Public Sub QuarterlyPurchasesHoldOnlyTheBooksYearsJune()
        Dim L As Windows.Forms.ListView = R.Run("PurAnalysRepModule", "loadPurchasePartyGroupWiseStandardQuarterly", 0, "N", 3, "Y", 4, "ALL")
        Dim Cells() As String = RowOf(L, "Local Debtors").Split("|"c)
        Assert.Equal({"29.00", "29.00"}, {Cells(1), Cells(9)})
    End Sub
End Class

''' <summary>
''' TaxReportsCompany plus July 2024 receipts with TCS at 0.1%: Ram Traders R/11 3-Jul 30,00,000,
''' R/12 10-Jul 25,00,000, R/13 20-Jul 10,00,000; Shyam and Sons R/14 5-Jul 10,00,000, R/15
''' 15-Jul 20,00,000.
''' </summary>
Public Class TcsReceiptsCompany
    Inherits TaxReportsCompany

    Public Sub New()
        For Each R As Object() In {New Object() {"R/11", #7/3/2024#, "Ram Traders", 3000000.0}, New Object() {"R/12", #7/10/2024#, "Ram Traders", 2500000.0},
                                   New Object() {"R/13", #7/20/2024#, "Ram Traders", 1000000.0}, New Object() {"R/14", #7/5/2024#, "Shyam and Sons", 1000000.0},
                                   New Object() {"R/15", #7/15/2024#, "Shyam and Sons", 2000000.0}}
            Dim Party As Long = Co.Code(R(2))
            Dim Tcs As New AccountingVoucherUDT.udtAccTCS
            Tcs.Method = 1 : Tcs.RefNo = R(0) : Tcs.MasterCode1 = Party : Tcs.MasterCode2 = Party : Tcs.EntryDate = R(1) : Tcs.DateOfCredit = R(1)
            Tcs.VchAmt = R(3) : Tcs.TCSRate = 0.1 : Tcs.TCSAmt = R(3) / 1000 : Tcs.OtherAmt = R(3) + R(3) / 1000
            VoucherFixture.SaveAcc(Co, RECEIPT, R(0), R(1), {New Object() {Co.Code("Cash"), -CDbl(R(3))}, New Object() {Party, CDbl(R(3))}}, Nothing, 0, Nothing, {Tcs})
        Next
    End Sub
End Class

''' <summary>The TCS threshold and the annexure's purchase columns on TcsReceiptsCompany.</summary>
Public Class TcsThresholdTests
    Implements IClassFixture(Of TcsReceiptsCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As TcsReceiptsCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EligibleReceiptIsEachPartysPeriodTotalAboveTheThreshold()
        ' July: Ram Traders 65,00,000 on three dates, 15,00,000 above the 50,00,000 threshold;
        ' Shyam and Sons 30,00,000 on two, below it. TCS collected: all of the party's rows, June's 4040 too.
        Dim L As Windows.Forms.ListView = R.Run("TDSTCSRepModule", "loadRecieptsEligibleForTCS", 0, #7/1/2024#, 1, #7/31/2024#)
        Assert.Equal({"|Ram Traders|65,00,000.00|65,00,000.00|15,00,000.00|0.10||65,10,540.00", "|Shyam and Sons|30,00,000.00|30,00,000.00|0.00|0.10||30,03,000.00"}, Rows(L).OrderBy(Function(S) S).ToArray())
        Assert.Equal({"95,00,000.00", "15,00,000.00"}, {R.Footer(2), R.Footer(4)})
    End Sub

    <Fact>
    Public Sub CombinedAnnexurePutsPlainPurchasesUnderOthers()
        ' June: Shyam and Sons' goods purchases (16,200), of no capital purchase type, under Goods Purchase Others.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATReports_VATAnnaxure13combined", 0, #6/1/2024#, 1, #6/30/2024#, 2, "0")
        Assert.StartsWith("|Party Sales/Purchase and Balances Under 1,00,000.00|2,200.00|0.00|0.00|16,200.00|0.00|16,200.00|", Row(L, 0))
    End Sub
End Class

''' <summary>
''' PenAndInkCompany plus items Chalk (Zero Rated) and Slate (no tax category), and in August 2024:
''' S/5 5-Aug (2 Pen at 75000, 1,50,000 to Asha Buyers), P/5 6-Aug Central (10 Chalk at 20), PR/3
''' 7-Aug Central (the 10 Chalk back), P/6 8-Aug (5 Slate at 10) and S/6 9-Aug (1 Slate at 20), the
''' Slate lines taxed by hand at 6% + 6%.
''' </summary>
Public Class PenAndInkAugustCompany
    Inherits PenAndInkCompany

    Public Sub New()
        For Each I As String() In {New String() {"Chalk", "Zero Rated"}, New String() {"Slate", ""}}
            Dim Itm As New MasterConfig.udtMasterItem
            Itm.Name = I(0) : Itm.PrintName = I(0) : Itm.UnderGrp = Co.Code("Stationery") : Itm.MainUnit = Co.Code("Pcs") : Itm.MaintainStk = True
            If I(1) <> "" Then Itm.TaxCategory = Co.Code(I(1))
            Assert.Equal("Saved", Config.SetItemMaster(Itm, "Admin"))
            Co.Code(I(0)) = Config.AfterSaveMasterCode
        Next
        Dim Chalk As Long = Co.Code("Chalk"), Slate As Long = Co.Code("Slate")
        For Each V As Object() In {New Object() {SALE, "S/5", #8/5/2024#, New Object() {New Object() {Co.Code("Pen"), 2.0, 75000.0}}, "Local"},
                                   New Object() {PURCHASE, "P/5", #8/6/2024#, New Object() {New Object() {Chalk, 10.0, 20.0}}, "Central"},
                                   New Object() {PURCHASE_RETURN, "PR/3", #8/7/2024#, New Object() {New Object() {Chalk, 10.0, 20.0}}, "Central"},
                                   New Object() {PURCHASE, "P/6", #8/8/2024#, New Object() {New Object() {Slate, 5.0, 10.0}}, "Local"},
                                   New Object() {SALE, "S/6", #8/9/2024#, New Object() {New Object() {Slate, 1.0, 20.0}}, "Local"}}
            Dim Selling As Boolean = V(0) = SALE
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), Co.Code(If(Selling, "Asha Buyers", "Gita Mills")), Co.Code(V(4) & If(Selling, " Sale", " Purchase")), V(3), Nothing)
            With H.GridInfo(0)
                If .ItemCode = Slate Then .CGSTPer = 6 : .SGSTPer = 6 : .CGSTAmt = .Amount * 0.06 : .SGSTAmt = .CGSTAmt : .NetAmt = .AmtBeforeTax + .CGSTAmt + .SGSTAmt
            End With
            H.Rectype = Const_Management.GetVchRectypeID(V(0), "Fixed Mode", "").newRectypeID
            Call New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
    End Sub
End Class

''' <summary>Tax reports on PenAndInkAugustCompany.</summary>
Public Class PenAndInkAugustTests
    Implements IClassFixture(Of PenAndInkAugustCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()
    Private ReadOnly AugF As Date = #8/1/2024#, AugT As Date = #8/31/2024#

    Public Sub New(ByVal Fixture As PenAndInkAugustCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AnnexureThirteenWeighsAPartyByThePeriodsSales()
        ' July: Asha Buyers sold 1,400 (S/3 750, S/4 800, SR/1 150 back), opening 1,344 (S/1 336, S/2
        ' 1,008) and closing 2,856, all under the limit; S/5's 1,50,000 falls in August.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATReports_VATAnnaxure13Debitor", 0, #7/1/2024#, 1, #7/31/2024#, 2, "0")
        Assert.Equal({"|Party Sales and Balances Under 1,00,000.00|1,344.00|0.00|1,400.00|1,400.00|2,856.00"}, Rows(L))
        L = R.Run("VATReportModule", "LoadVATReports_VATAnnaxure13combined", 0, #7/1/2024#, 1, #7/31/2024#, 2, "0")
        ' The combined annexure weighs her the same way: one summary row, July's sales 1,400.00 again.
        Assert.Equal({"|Party Sales/Purchase and Balances Under 1,00,000.00|4,074.00|0.00|0.00|2,700.00|0.00|2,700.00|0.00|1,400.00|1,400.00|8,491.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub InvalidTaxRateListsShowTheItemsOwnRate()
        ' June, combined: each item's local rate (its category's CGST) against the voucher's rate.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATReports_InvalidTaxRateSalecombined", 0, #6/1/2024#, 1, #6/30/2024#)
        Assert.Equal({"05-06-2024|Sales|S/2|Ink|2.50|5.00|840.00|20.00", "05-06-2024|Sales|S/2|Pen|6.00|12.00|168.00|9.00"}, Rows(L))
        L = R.Run("VATReportModule", "LoadVATReports_InvalidTaxRatePurchase", 0, #6/1/2024#, 1, #6/30/2024#, 2, "Combined")
        Assert.Equal({"10-06-2024|Purchase|P/2|Pen|6.00|12.00|560.00|30.00"}, Rows(L))
        ' August, local: Slate has no tax category, so its rate reads 0 against the 12 on P/6 and S/6.
        L = R.Run("VATReportModule", "LoadVATReports_InvalidTaxRatePurchase", 0, AugF, 1, AugT, 2, "Local")
        Assert.Equal({"08-08-2024|Purchase|P/6|Slate|0.00|12.00|56.00|3.00"}, Rows(L))
        L = R.Run("VATReportModule", "LoadVATReports_InvalidTaxRateSaleLocal", 0, AugF, 1, AugT)
        Assert.Equal({"05-08-2024|Sales|S/5|Pen|6.00|12.00|1,68,000.00|9,000.00", "09-08-2024|Sales|S/6|Slate|0.00|12.00|22.40|1.20"}, Rows(L))
    End Sub

    <Fact>
    Public Sub PurchaseReturnBookCountsAZeroRatedImportOnce()
        ' PR/3: 200 of Chalk at 0% back to an inter-state supplier, non-VAT only.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATRegister_PurchaseReturnBillWise", 0, AugF, 1, AugT, 4, "N")
        Assert.Equal({"07-08-2024|PR/3|Gita Mills||200.00|200.00|0.00|0.00|0.00|0.00|0.00|0.00"}, Rows(L))
    End Sub
End Class

''' <summary>
''' PenAndInkCompany plus tax category Exempt (zero tax type 0), items Salt (Zero Rated, zero tax type
''' 1) and Rice (Exempt), S/5 of 5-Aug-2024 to Asha Buyers: 10 Salt at 20, 5 Rice at 60 and 1 Pen
''' at 150 (GST 12%); and, their header naming no material centre, P/5 of 2-Sep-2024 from Gita Mills
''' (2 Pen at 100) and S/6 of 5-Sep-2024 to Asha Buyers (1 Pen at 150).
''' </summary>
Public Class ZeroRateSaleCompany
    Inherits PenAndInkCompany

    Public Sub New()
        Dim Tax As New MasterConfig.udtMasterTaxCategory
        Tax.Name = "Exempt" : Tax.ZeroTaxType = 0
        Assert.Equal("Saved", Config.SetTaxCategoryMaster(Tax, "Admin"))
        Co.Code("Exempt") = Config.AfterSaveMasterCode
        For Each I As String() In {New String() {"Salt", "Zero Rated"}, New String() {"Rice", "Exempt"}}
            Dim Itm As New MasterConfig.udtMasterItem
            Itm.Name = I(0) : Itm.PrintName = I(0) : Itm.UnderGrp = Co.Code("Stationery") : Itm.MainUnit = Co.Code("Pcs") : Itm.TaxCategory = Co.Code(I(1)) : Itm.MaintainStk = True
            Assert.Equal("Saved", Config.SetItemMaster(Itm, "Admin"))
            Co.Code(I(0)) = Config.AfterSaveMasterCode
        Next
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/5", #8/5/2024#, Co.Code("Asha Buyers"), Co.Code("Local Sale"),
            {New Object() {Co.Code("Salt"), 10.0, 20.0}, New Object() {Co.Code("Rice"), 5.0, 60.0}, New Object() {Co.Code("Pen"), 1.0, 150.0}}, Nothing)
        H.Rectype = Const_Management.GetVchRectypeID(SALE, "Fixed Mode", "").newRectypeID
        Call New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        For Each V As Object() In {New Object() {PURCHASE, "P/5", #9/2/2024#, "Gita Mills", "Local Purchase", 2.0, 100.0}, New Object() {SALE, "S/6", #9/5/2024#, "Asha Buyers", "Local Sale", 1.0, 150.0}}
            H = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), Co.Code(V(3)), Co.Code(V(4)), {New Object() {Co.Code("Pen"), V(5), V(6)}}, Nothing)
            H.MatCent = 0 : H.Rectype = Const_Management.GetVchRectypeID(V(0), "Fixed Mode", "").newRectypeID
            Call New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
    End Sub
End Class

''' <summary>The VAT summary and its drill-downs on ZeroRateSaleCompany, in August and September 2024.</summary>
Public Class VATSummaryZeroRatesTests
    Implements IClassFixture(Of ZeroRateSaleCompany), IDisposable
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly R As New ReportRunner()

    Public Sub New(ByVal Fixture As ZeroRateSaleCompany)
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub EachZeroRateSaleRowTakesItsOwnZeroTaxType()
        ' Rice's 300 is exempt and Salt's 200 nil rated; the sale total is 300 + 200 + Pen's 150.
        Dim L As Windows.Forms.ListView = R.Run("VATReportModule", "LoadVATSummaries_VATSummary", 0, #8/1/2024#, 1, #8/31/2024#)
        Assert.Equal({"Exempt|300.00|0.00|0.00|0.00|300.00|0.00", "Nill Rate|200.00|0.00|0.00|0.00|200.00|0.00"}, {RowOf(L, "Exempt"), RowOf(L, "Nill Rate")})
        Assert.Equal(" Total |650.00|18.00|0.00|0.00|650.00|18.00", Row(L, L.Items.Count - 1))
    End Sub

    <Fact>
    Public Sub RateDrillDownsListAVoucherWithoutAStoreWithItsWholeTax()
        ' P/5: 200 and CGST and SGST of 12 each; S/6: 150 and 9 each.
        Assert.Equal({"02-09-2024|P/5|Gita Mills|224.00|24.00|"}, Rows(R.Run("VATReportModule", "LoadVATSummaries_Purchase", 0, #9/1/2024#, 1, #9/30/2024#, 2, "0", 3, "12")))
        Assert.Equal({"05-09-2024|S/6|Asha Buyers|168.00|18.00|"}, Rows(R.Run("VATReportModule", "LoadVATSummaries_Sales", 0, #9/1/2024#, 1, #9/30/2024#, 2, "0", 3, "12")))
    End Sub
End Class
