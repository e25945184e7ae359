Imports GALRAZO

''' <summary>
''' The trial balance, cost centre, interest, depreciation and ledger reports of AccRepModule, run
''' as a report window runs them, on
''' VoucherFixture's company with June 2024 vouchers, plus: groups Fixed Assets, Cash-in-Hand and
''' Bank Accounts under their fixed codes 104, 111 and 112 with accounts Machinery (opening 100000
''' Dr, depreciation 15% a year, 7.5% for half a year), Petty Cash and City Bank (opening 10000
''' Dr); bill-by-bill account Hari Stores under Local Debtors; cost centre group Branches with
''' Delhi Office and Mumbai Office; and in June: journal J/2 adding 20000 of Machinery paid from
''' City Bank, contra CT/2 moving 500 from City Bank to Petty Cash, payment PY/2 of 150 for
''' Packing from Petty Cash, journal J/3 billing Hari Stores 1000 (bill H/1) and receipt R/3 of
''' 800 from Hari Stores into Cash, 600 of it against H/1. What the reports read and screens
''' outside this project write is inserted, as ConfigurationTests and AccountSummaryAndRegisterTests do: the
''' company record (financial year and books from 1-Apr-2024, two decimals, English dates), the
''' Company Act figures of Machinery,
''' Ram Traders' own cost centre (Delhi Office), the cost centres' group, the cost centre
''' allocations (J/1's Purchase 200 to Delhi and 100 to Mumbai, S/1's Sales 3000 and R/1's Ram
''' Traders 4000 to Delhi) and the opening allocation of Ram Traders' 1500 Dr to Delhi Office, two
''' saved shortcut keys and a counter settlement of S/1. The vouchers of this fixture are in
''' series Main. The report working file is made by CreateCompDB.TmpDatabase, as the program
''' makes it.
''' </summary>
Public Class TrialBalanceCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        Co = Make(TmpName)
    End Sub

    Public Shared Function Make(Optional ByVal TmpName As String = Nothing) As MastersFixture.MastersCompany
        If TmpName Is Nothing Then TmpName = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()

        For Each G As Object() In {New Object() {104L, "Fixed Assets"}, New Object() {111L, "Cash-in-Hand"}, New Object() {112L, "Bank Accounts"}}
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.MasterCode = G(0) : Grp.Name = G(1) : Grp.PrimaryGrp = True
            Save(Co, Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        Next
        For Each A As Object() In {New Object() {"Machinery", 104L, 100000.0}, New Object() {"Petty Cash", 111L, 0.0}, New Object() {"City Bank", 112L, 10000.0}, New Object() {"Hari Stores", Co.Code("Local Debtors"), 0.0}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = A(1) : Acc.OpnBal = A(2) : Acc.OpnBalDRCR = 1
            If Acc.Name = "Machinery" Then Acc.AnnualDepRate = 15 : Acc.HalfDepRate = 7.5 : Acc.BalanceCompAct = 90000
            If Acc.Name = "Hari Stores" Then Acc.BillByBill = True
            Save(Co, Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Next
        Dim Series As New MasterConfig.udtMasterGeneral
        Series.Name = "Main" : Series.AliasName = "Main" : Series.PrintName = "Main" : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
        Save(Co, Series.Name, Co.Config.SetGeneralMaster(Series, "Admin"))
        Dim CC As New MasterConfig.udtMasterGeneral
        CC.Name = "Branches" : CC.PrintName = CC.Name : CC.MasterType = MasterConfig.eMasterType.CostCenterGroup
        Save(Co, CC.Name, Co.Config.SetGeneralMaster(CC, "Admin"))
        For Each Name As String In {"Delhi Office", "Mumbai Office"}
            CC = New MasterConfig.udtMasterGeneral
            CC.Name = Name : CC.PrintName = Name : CC.MasterType = MasterConfig.eMasterType.CostCenter
            Save(Co, Name, Co.Config.SetGeneralMaster(CC, "Admin"))
        Next

        Co.Code("J/2") = SaveVch(Co, JOURNAL, "J/2", #6/24/2024#, {New Object() {Co.Code("Machinery"), -20000.0}, New Object() {Co.Code("City Bank"), 20000.0}}, Nothing)
        Co.Code("CT/2") = SaveVch(Co, CONTRA, "CT/2", #6/24/2024#, {New Object() {Co.Code("Petty Cash"), -500.0}, New Object() {Co.Code("City Bank"), 500.0}}, Nothing)
        Co.Code("PY/2") = SaveVch(Co, PAYMENT, "PY/2", #6/25/2024#, {New Object() {Co.Code("Packing"), -150.0}, New Object() {Co.Code("Petty Cash"), 150.0}}, Nothing)
        Dim Bill As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Co.Code("Hari Stores"), "New Ref.", "H/1", 1, -1000.0)
        Bill.Dated = #6/26/2024#
        Co.Code("J/3") = SaveVch(Co, JOURNAL, "J/3", #6/26/2024#, {New Object() {Co.Code("Hari Stores"), -1000.0}, New Object() {Co.Code("Sales"), 1000.0}}, {Bill})
        Bill = VoucherFixture.NewBill(Co.Code("Hari Stores"), "Adj. Ref.", "H/1", 2, 600.0)
        Bill.Dated = #6/28/2024#
        Co.Code("R/3") = SaveVch(Co, RECEIPT, "R/3", #6/28/2024#, {New Object() {Co.Code("Cash"), -800.0}, New Object() {Co.Code("Hari Stores"), 800.0}}, {Bill})

        ' The Company Act figures of the fixed asset (cost, useful life in years, date of purchase and class).
        ' Ram Traders' own cost centre.
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V67 = " & Co.Code("Delhi Office") & " WHERE Code = " & Co.Code("Ram Traders"))
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V69 = 120000, V70 = 15, T93 = '01-04-2022', T94 = 'Plant' WHERE Code = " & Co.Code("Machinery"))
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET ParentGrp = " & Co.Code("Branches") & " WHERE Code IN (" & Co.Code("Delhi Office") & "," & Co.Code("Mumbai Office") & ")")
        Dim J1 As Long = Val("" & MastersFixture.ReadValue("SELECT VchCode FROM Tran1 WHERE VchNo = 'J/1'"))
        Dim S1 As Long = Val("" & MastersFixture.ReadValue("SELECT VchCode FROM Tran1 WHERE VchNo = 'S/1'"))
        Dim R1 As Long = Val("" & MastersFixture.ReadValue("SELECT VchCode FROM Tran1 WHERE VchNo = 'R/1'"))
        For Each R As Object() In {New Object() {J1, Co.Code("Purchase"), Co.Code("Delhi Office"), 1, 16, "J/1", "22-Jun-2024", -200},
                                   New Object() {J1, Co.Code("Purchase"), Co.Code("Mumbai Office"), 2, 16, "J/1", "22-Jun-2024", -100},
                                   New Object() {S1, Co.Code("Sales"), Co.Code("Delhi Office"), 1, 9, "S/1", "16-Jun-2024", 3000},
                                   New Object() {R1, Co.Code("Ram Traders"), Co.Code("Delhi Office"), 1, 14, "R/1", "21-Jun-2024", 4000}}
            DatabaseHandles.Connection2.Execute("INSERT INTO TranCostCenter (VchCode, MasterCode1, MasterCode2, SrNo, VchType, Vchno, Dated, SeriesCode, Value1, Narration) VALUES (" &
                                                R(0) & "," & R(1) & "," & R(2) & "," & R(3) & "," & R(4) & ",'" & R(5) & "',#" & R(6) & "#,0," & R(7) & ",'')")
        Next
        DatabaseHandles.Connection2.Execute("INSERT INTO CostCenterDetails (Mastercode, SrNo, Mastercode2, Amount, DrCr) VALUES (" & Co.Code("Delhi Office") & ", 1, " & Co.Code("Ram Traders") & ", 1500, 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO Settlement (SeriesCode, Dated, VchType, VchCode, CashAmt, Card1Amt) VALUES (" & Co.Code("Main") & ", #16-Jun-2024#, 9, " & S1 & ", 3000, 2700)")
        For Each K As String() In {New String() {"Sales Register", "Alt + R", "Alt Key"}, New String() {"Day Book", "Ctrl + D", "Ctrl Key"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO ShortcutKeys (Menuinfo, KeyCombination, Basis) VALUES ('" & K(0) & "', '" & K(1) & "', '" & K(2) & "')")
        Next

        Dim Creator As New CreateCompDB
        Creator.TmpDatabase(TmpName)
        Return Co
    End Function

    ''' <summary>VoucherFixture.SaveAcc's voucher in series Main, as the voucher window saves one.</summary>
    Private Shared Function SaveVch(ByVal Co As MastersFixture.MastersCompany, ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Lines As Object(), ByVal Bills As AccountingVoucherUDT.udtMasterOpn()) As Long
        Dim V As New AccountingVoucherUDT.udtAccountingVch
        V.SeriesCode = Co.Code("Main") : V.VchType = VchType : V.VchNo = VchNo : V.VchDate = Dated : V.PDCDate = Dated
        V.Narr1 = "Voucher " & VchNo : V.GstNature = "Not Applicable" : V.CurrencyRate = 1
        ReDim V.UdtTranBodyDetails(Lines.Length - 1)
        For I As Integer = 0 To Lines.Length - 1
            With V.UdtTranBodyDetails(I)
                .SrNo = I + 1 : .VchType = VchType : .VchDate = Dated : .VchNo = VchNo : .Mastercode1 = Lines(I)(0) : .Amount = Lines(I)(1)
                If .Amount < 0 Then .DebitAmt = -.Amount Else .CreditAmt = .Amount : V.VchAmt += .Amount
            End With
        Next
        V.PartyCode = V.UdtTranBodyDetails(0).Mastercode1
        V.udtMasterOpnDetails = Bills
        Return New AccountingVoucherUDT().SetAccvchDetails(V, VchType, "Admin", #4/1/2024#, Date.MinValue)
    End Function

    Private Shared Sub Save(ByVal Co As MastersFixture.MastersCompany, ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        If AuditConnection.State = 1 Then AuditConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class

Public Class TrialBalanceAndLedgerTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs report Proc of AccRepModule as a report window does (see ReportRunner), the unset filters "N", "Kind" for a grouped report's master type.</summary>
    Private Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run("AccRepModule", Proc, Filters) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

    ''' <summary>The first row whose first cell, trimmed, is Text, without the cell's indent.</summary>
    Private Shared Function RowOf(ByVal List As Windows.Forms.ListView, ByVal Text As String) As String
        For i As Integer = 0 To List.Items.Count - 1
            If List.Items(i).Text.Trim() = Text Then Return Row(List, i).TrimStart()
        Next
        Return Nothing
    End Function

    ''' <summary>The footer totals from index From on, joined by "|".</summary>
    Private Function Totals(ByVal From As Integer, ByVal Count As Integer) As String
        Return String.Join("|", Footer.Skip(From).Take(Count))
    End Function
    <Fact>
    Public Sub TrialBalancesOnlyGivesEachAccountsBalanceAsOnTheDate()
        Dim List As Windows.Forms.ListView = Run("loadTrialBalance", 0, "ALL", 3, #6/30/2024#, 4, "name", 5, "N", 6, "N", 9, "Closing Balance", 11, "N")
        Assert.Equal("Trial Balances Only", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|2,378.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("Shyam and Sons||13,794.00", RowOf(List, "Shyam and Sons"))
        Assert.Equal("City Bank||10,500.00", RowOf(List, "City Bank"))
        Assert.Null(RowOf(List, "IGST"))
        Assert.Equal("1,44,444.00|33,644.00", Totals(1, 2))
        ' The companies' opening balances differ by 1500 + 100000 + 10000 Dr less 700 Cr.
        Assert.Equal("Difference In Trial : 1,10,800.00", Labels("Lbl_Footer2").Text)

        ' A group's accounts with their parent group, as on the day before.
        List = Run("loadTrialBalance", 0, "GROUP", 1, "Sundry Debtors", 3, #6/30/2024#, 4, "name", 5, "Y", 6, "Y", 9, "Opening Balance", 11, "N")
        Assert.Equal("Hari Stores|Local Debtors|200.00|", RowOf(List, "Hari Stores"))
        Assert.Equal("2,578.00|13,794.00", Totals(2, 2))

        List = Run("loadTrialBalance_Old", 0, "ALL", 3, #6/30/2024#, 4, "name", 9, "Closing Balance", 10, "Y")
        Assert.Equal("Machinery|1,20,000.00|", RowOf(List, "Machinery"))
        Assert.Equal("1,44,444.00|33,644.00", Totals(1, 2))

        Assert.Equal(0, Run("loadTrialBalance", 0, "GROUP", 1, "Nobody", 3, #6/30/2024#, 4, "name", 5, "N", 6, "N", 9, "Closing Balance", 11, "N").Items.Count)
    End Sub

    <Fact>
    Public Sub TrialBalanceDetailedGivesOpeningMovementAndClosingOfEachAccount()
        Dim List As Windows.Forms.ListView = Run("LoadDetailed_alpha_trial", 0, "GROUP", 1, "Local Debtors", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "ALL", 12, "Y")
        Assert.Equal("Trial Balance - Detailed", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|1,500.00 Dr.|5,700.00|4,822.00|2,378.00 Dr.", RowOf(List, "Ram Traders"))
        Assert.Equal("Shyam and Sons|700.00 Cr.|6,146.00|19,240.00|13,794.00 Cr.", RowOf(List, "Shyam and Sons"))
        Assert.Equal(3, List.Items.Count)

        ' The older form signs the balances: debit below zero. The balance difference is the
        ' signed closing; its total, 200 + 2378 Dr less 13794 Cr, is the group's 11216 Cr.
        List = Run("LoadDetailed_alpha_trial_old", 0, "GROUP", 1, "Local Debtors", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "ALL", 11, "Closing Balance", 12, "Y")
        Assert.Equal("Ram Traders|-1,500.00|5,700.00|4,822.00|-2,378.00|-2,378.00", RowOf(List, "Ram Traders"))
        Assert.Equal("12,846.00|24,862.00|11,216.00|11,216.00", Totals(2, 4))
        ' Split into Dr and Cr, each closing stands in its own column alone, whichever accounts
        ' are listed (all three moved in June).
        For Each Shown As String In {"ALL", "MOVED ONLY", "MOVED/CLOSING BAL"}
            List = Run("LoadDetailed_alpha_trial_old", 0, "GROUP", 1, "Local Debtors", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, Shown, 7, "Y", 11, "Closing Balance", 12, "Y")
            Assert.Equal("Ram Traders|1,500.00||5,700.00|4,822.00|2,378.00||-2,378.00", RowOf(List, "Ram Traders"))
            Assert.Equal("Shyam and Sons||700.00|6,146.00|19,240.00||13,794.00|13,794.00", RowOf(List, "Shyam and Sons"))
            Assert.Equal("2,578.00|13,794.00|11,216.00", Totals(5, 3))
        Next
    End Sub

    <Fact>
    Public Sub GroupedTrialBalanceTotalsEachGroup()
        ' Every group with its own accounts; only the primary groups, each with those under it.
        Dim List As Windows.Forms.ListView = Run("LoadBal_Grp_trial", 0, "As On Date", 2, #6/30/2024#, 3, "All Groups", 4, "N", 7, "Closing Balance")
        Assert.Equal("Trial Balance (Grouped)", Labels("LableHading").Text)
        Assert.Equal("Local Debtors||11,216.00", RowOf(List, "Local Debtors"))
        Assert.Null(RowOf(List, "Sundry Debtors"))
        List = Run("LoadBal_Grp_trial", 0, "As On Date", 2, #6/30/2024#, 3, "Only Primary Group", 4, "N", 7, "Closing Balance")
        Assert.Equal("Sundry Debtors||11,216.00", RowOf(List, "Sundry Debtors"))
        Assert.Equal("General Ledgers|12,166.00|", RowOf(List, "General Ledgers"))
        Assert.Equal("1,32,516.00|21,716.00", Totals(1, 2))
        ' The opening balances of a month are those of the day before its first day.
        List = Run("LoadBal_Grp_trial", 0, "Month", 1, "June", 3, "Only Primary Group", 4, "N", 7, "Opening Balance")
        Assert.Equal("Sundry Debtors|800.00|", RowOf(List, "Sundry Debtors"))

        List = Run("LoadBal_Grp_trial_old", 0, "As On Date", 2, #6/30/2024#, 3, "Only Primary Group", 4, "N", 7, "Closing Balance")
        Assert.Equal("Sundry Debtors||11,216.00", RowOf(List, "Sundry Debtors"))
        Assert.Equal("1,32,516.00|21,716.00", Totals(1, 2))
    End Sub

    <Fact>
    Public Sub GroupedDetailedTrialBalanceGivesEachGroupsMovement()
        Dim List As Windows.Forms.ListView = Run("LoadDetailed_Grp_trial", 0, "Date-Wise", 2, #6/1/2024#, 4, #6/30/2024#, 5, "Only Primary Group")
        Assert.Equal("Trial Balance (Grouped Detailed)", Labels("LableHading").Text)
        Assert.Equal("Sundry Debtors|800.00 Dr|12,846.00|24,862.00|11,216.00 Cr", RowOf(List, "Sundry Debtors"))
        Assert.Equal("Bank Accounts|10,000.00 Dr|0.00|20,500.00|10,500.00 Cr", RowOf(List, "Bank Accounts"))
        ' Opened on a group, the accounts directly under it, each once.
        List = Run("LoadDetailed_Grp_trial", 0, "Date-Wise", 2, #6/1/2024#, 4, #6/30/2024#, 5, "Only Primary Group", 7, "Local Debtors", "Kind", "Y")
        Assert.Equal({"Hari Stores|Acc|0.00|1,000.00|800.00|200.00 Dr", "Ram Traders|Acc|1,500.00 Dr|5,700.00|4,822.00|2,378.00 Dr", "Shyam and Sons|Acc|700.00 Cr|6,146.00|19,240.00|13,794.00 Cr"}, Rows(List))

        List = Run("LoadDetailed_Grp_trial_old", 0, "Date-Wise", 2, #6/1/2024#, 4, #6/30/2024#, 5, "Only Primary Group", 6, "N")
        Assert.Equal("Sundry Debtors|800.00 Dr|12,846.00|24,862.00|11,216.00 Cr", RowOf(List, "Sundry Debtors"))
        Assert.Equal("59,658.00|59,658.00", Totals(2, 2))
    End Sub

    <Fact>
    Public Sub TreeViewTrialBalanceShowsGroupsAboveTheirAccounts()
        Dim List As Windows.Forms.ListView = Run("loadTrial_Hierarchical_balance", 0, "GROUP", 1, "Sundry Debtors", 2, #6/30/2024#, 3, "name", 4, "Y", 5, "Y", 8, "N", 12, "N")
        Assert.Equal("Trial Balance (Tree View)", Labels("LableHading").Text)
        Assert.Equal("Sundry Debtors|||11,216.00|", RowOf(List, "Sundry Debtors"))
        Assert.Equal("Hari Stores||200.00||", RowOf(List, "Hari Stores"))
        Assert.Equal("2,578.00||13,794.00", Totals(2, 3))

        List = Run("loadTrial_Hierarchical_balance_old", 0, "ALL", 2, #6/30/2024#, 3, "name", 4, "Y", 5, "Y", 8, "N", 11, "Closing Balance")
        Assert.Equal("Fixed Assets|1,20,000.00|||", RowOf(List, "Fixed Assets"))
        Assert.Equal("1,32,516.00|1,44,444.00|21,716.00|33,644.00", Totals(1, 4))

        List = Run("loadTrial_Hierarchical_balance_0362024", 0, "ALL", 2, #6/30/2024#, 3, "name", 4, "Y", 5, "Y", 8, "N", 11, "Closing Balance")
        Assert.Equal("General Ledgers|12,166.00|||", RowOf(List, "General Ledgers"))
        Assert.Equal("1,44,444.00||33,644.00", Totals(2, 3))
    End Sub

    <Fact>
    Public Sub TreeViewDetailedTrialBalanceGivesEachGroupsAndAccountsMovement()
        Dim List As Windows.Forms.ListView = Run("LoadDetail_Hierar_Trial", 0, "GROUP", 1, "Sundry Debtors", 2, #6/1/2024#, 3, #6/30/2024#, 4, "name", 5, "N", 6, "Y", 7, "Y", 11, "N", 12, "N")
        Assert.Equal("Trial Bal. (Tree View Detailed)", Labels("LableHading").Text)
        Assert.Equal("Local Debtors|800.00 Dr|12,846.00|24,862.00|11,216.00 Cr", RowOf(List, "Local Debtors"))
        Assert.Equal("Ram Traders|1,500.00 Dr|5,700.00|4,822.00|2,378.00 Dr", RowOf(List, "Ram Traders"))

        List = Run("LoadDetail_Hierar_Trial_old", 0, "ALL", 2, #6/1/2024#, 3, #6/30/2024#, 4, "name", 5, "N", 7, "Y")
        Assert.Equal("Cash-in-Hand|0.00|500.00|150.00|350.00 Dr", RowOf(List, "Cash-in-Hand"))
        Assert.Equal("1,10,800.00 Dr|59,658.00|59,658.00|1,10,800.00 Dr", Totals(1, 4))

        List = Run("LoadDetail_Hierar_Trial_04062024", 0, "ALL", 2, #6/1/2024#, 3, #6/30/2024#, 4, "name", 5, "N", 6, "Y", 7, "Y")
        Assert.Equal(" Trial Balance - Details", Labels("LableHading").Text)
        Assert.Equal("Fixed Assets|1,00,000.00 Dr|20,000.00||1,20,000.00 Dr", RowOf(List, "Fixed Assets"))
    End Sub

    <Fact>
    Public Sub OpeningTrialsGiveTheBalancesBeforeTheDate()
        ' On 16 June the purchase of the 15th is in, the sale of the 16th is not.
        Dim List As Windows.Forms.ListView = Run("LoadOpening_Alpha_Trial", 0, "GROUP", 1, "Local Debtors", 3, #6/16/2024#, 4, "name", 5, "N", 6, "N")
        Assert.Equal("Opening Trial - Alphabetical", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|1,500.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("Shyam and Sons||19,940.00", RowOf(List, "Shyam and Sons"))
        Assert.Equal(2, List.Items.Count)

        List = Run("LoadOpening_Grp_Trial", 0, "as on Date", 2, #6/16/2024#, 3, "Only Primary Group", 4, "Y")
        Assert.Equal("Trial Balance - Grouped", Labels("LableHading").Text)
        Assert.Equal("Sundry Debtors||18,440.00", RowOf(List, "Sundry Debtors"))
        Assert.Equal("1,29,240.00|18,440.00", Totals(1, 2))

        List = Run("LoadOpening_Hierar_Trial", 0, "ALL", 2, #6/16/2024#, 3, "name", 4, "Y", 5, "Y")
        Assert.Equal("Trial Balance - Hierarchical", Labels("LableHading").Text)
        Assert.Equal("General Ledgers|13,540.00|||", RowOf(List, "General Ledgers"))
        Assert.Equal("1,35,740.00||24,940.00", Totals(2, 3))
    End Sub

    <Fact>
    Public Sub GroupTrialBalancesListTheGroupsAccounts()
        Dim List As Windows.Forms.ListView = Run("LoadGroup_Opening_Hierar_Bal", 0, "Local Debtors", 1, #6/30/2024#, 2, "name", 3, "Y")
        Assert.Equal("Trial Balance", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|Acc|2,378.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("2,578.00|13,794.00", Totals(2, 2))

        List = Run("LoadGroup_Opening_Grp_Bal", 0, "Local Debtors", 1, "as on Date", 3, #6/17/2024#, 4, "All Groups", 5, "Y")
        Assert.Equal("Ram Traders|Acc|7,200.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("7,200.00|19,940.00", Totals(2, 2))

        List = Run("LoadGroup_Closing_Grp_Bal", 0, "Local Debtors", 1, "As On Date", 3, #6/30/2024#, 4, "All", 5, "Y", 8, "Closing Balance")
        Assert.Equal("Shyam and Sons|Acc||13,794.00", RowOf(List, "Shyam and Sons"))
        Assert.Equal("2,578.00|13,794.00", Totals(2, 2))

        List = Run("LoadGroup_Detailed_Grp_Trial", 0, "Local Debtors", 1, "Date-Wise", 3, #6/1/2024#, 5, #6/30/2024#, 6, "All Groups", 7, "Y")
        Assert.Equal("Hari Stores|Acc|0.00|1,000.00|800.00|200.00 Dr", RowOf(List, "Hari Stores"))
        Assert.Equal("12,846.00|24,862.00", Totals(3, 2))
    End Sub

    <Fact>
    Public Sub CostCentreLedgerListsTheAllocatedLines()
        Dim List As Windows.Forms.ListView = Run("loadcostcentreledger", 0, "ALL Cost Centres", 1, "ALL", 4, #6/1/2024#, 5, #6/30/2024#)
        Assert.Equal("Cost Centre Ledger", Labels("LableHading").Text)
        Assert.Equal("Opening Bal. = 1,500.00 Dr", Labels("Lbl_Header5").Text)
        Assert.Equal("16-06-2024||S/1|Sales||3,000.00|1,500.00|", Row(List, 0))
        Assert.Equal("22-06-2024||J/1|Purchase|300.00||5,200.00|", Row(List, 2))
        Assert.Equal("Closing Bal. = 5,200.00 Cr", Labels("Lbl_Footer4").Text)

        List = Run("loadcostcentreledger", 0, "One Cost Centre", 1, "ONE", 3, "Purchase", 4, #6/1/2024#, 5, #6/30/2024#, 7, "Mumbai Office")
        Assert.Equal("22-06-2024||J/1|Purchase|100.00||100.00|", Row(List, 0))
        Assert.Equal(1, List.Items.Count)

        Assert.Equal(0, Run("loadcostcentreledger", 0, "One Cost Centre", 1, "ALL", 4, #6/1/2024#, 5, #6/30/2024#, 7, "Nowhere").Items.Count)
    End Sub

    <Fact>
    Public Sub CostCentreTrialsGiveTheBalanceOfEachAllocation()
        ' A cost centre with opening allocations lists each account it holds; one without lists its total.
        Dim List As Windows.Forms.ListView = Run("loadcostcentretrialalpha", 0, "ALL Cost Centres", 3, "ALL", 6, #6/30/2024#, 7, "N")
        Assert.Equal("Cost Center Wise Trial - Alphabetically", Labels("LableHading").Text)
        Assert.Equal("Ram Traders||2,500.00", Row(List, 0))
        Assert.Equal("Sales||3,000.00", Row(List, 1))
        Assert.Equal("Mumbai Office|100.00|", Row(List, 3))

        List = Run("loadcostcentretrialdet", 0, "ALL Cost Centres", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#)
        Assert.Equal("Cost Center Wise Trial - Detailed", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|1,500.00 Dr|0.00|4,000.00|2,500.00 Cr", RowOf(List, "Ram Traders"))
        Assert.Equal("Purchase|0.00 Cr|300.00|0.00|300.00 Dr", RowOf(List, "Purchase"))
    End Sub

    <Fact>
    Public Sub CostCentreSummariesTotalEachCentreAndAccount()
        Dim List As Windows.Forms.ListView = Run("loadcostcentreaccsumry", 0, "ALL Cost Centres", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#, 8, "name")
        Assert.Equal("Cost Centre - Account Summary", Labels("LableHading").Text)
        Assert.Equal("Delhi Office|Ram Traders|1,500.00||4,000.00|2,500.00 Cr", Row(List, 0))
        Assert.Equal("Mumbai Office|Purchase|0.00|100.00||100.00 Dr", RowOf(List, "Mumbai Office"))
        Assert.Equal("|**** Total ****|0.00|100.00||100.00 Dr", Row(List, 11))
        Assert.Equal("300.00|7,000.00", Totals(3, 2))

        List = Run("loadcostcentreacc", 0, "ALL", 3, "ALL Cost Centres", 6, #6/1/2024#, 7, #6/30/2024#, 8, "name")
        Assert.Equal("Account- Cost Centre Summary", Labels("LableHading").Text)
        Assert.Equal("Ram Traders|Delhi Office|1,500.00||4,000.00|2,500.00 Cr", Row(List, 0))
        Assert.Equal("Purchase|Delhi Office|0.00|200.00||200.00 Dr", RowOf(List, "Purchase"))
        Assert.Equal("|**** Total ****|0.00|200.00||200.00 Dr", Row(List, 7))

        ' By voucher type, within each cost centre and across them.
        List = Run("loadcostcentrevchsumry", 0, "ALL Cost Centres", 3, #6/1/2024#, 4, #6/30/2024#)
        Assert.Equal("Cost Centre - Voucher Type Summary", Labels("LableHading").Text)
        Assert.Equal("|**** Total ****|200.00|7,000.00|6,800.00 Cr", Row(List, 3))
        Assert.Equal("Mumbai Office||100.00||100.00 Dr", RowOf(List, "Mumbai Office"))

        List = Run("loadcostcentrevch", 0, #6/1/2024#, 1, #6/30/2024#)
        Assert.Equal("Voucher Type - Cost Centre Summary", Labels("LableHading").Text)
        Assert.Equal("|Mumbai Office|100.00||300.00 Dr", Row(List, 9))
        Assert.Equal("300.00|7,000.00", Totals(2, 2))
    End Sub

    <Fact>
    Public Sub CostCentreReportsTakeOnlyTheirRangeAndEachCentresMovement()
        ' July allocations of Ram Traders: 250 in Mumbai Office (receipt R/4) and 100 Dr in Delhi
        ' Office (journal J/4), where it has its 1500 Dr opening.
        For Each R As Object() In {New Object() {9001, Co.Code("Mumbai Office"), 14, "R/4", "15-Jul-2024", 250}, New Object() {9002, Co.Code("Delhi Office"), 16, "J/4", "20-Jul-2024", -100}}
            DatabaseHandles.Connection2.Execute("INSERT INTO TranCostCenter (VchCode, MasterCode1, MasterCode2, SrNo, VchType, Vchno, Dated, SeriesCode, Value1) VALUES (" &
                                                R(0) & "," & Co.Code("Ram Traders") & "," & R(1) & ",1," & R(2) & ",'" & R(3) & "',#" & R(4) & "#,0," & R(5) & ")")
        Next
        ' Openings of Purchase in both centres: 1000 Dr in Delhi Office and 500 Dr in Mumbai Office.
        DatabaseHandles.Connection2.Execute("INSERT INTO CostCenterDetails (Mastercode, SrNo, Mastercode2, Amount, DrCr) VALUES (" & Co.Code("Delhi Office") & ", 2, " & Co.Code("Purchase") & ", 1000, 1)")
        DatabaseHandles.Connection2.Execute("INSERT INTO CostCenterDetails (Mastercode, SrNo, Mastercode2, Amount, DrCr) VALUES (" & Co.Code("Mumbai Office") & ", 1, " & Co.Code("Purchase") & ", 500, 1)")
        Try
            ' The opening's row carries Delhi's 100 Dr and Mumbai's 250, where Ram Traders has no opening.
            Dim List As Windows.Forms.ListView = Run("loadcostcentretrialdet", 0, "ALL Cost Centres", 3, "ALL", 6, #7/1/2024#, 7, #7/31/2024#)
            Assert.Equal("Ram Traders|1,500.00 Dr|0.00|150.00|1,350.00 Dr", RowOf(List, "Ram Traders"))
            ' Each opening row of Purchase carries its own centre's June movement, 200 and 100 Dr.
            List = Run("loadcostcentretrialdet", 0, "ALL Cost Centres", 3, "ALL", 6, #6/1/2024#, 7, #6/30/2024#)
            Assert.Equal("300.00|7,000.00", Totals(2, 2))

            List = Run("loadcostcentreaccsumry", 0, "ALL Cost Centres", 3, "ALL", 6, #7/1/2024#, 7, #7/31/2024#, 8, "name")
            Assert.Equal("|**** Total ****|1,500.00|100.00||1,600.00 Dr", Row(List, 1))

            ' June's totals leave July out.
            List = Run("loadcostcentrevchsumry", 0, "ALL Cost Centres", 3, #6/1/2024#, 4, #6/30/2024#)
            Assert.Equal("|**** Total ****|200.00|7,000.00|6,800.00 Cr", Row(List, 3))
            List = Run("loadcostcentrevch", 0, #6/1/2024#, 1, #6/30/2024#)
            Assert.Equal("|**** Total ****|300.00|0.00|300.00 Dr", Row(List, 10))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM TranCostCenter WHERE VchCode IN (9001, 9002)")
            DatabaseHandles.Connection2.Execute("DELETE FROM CostCenterDetails WHERE Mastercode2 = " & Co.Code("Purchase"))
        End Try
    End Sub

    <Fact>
    Public Sub InterestLedgerOnEntriesChargesEachEntryToTheDate()
        Dim List As Windows.Forms.ListView = Run("loadInterestLedgerEntry", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, 0, 5, 12, 6, 0, 7, "Annually", 8, 365, 9, "All", 11, "Not Reqd", 13, "N")
        Assert.Equal("Interest Ledger (Entry Basis)", Labels("LableHading").Text)
        ' 1500 for 91 days at 12% a year is 44.88, 5700 for 15 days 28.11, 4000 for 10 days 13.15.
        Assert.Equal("01-04-2024|Opng||Opening Bal.|1,500.00||91|44.88|", Row(List, 0))
        Assert.Equal("16-06-2024||S/1|Sales|5,700.00||15|28.11|", Row(List, 1))
        Assert.Equal("21-06-2024||R/1|Cash||4,000.00|10||13.15", Row(List, 3))
        Assert.Equal("Closing Account Bal. : 2,378.00 Dr", Labels("Lbl_Footer1").Text)
        Assert.Equal("Closing Interest Bal. : 56.36 Dr", Labels("Lbl_Footer2").Text)

        List = Run("loadInterestLedgerEntry_OLD", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, 0, 5, 12, 6, 0, 7, "Annually", 8, 365, 9, "All", 11, "Not Reqd")
        Assert.Equal("16-06-2024||S/1|Sales|5,700.00||15 Dr|28.11|", Row(List, 1))
        Assert.Equal("Closing Interest Bal. : 56.36 Dr", Labels("Lbl_Footer2").Text)
    End Sub

    <Fact>
    Public Sub InterestLedgerOnProductsChargesEachBalanceForItsDays()
        ' 1500 from 1 April to the sale of 16 June (76 days), 7200 for a day, 6528 for four...
        Dim List As Windows.Forms.ListView = Run("loadInterestLedger", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 0, 9, "Not Reqd", 11, "N")
        Assert.Equal("Interest Ledger (Product Basis)", Labels("LableHading").Text)
        Assert.Equal("1,500.00 Dr|76|37.48", String.Join("|", Row(List, 0).Split("|"c).Skip(1).Take(3)))
        Assert.Equal("6,528.00 Dr|4|8.58", String.Join("|", Row(List, 2).Split("|"c).Skip(1).Take(3)))
        Assert.Equal("55.56", Footer(3))

        List = Run("loadInterestLedger_OLD", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 0, 9, "Not Reqd", 11, "N")
        Assert.Equal("2,378.00 Dr|7|5.47", String.Join("|", Row(List, 4).Split("|"c).Skip(1).Take(3)))
        Assert.Equal("55.56", Footer(3))

        List = Run("loadInterestSummary", 0, "ONE", 2, "Ram Traders", 3, #6/1/2024#, 4, #6/30/2024#, 5, 12, 6, "All", 7, 0, 9, "Not Reqd", 10, "N", 11, 365)
        Assert.Equal("Interest Summary", Labels("LableHading").Text)
        Assert.Equal("16-06-2024|7,200.00 Dr|1|2.37|", Row(List, 1))
        Assert.Equal("Nett. Interest : 56.35 (Debit)", Labels("Lbl_Footer3").Text)
    End Sub

    <Fact>
    Public Sub InterestLedgersReadTheirDatesUnderAMonthFirstSetting()
        ' Under a month-first setting (en-US) the day-first dates the ledgers build are still
        ' read day first: the same rows as under en-IN.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Dim List As Windows.Forms.ListView = Run("loadInterestLedgerEntry", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, 0, 5, 12, 6, 0, 7, "Annually", 8, 365, 9, "All", 11, "Not Reqd", 13, "N")
        Assert.Equal("01-04-2024|Opng||Opening Bal.|1,500.00||91|44.88|", Row(List, 0))
        Assert.Equal("16-06-2024||S/1|Sales|5,700.00||15|28.11|", Row(List, 1))

        List = Run("loadInterestLedger", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 0, 9, "Not Reqd", 11, "N")
        Assert.Equal("01-04-2024|1,500.00 Dr|76|37.48|", Row(List, 0))
        Assert.Equal("55.56", Footer(3))
    End Sub

    <Fact>
    Public Sub InterestLedgerOnProductsTakesOffGraceDaysAndRoundsAsChosen()
        ' Seven grace days: 76 - 7 = 69 days for the opening 1500 (34.03), and none for the 7200
        ' that stood a single day after the sale of 16 June.
        Dim List As Windows.Forms.ListView = Run("loadInterestLedger", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 7, 9, "Not Reqd", 11, "N")
        Assert.Equal("1,500.00 Dr|69|34.03|", String.Join("|", Row(List, 0).Split("|"c).Skip(1)))
        Assert.Equal("7,200.00 Dr|0||", String.Join("|", Row(List, 1).Split("|"c).Skip(1)))

        ' From the day of the purchase of 15 June: Shyam and Sons' 700 Cr stands 75 days, to
        ' that purchase, earning 17.26 of credit interest, rounded down to 17; the purchase's
        ' own row takes the 19940 from the 15th to the return of the 17th (13.11, to 13).
        List = Run("loadInterestLedger", 0, "Shyam and Sons", 1, #6/15/2024#, 2, #6/30/2024#, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 0, 9, "Always Lower", 11, "N")
        Assert.Equal("700.00 Cr|75||17.00", String.Join("|", Row(List, 0).Split("|"c).Skip(1)))
        Assert.Equal("19,940.00 Cr|2||13.00", String.Join("|", Row(List, 1).Split("|"c).Skip(1)))
    End Sub

    <Fact>
    Public Sub OpeningStockGivesEachItemsStockBeforeTheDate()
        ' The purchase of 15 June brings 20 shirts and 10 trousers; the sale of the 16th is after.
        Dim List As Windows.Forms.ListView = Run("loadOpeningStockHierarchical", 0, "ALL", 2, "ALL", 4, #6/16/2024#, 5, "name", 6, "Y", 7, "N", 8, "N")
        Assert.Equal("Opening Stock Hierarchical", Labels("LableHading").Text)
        Assert.Equal("Garments|30.00|Units", Row(List, 0))
        Assert.Equal("->   Shirt|20.00|Pcs", Row(List, 2))

        List = Run("loadOpeningStockAlphabeticalBalancesOnly", 0, #6/16/2024#, 1, "ALL", 4, "ALL", 6, #6/16/2024#, 7, "Y", 8, "N", 9, "name", 10, "Y", 13, "Y")
        Assert.Equal("Opening Stock Alphabetical Balances Only", Labels("LableHading").Text)
        Assert.Equal("Trouser|10.00|Pcs|800.00|8,000.00", RowOf(List, "Trouser"))
        Assert.Equal("17,000.00", Footer(4))
        ' Before the purchase there is no stock, and zero rows are left out.
        Assert.Equal(0, Run("loadOpeningStockAlphabeticalBalancesOnly", 0, #6/15/2024#, 1, "ALL", 4, "ALL", 6, #6/15/2024#, 7, "N", 8, "N", 9, "name", 10, "Y", 13, "Y").Items.Count)
    End Sub

    <Fact>
    Public Sub GroupDetailListsTheGroupsAccountsWithTheirBalances()
        Dim List As Windows.Forms.ListView = Run("LoadOnenterGrpTradingProfitLoss", 0, "General Ledgers", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("Group Detail", Labels("LableHading").Text)
        Assert.Equal("Sales|Account||5,250.00", RowOf(List, "Sales"))
        Assert.Equal("21,516.00|9,350.00", Totals(2, 2))

        List = Run("LoadOnenterGrpTradingProfitLossbal", 0, "General Ledgers", 1, #6/1/2024#, 2, #6/30/2024#, 3, "N", 4, "ProfitLoss", 5, "Y", 6, "N")
        Assert.Equal("Cash|Account|3,600.00|", RowOf(List, "Cash"))
        Assert.Equal("Closing Bal : 12,166.00", Labels("Lbl_Footer2").Text)

        List = Run("LoadOnenterGrpTradingProfitLossbal_Old", 0, "General Ledgers", 1, #6/1/2024#, 2, #6/30/2024#, 3, "N", 4, "ProfitLoss")
        Assert.Equal("Packing|Account|250.00|", RowOf(List, "Packing"))

        ' A group no master has is code 0: the primary groups are listed.
        List = Run("LoadOnenterGrpTradingProfitLoss", 0, "Nobody", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("Sundry Debtors|Group||12,016.00", RowOf(List, "Sundry Debtors"))
    End Sub

    <Fact>
    Public Sub OnAccountEntriesShowWhatABillByBillAccountLeftUnadjusted()
        Dim List As Windows.Forms.ListView = Run("LoadOnEnterOnAccountEntries", 0, "Hari Stores", 1, #6/1/2024#, 2, #6/30/2024#)
        Assert.Equal("On AccountEntries", Labels("LableHading").Text)
        Assert.Equal("28-06-2024||R/3|800.00 Cr.|600.00 Cr.", Row(List, 0))
        Assert.Equal(1, List.Items.Count)
        ' An account kept without bills has none.
        Assert.Equal(0, Run("LoadOnEnterOnAccountEntries", 0, "Ram Traders", 1, #6/1/2024#, 2, #6/30/2024#).Items.Count)
    End Sub

    <Fact>
    Public Sub DepreciationChartsChargeEachFixedAsset()
        ' Machinery: 100000 at the start, 20000 added in June (first half): 15% of 120000.
        Dim List As Windows.Forms.ListView = Run("loadDepreciationReport", 0, "Depreciation")
        Assert.Equal("Depreciation Chart as per IT Act", Labels("LableHading").Text)
        Assert.Equal("1|Machinery|15.00 %|1,00,000.00|20,000.00|0.00|0.00|1,20,000.00|18,000.00|0.00|1,02,000.00", Row(List, 0))

        List = Run("loadDepreciationReport_16052024", 1, #4/1/2024#, 2, #3/31/2025#, 3, "Depreciation", 4, "Not Reqd")
        Assert.Equal("1|Machinery|1,00,000.00|20,000.00|0.00|0.00|1,20,000.00|15.00 %|18,000.00|20,000.00|1,02,000.00", Row(List, 0))

        List = Run("loadDepreciationReport2", 1, #4/1/2024#, 2, #3/31/2025#, 3, "Depreciation", 4, "Not Reqd")
        Assert.Equal("1|Machinery|1,00,000.00|20,000.00|0.00|0.00|1,20,000.00|15.00 %|18,000.00|1,02,000.00", Row(List, 0))
        ' A year with no additions charges the opening alone.
        List = Run("loadDepreciationReport2", 1, #4/1/2025#, 2, #3/31/2026#, 3, "Depreciation", 4, "Not Reqd")
        Assert.Equal("1|Machinery|1,00,000.00|0.00|0.00|0.00|1,00,000.00|15.00 %|15,000.00|85,000.00", Row(List, 0))

        ' Company Act: written down value 90000, 15 years' life from 1-Apr-2022, residual 5%:
        ' rate 1 - 0.05 ^ (365 / 4744 days left) = 20.59%.
        List = Run("loadDepreciationReportCompAct", 1, #4/1/2024#, 2, #3/31/2025#, 3, "Depreciation", 4, "Not Reqd")
        Assert.Equal("Depreciation Chart as per Company Act", Labels("LableHading").Text)
        Assert.Equal("Machinery|Plant|01-04-2022|1,20,000.00|90,000.00|0.00|15.00|4,744.00|365.00|0.21|18,526.97|71,473.03", Row(List, 0))
    End Sub

    <Fact>
    Public Sub PTFileListsTheSaleItemLines()
        Dim List As Windows.Forms.ListView = Run("loadPTfile2", 0, "ALL", 3, "Date-Wise", 5, #6/1/2024#, 7, #6/30/2024#)
        Assert.Equal("PT File", Labels("LableHading").Text)
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("S/1|16-06-2024|Ram Traders|07AAACR1234A1Z5|5,700.00|1|Shirt", String.Join("|", Row(List, 0).Split("|"c).Take(7)))
        Assert.Equal("5.00", List.Items(0).SubItems(9).Text)
        Assert.Equal("3,000.00", List.Items(0).SubItems(21).Text)
        Assert.Equal(0, Run("loadPTfile2", 0, "ALL", 3, "Date-Wise", 5, #7/1/2024#, 7, #7/31/2024#).Items.Count)
    End Sub

    <Fact>
    Public Sub CashAndBankBookGivesEachCashAndBankAccountsColumns()
        Dim List As Windows.Forms.ListView = Run("loadCashAndBankBook", 0, "ALL", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Y", 4, "N")
        Assert.Equal("Cash And Bank Book Columnar", Labels("LableHading").Text)
        Assert.Equal("Date|Type|Vch No.|Particulars|City Bank Rcpt.|City Bank Pymt.|Petty Cash Rcpt.|Petty Cash Pymt.|Short Narration",
                     String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text)))
        Assert.Equal("24-06-2024||CT/2|Petty Cash||500.00|500.00||", Row(List, 1))
        Assert.Equal("20,500.00|500.00|150.00", Totals(5, 3))
        Assert.Equal("City Bank : -10,500.00 , Petty Cash : 350.00", Labels("Lbl_Footer1").Text)

        ' The older book takes receipts and payments only.
        List = Run("loadCashAndBankBook1", 0, "ALL", 1, #6/1/2024#, 2, #6/30/2024#, 3, "Y", 4, "N")
        Assert.Equal("25-06-2024||PY/2|Packing||||150.00|", Row(List, 0))
        Assert.Equal(1, List.Items.Count)

        Assert.Equal(0, Run("loadCashAndBankBook", 0, "Bank O/D Account", 1, #6/1/2024#, 2, #6/30/2024#, 3, "N", 4, "N").Items.Count)
    End Sub

    <Fact>
    Public Sub ShortcutKeysListTheSavedKeysAndTheProgramsOwn()
        Dim List As Windows.Forms.ListView = Run("LoadShortcutKeys")
        Assert.Equal("Shortcut Keys", Labels("LableHading").Text)
        Assert.Equal("Alt + R|Sales Register|Alt Key", Row(List, 0))
        Assert.Equal("Ctrl + D|Day Book|Ctrl Key", Row(List, 1))
        List = Run("LoadShortcutKeys2")
        Assert.Equal("Account Ledger|Alt + L||", Row(List, 0))
    End Sub

    <Fact>
    Public Sub DayBookInFullVoucherDetailsListsEveryLineOfEachVoucher()
        Dim List As Windows.Forms.ListView = Run("Load_Day_Book", 0, #6/24/2024#, 1, #6/25/2024#, 2, "name", 7, "Full Voucher Details")
        Assert.Equal("Day Book", Labels("LableHading").Text)
        Assert.Equal("24-06-2024|Main|J/2|Machinery|20,000.00||", Row(List, 0))
        Assert.Equal("|||City Bank||20,000.00|", Row(List, 1))
        Assert.Equal(6, List.Items.Count)
        Assert.Equal("20,650.00|20,650.00", Totals(4, 2))
        ' With bill references, J/3's bill follows J/3 and opens J/3, though R/3 comes two days later.
        List = Run("Load_Day_Book", 0, #6/26/2024#, 1, #6/28/2024#, 2, "name", 6, "Y", 7, "Full Voucher Details")
        Assert.StartsWith("|||New Ref. :H/1 ", Row(List, 2))
        Assert.Equal(Co.Code("J/3") & ";" & Co.Code("Main") & ";" & JOURNAL & ";", List.Items(2).Tag)
        Assert.Equal(0, Run("Load_Day_Book", 0, #7/1/2024#, 1, #7/31/2024#, 2, "name", 7, "Full Voucher Details").Items.Count)
    End Sub

    <Fact>
    Public Sub PaymentRegisterListsEachPaymentsLines()
        Dim List As Windows.Forms.ListView = Run("loadPayReg", 0, "--All Series--", 1, #6/1/2024#, 2, #6/30/2024#, 3, "name")
        Assert.Equal("Payment Register", Labels("LableHading").Text)
        Assert.Equal("21-06-2024|PY/1|Shyam and Sons|5,000.00||", Row(List, 0))
        Assert.Equal("||Petty Cash||150.00|", Row(List, 3))
        Assert.Equal("5,150.00|5,150.00", Totals(3, 2))
        Assert.Equal(0, Run("loadPayReg", 0, "--All Series--", 1, #7/1/2024#, 2, #7/31/2024#, 3, "name").Items.Count)
    End Sub

    <Fact>
    Public Sub SettlementDetailGivesEachSettledVouchersModes()
        Dim List As Windows.Forms.ListView = Run("loadSattelmentDetails2", 0, "--All Series--", 1, "All Settlement Mode", 3, #6/1/2024#, 4, #6/30/2024#, 5, "N")
        Assert.Equal("Settelment Detail", Labels("LableHading").Text)
        Assert.Equal("Main|16-06-2024|S/1||3,000.00|2,700.00", String.Join("|", Row(List, 0).Split("|"c).Take(6)))
        Assert.Equal("5,700.00", List.Items(0).SubItems(17).Text)
        Assert.Equal(0, Run("loadSattelmentDetails2", 0, "--All Series--", 1, "All Settlement Mode", 3, #7/1/2024#, 4, #7/31/2024#, 5, "N").Items.Count)
    End Sub

    <Fact>
    Public Sub AccountLedgerGivesEachEntryWithTheOtherAccount()
        Dim List As Windows.Forms.ListView = Run("OnePartyAccountLedger", 2, "Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal("Account Ledger", Labels("LableHading").Text)
        Assert.Equal("21-06-2024||R/1|Ram Traders|4,000.00| |4,000.00 Dr.", Row(List, 0))
        Assert.Equal("28-06-2024||R/3|Hari Stores|800.00| |3,600.00 Dr.", Row(List, 3))
        Assert.Equal("Closing Amt. : 3,600.00 Dr.", Labels("Lbl_Footer4").Text)
        Assert.Equal("4,800.00|1,200.00", Totals(4, 2))

        List = Run("OnePartyAccountLedger2", 0, "Cash", 2, "Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal("22-06-2024||C/1|Bank| |1,000.00|3,000.00 Dr", Row(List, 1))
        Assert.Equal("Closing Amt. : 3,600.00 Dr.", Labels("Lbl_Footer4").Text)

        ' The ledger window: one account by ONE, otherwise by the account named in filter 0.
        List = Run("loadLedgerAccWise", 0, "ONE", 2, "Petty Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal("24-06-2024||CT/2|City Bank|500.00| |500.00 Dr.", Row(List, 0))
        List = Run("loadLedgerAccWise", 0, "Cash", 2, "Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal(4, List.Items.Count)

        List = Run("OnePartyAccountLedger", 2, "Nobody", 3, #6/1/2024#, 4, #6/30/2024#, 5, "name", 6, "Single Account (Auto)")
        Assert.Equal(0, List.Items.Count)
        Assert.Equal("Closing Amt. : 0.00 Cr.", Labels("Lbl_Footer4").Text)
    End Sub

    <Fact>
    Public Sub MonthlySummaryGivesTheMonthsOfTheYear()
        Dim List As Windows.Forms.ListView = Run("loadMonthlysummary", 0, "ONE", 2, "Cash", 3, "April", 4, "June")
        Assert.Equal("Monthly Summary", Labels("LableHading").Text)
        Assert.Equal("April|0.00|0.00|0.00 Dr", Row(List, 0))
        Assert.Equal("June|4,800.00|1,200.00|3,600.00 Dr", Row(List, 2))
        Assert.Equal("Closing Amt. : 3,600.00 Dr", Labels("Lbl_Footer4").Text)

        List = Run("loadMonthlysummary", 0, "GROUP", 1, "Bank Accounts", 3, "May", 4, "June")
        Assert.Equal("City Bank|||||", Row(List, 0))
        Assert.Equal("|June|10,000.00 Dr|0.00|20,500.00|10,500.00 Cr", Row(List, 2))
    End Sub
End Class

''' <summary>
''' A company of its own for the columnar cash and bank books: VoucherFixture's masters, the
''' company record inserted as TrialBalanceCompany does, group Cash-in-Hand under its fixed code 111
''' with Till 1 to Till 13 and, in its sub-group Counters, Counter Till; and receipt R/9 of 300
''' from Ram Traders into Counter Till on 10-Jul-2024.
''' </summary>
Public Class CashBookCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVoucherMasters()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        Dim Grp As New MasterConfig.udtMasterAccGrp
        Grp.MasterCode = 111 : Grp.Name = "Cash-in-Hand" : Grp.PrimaryGrp = True
        Save(Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        Grp = New MasterConfig.udtMasterAccGrp
        Grp.Name = "Counters" : Grp.UnderGrp = 111
        Save(Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        For I As Integer = 1 To 14
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = If(I = 14, "Counter Till", "Till " & I) : Acc.PrintName = Acc.Name : Acc.UnderGrp = If(I = 14, Co.Code("Counters"), 111)
            Save(Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Next
        Co.Code("R/9") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/9", #7/10/2024#, {New Object() {Co.Code("Counter Till"), -300.0}, New Object() {Co.Code("Ram Traders"), 300.0}}, Nothing)
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class CashBookTests
    Implements IClassFixture(Of CashBookCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As CashBookCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub CashAndBankBooksShowTheTillsOfASubGroup()
        For Each P As String In {"loadCashAndBankBook", "loadCashAndBankBook1"}
            ' Only the accounts with entries: Counter Till, in sub-group Counters.
            Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", P, 0, "Cash-In-Hand", 1, #7/1/2024#, 2, #7/31/2024#, 3, "N", 4, "Y")
            Assert.Equal("Date|Type|Vch No.|Particulars|Counter Till Rcpt.|Counter Till Pymt.", Columns(List))
            Assert.Equal({"10-07-2024||R/9|Ram Traders|300.00|"}, Rows(List))
            Assert.Equal("300.00", Runner.Footer(4))
            ' All fourteen tills, two columns each, and the narration.
            List = Runner.Run("AccRepModule", P, 0, "Cash-In-Hand", 1, #7/1/2024#, 2, #7/31/2024#, 3, "Y", 4, "N")
            Assert.Equal(33, List.Columns.Count)
            Assert.StartsWith("10-07-2024||R/9|Ram Traders|300.00||", Row(List, 0))
        Next
    End Sub
End Class

Public Class GroupMonthlySummaryTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AGroupsFirstMonthWithoutEntriesOpensWithTheEarlierEntries()
        ' City Bank opens at 10,000 Dr and takes 20,500 Cr in June: July opens and closes at 10,500 Cr.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "loadMonthlysummary", 0, "GROUP", 1, "Bank Accounts", 3, "July", 4, "July")
        Assert.Equal("|July|10,500.00 Cr|0.00|0.00|10,500.00 Cr", Row(List, 1))
    End Sub
End Class

Public Class InterestLedgerTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Ram Traders' interest ledger Proc at 12% a year on 365 days, all rows, unrounded.</summary>
    Private Function Ledger(ByVal Proc As String, ByVal FromDate As Date, ByVal ToDate As Date) As Windows.Forms.ListView
        Return Runner.Run("AccRepModule", Proc, 0, "Ram Traders", 1, FromDate, 2, ToDate, 3, 12, 4, "Annually", 5, 365, 6, "All", 7, 0, 9, "Not Reqd", 10, "N", 11, "N")
    End Function

    <Fact>
    Public Sub OpeningRowTakesTheEntriesBeforeTheFromDateAndEndsByTheToDate()
        For Each P As String In {"loadInterestLedger", "loadInterestLedger_OLD"}
            ' From 20 June the opening is 1500 + 5700 - 672 = 6528 Dr, standing from 1 April to
            ' the receipt of the 21st: 81 days, 173.84.
            Assert.Equal("01-04-2024|6,528.00 Dr|81|173.84|", Row(Ledger(P, #6/20/2024#, #6/30/2024#), 0))
            ' To 10 June, with no entry in the period, the opening 1500 stands from 1 April to
            ' the day after the To date, 71 days (35.01), not to the sale of 16 June.
            Assert.Equal({"01-04-2024|1,500.00 Dr|71|35.01|"}, Rows(Ledger(P, #6/1/2024#, #6/10/2024#)))
        Next
    End Sub

    <Fact>
    Public Sub DatewiseLedgerChargesEachDatesClosingBalanceUpToTheToDate()
        For Each C As String In {"en-IN", "en-US"}
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(C)
            ' The sale of 16 June makes 7200 Dr for a day (2.37); the return of the 17th leaves
            ' 6528 Dr to the day after the To date, two days (4.29), not to the receipt of the 21st.
            Dim List As Windows.Forms.ListView = Ledger("loadInterestLedger2", #6/1/2024#, #6/18/2024#)
            Assert.Equal({"16-06-2024|7,200.00 Dr|1||2.37", "17-06-2024|6,528.00 Dr|2||4.29"}, Rows(List))
            Assert.Equal("6.66", Runner.Footer(4))
        Next
    End Sub
End Class

''' <summary>
''' The interest summaries (loadInterestSummary and loadInterestSummary_OLD) on TrialBalanceCompany, 12%
''' a year on a 365-day year. Ram Traders' balance: 1500 Dr, 7200 from the sale of 16 June, 6528
''' from the 17th, 2528 from the receipt of the 21st, 2378 from the 23rd on.
''' </summary>
Public Class InterestSummaryTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs Proc for one account or a group (Scope) from From to To, all columns, a row for every period.</summary>
    Private Function Run(ByVal Proc As String, ByVal Scope As String, ByVal Name As String, ByVal From As Date, ByVal ToDate As Date, ByVal Rounding As String) As String()
        Return Rows(Runner.Run("AccRepModule", Proc, 0, Scope, If(Scope = "ONE", 2, 1), Name, 3, From, 4, ToDate, 5, 12, 6, "All", 7, 0, 9, Rounding, 10, "Y", 11, 365))
    End Function

    <Fact>
    Public Sub InterestSummariesChargeTheLastPeriodThroughTheToDayAndNoFurther()
        ' To on the receipt of the 21st: 6528 from the 17th for 5 days is 10.73.
        Assert.Equal("17-06-2024|6,528.00 Dr|5|10.73|", Run("loadInterestSummary", "ONE", "Ram Traders", #6/1/2024#, #6/21/2024#, "Not Reqd")(2))
        Assert.Equal("17-06-2024|6,528.00 Dr|5|10.73|", Run("loadInterestSummary_OLD", "ONE", "Ram Traders", #6/1/2024#, #6/21/2024#, "Not Reqd")(1))
        ' With the opening 37.48 and the 2.37 of the 16th.
        Assert.Contains("Ram Traders|50.58|", Run("loadInterestSummary", "GROUP", "Local Debtors", #6/1/2024#, #6/21/2024#, "Not Reqd"))
        ' To on the 19th: 3 days, not up to the receipt after it.
        Assert.Equal("17-06-2024|6,528.00 Dr|3|6.44|", Run("loadInterestSummary_OLD", "ONE", "Ram Traders", #6/1/2024#, #6/19/2024#, "Not Reqd")(1))
    End Sub

    <Fact>
    Public Sub InterestSummariesChargeAMonthWithoutEntriesOnTheBalanceBroughtIn()
        ' July: 2378 Dr for 31 days is 24.24, rounded toward nothing to 24 as the nett interest.
        Dim Rows() As String = Run("loadInterestSummary", "ONE", "Ram Traders", #7/1/2024#, #7/31/2024#, "Always Lower")
        Assert.Equal("01-07-2024|2,378.00 Dr|31|24.00|", Rows(1))
        Assert.Equal("Nett. Interest : 83.00 (Debit)", Runner.Labels("Lbl_Footer3").Text)
        Assert.Equal("01-07-2024|2,378.00 Dr|31|24.00|", Run("loadInterestSummary_OLD", "ONE", "Ram Traders", #7/1/2024#, #7/31/2024#, "Always Lower")(0))
        ' The group adds the opening stretch's 59.42 unrounded: 83.42 Dr, shown as 83.
        Assert.Contains("Ram Traders|83.00|", Run("loadInterestSummary", "GROUP", "Local Debtors", #7/1/2024#, #7/31/2024#, "Always Lower"))
    End Sub

    <Fact>
    Public Sub InterestSummariesReadTheirDatesUnderAMonthFirstSetting()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Assert.Equal("17-06-2024|6,528.00 Dr|4|8.58|", Run("loadInterestSummary", "ONE", "Ram Traders", #6/1/2024#, #6/30/2024#, "Not Reqd")(2))
        Assert.Equal("Nett. Interest : 56.35 (Debit)", Runner.Labels("Lbl_Footer3").Text)
        Assert.Equal("17-06-2024|6,528.00 Dr|4|8.58|", Run("loadInterestSummary_OLD", "ONE", "Ram Traders", #6/1/2024#, #6/30/2024#, "Not Reqd")(1))
    End Sub
End Class

''' <summary>
''' TrialBalanceCompany plus: group Sales Accounts under its fixed code 122 with account Service
''' Income, which journal J/9 bills 500 in cash on the books-from day, 1-Apr-2024; and primary
''' group Current Assets holding Stock-in-hand (fixed code 115) with account Closing Stock, and
''' Deposits with Security Deposit (opening 2000 Dr), paid 1000 more from City Bank by journal
''' J/10 on 20-Jun-2024.
''' </summary>
Public Class BooksDayCompany
    Inherits TrialBalanceCompany

    Public Sub New()
        For Each G As Object() In {New Object() {122L, "Sales Accounts", ""}, New Object() {0L, "Current Assets", ""},
                                   New Object() {115L, "Stock-in-hand", "Current Assets"}, New Object() {0L, "Deposits", "Current Assets"}}
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.MasterCode = G(0) : Grp.Name = G(1)
            If G(2) = "" Then Grp.PrimaryGrp = True Else Grp.UnderGrp = Co.Code(G(2))
            Save(Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        Next
        For Each A As Object() In {New Object() {"Service Income", 122L, 0.0}, New Object() {"Closing Stock", 115L, 0.0}, New Object() {"Security Deposit", Co.Code("Deposits"), 2000.0}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = A(1) : Acc.OpnBal = A(2) : Acc.OpnBalDRCR = 1
            Save(Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Next
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/9", #4/1/2024#, {New Object() {Co.Code("Cash"), -500.0}, New Object() {Co.Code("Service Income"), 500.0}}, Nothing)
        VoucherFixture.SaveAcc(Co, JOURNAL, "J/10", #6/20/2024#, {New Object() {Co.Code("Security Deposit"), -1000.0}, New Object() {Co.Code("City Bank"), 1000.0}}, Nothing)
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub
End Class

Public Class BooksDayTests
    Implements IClassFixture(Of BooksDayCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As BooksDayCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub GroupedDetailedTrialOpensWithTheBooksFromDaysEntries()
        ' J/9's 500 of 1-Apr is all of Service Income's opening in June.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "LoadDetailed_Grp_trial_old", 0, "Date-Wise", 2, #6/1/2024#, 4, #6/30/2024#, 5, "Only Primary Group", 6, "N")
        Assert.Equal("Sales Accounts|500.00 Cr|--|--|500.00 Cr", RowOf(List, "Sales Accounts"))
    End Sub

    <Fact>
    Public Sub GroupedTrialTakesEachAccountOfAPrimaryGroupByItsOwnKind()
        ' Closing Stock, a stock account, comes first by name; Security Deposit still takes its
        ' 2000 opening and J/10's 1000.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "LoadBal_Grp_trial_old", 0, "As On Date", 2, #6/30/2024#, 3, "Only Primary Group", 4, "N", 7, "Closing Balance")
        Assert.Equal("Current Assets|3,000.00|", RowOf(List, "Current Assets"))
    End Sub
End Class

''' <summary>
''' TrialBalanceCompany plus account Depreciation under its fixed code 1090, charged on Machinery by
''' journals of 30-Sep-2024 (5000) and 31-Mar-2025 (4000).
''' </summary>
Public Class DepreciationCompany
    Inherits TrialBalanceCompany

    Public Sub New()
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.MasterCode = 1090 : Acc.Name = "Depreciation" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("General Ledgers")
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        SaveAcc(Co, JOURNAL, "J/D1", #9/30/2024#, {New Object() {1090L, -5000.0}, New Object() {Co.Code("Machinery"), 5000.0}}, Nothing)
        SaveAcc(Co, JOURNAL, "J/D2", #3/31/2025#, {New Object() {1090L, -4000.0}, New Object() {Co.Code("Machinery"), 4000.0}}, Nothing)
    End Sub
End Class

Public Class DepreciationCompanyTests
    Implements IClassFixture(Of DepreciationCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As DepreciationCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub DepreciationChargedSumsEveryDateOfTheYear()
        ' 5000 + 4000 charged; the journals touch neither the additions nor the sales.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "loadDepreciationReport", 0, "Depreciation")
        Assert.Equal("1|Machinery|15.00 %|1,00,000.00|20,000.00|0.00|0.00|1,20,000.00|18,000.00|9,000.00|1,02,000.00", Row(List, 0))
        Assert.Equal("9,000.00", Runner.Footer(9))
    End Sub

    <Fact>
    Public Sub OpeningStockBeforeAnyStockAndInOneStore()
        ' 15 June, before the purchase, nothing is in stock: with zero rows left out nothing is listed.
        Assert.Equal(0, Runner.Run("AccRepModule", "loadOpeningStockHierarchical", 0, "ALL", 2, "ALL", 4, #6/15/2024#, 5, "name", 6, "N", 7, "Y", 8, "N").Items.Count)
        ' One store, named where a date is read in the other scopes.
        Runner.Run("AccRepModule", "loadOpeningStockAlphabeticalBalancesOnly", 0, #6/30/2024#, 1, "ALL", 4, "ONE", 6, "Main Store", 7, "Y", 8, "N", 9, "name", 10, "Y", 13, "Y")
        Assert.Equal("Material Center : Main Store", Runner.Labels("Lbl_Header5").Text)
    End Sub
End Class

''' <summary>
''' TrialBalanceCompany of its own, plus journal J/8 adding 2000.25 of Machinery paid from City Bank
''' on 20-Aug-2024 and journal J/9 selling 5000.50 of it into City Bank on 10-Nov-2024.
''' </summary>
Public Class AssetSaleTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If Not Co.Code.ContainsKey("J/8") Then
            Co.Code("J/8") = VoucherFixture.SaveAcc(Co, JOURNAL, "J/8", #8/20/2024#, {New Object() {Co.Code("Machinery"), -2000.25}, New Object() {Co.Code("City Bank"), 2000.25}}, Nothing)
            Co.Code("J/9") = VoucherFixture.SaveAcc(Co, JOURNAL, "J/9", #11/10/2024#, {New Object() {Co.Code("City Bank"), -5000.5}, New Object() {Co.Code("Machinery"), 5000.5}}, Nothing)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub DepreciationChartTakesTheSaleOffTheAssetAndKeepsThePaise()
        ' The 2000.25 of 20 August (day 141) is a first-half addition, also under a month-first
        ' setting; the 5000.50 sold comes off the balance (116999.75) and the 15% charge (17549.96).
        ' Charged is the vouchers' total: 20000 + 2000.25 + 5000.50.
        For Each Name As String In {"en-IN", "en-US"}
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(Name)
            Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "loadDepreciationReport_16052024", 1, #4/1/2024#, 2, #3/31/2025#, 3, "Depreciation", 4, "Not Reqd")
            Assert.Equal("1|Machinery|1,00,000.00|22,000.25|0.00|5,000.50|1,16,999.75|15.00 %|17,549.96|27,000.75|99,449.79", Row(List, 0))
        Next
    End Sub

    <Fact>
    Public Sub OpeningGroupedTrialOfAMonthTakesTheEntriesBeforeIt()
        ' July opens with the balances of 30 June: Sundry Debtors 11,216.00 Cr.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "LoadOpening_Grp_Trial", 0, "Month", 1, "July", 3, "Only Primary Group", 4, "N")
        Assert.Equal("Sundry Debtors||11,216.00", RowOf(List, "Sundry Debtors"))
        List = Runner.Run("AccRepModule", "LoadOpening_Grp_Trial", 0, "Month", 1, "July", 3, "All Groups", 4, "N")
        Assert.Equal("Local Debtors||11,216.00", RowOf(List, "Local Debtors"))
    End Sub

    <Fact>
    Public Sub OpeningTrialFootersKeepTheCurrencysThreePlaces()
        ' In three places, Deposit A of primary group Deposits and Deposit B of its sub-group
        ' Term Deposits open at 0.125 Dr each: the debit footers take 0.250, and the grouped one
        ' adds Bank Accounts' 10,000, Fixed Assets' 1,00,000 and Local Debtors' 800.
        DatabaseHandles.CompanyConnection.Execute("UPDATE CompanyInfo SET CurrFormat = '##,##,##0.000'")
        AppGlobals.LoadCompanySettings()
        Try
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.Name = "Deposits" : Grp.PrimaryGrp = True
            Assert.Equal("Saved", Co.Config.SetAccountGrpMaster(Grp, "Admin"))
            Co.Code("Deposits") = Co.Config.AfterSaveMasterCode
            Grp = New MasterConfig.udtMasterAccGrp
            Grp.Name = "Term Deposits" : Grp.UnderGrp = Co.Code("Deposits")
            Assert.Equal("Saved", Co.Config.SetAccountGrpMaster(Grp, "Admin"))
            For Each A As Object() In {New Object() {"Deposit A", Co.Code("Deposits")}, New Object() {"Deposit B", Co.Config.AfterSaveMasterCode}}
                Dim Acc As New MasterConfig.udtMasterAcc
                Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = A(1) : Acc.OpnBal = 0.125 : Acc.OpnBalDRCR = 1
                Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
            Next
            Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "LoadOpening_Alpha_Trial", 0, "GROUP", 1, "Deposits", 3, #4/1/2024#, 4, "name", 5, "N", 6, "N")
            Assert.Equal({"Deposit A|0.125|", "Deposit B|0.125|"}, Rows(List))
            Assert.Equal("0.250", Runner.Footer(1))
            List = Runner.Run("AccRepModule", "LoadOpening_Grp_Trial", 0, "as on Date", 2, #4/1/2024#, 3, "All Groups", 4, "N")
            Assert.Equal("Term Deposits|0.125|", RowOf(List, "Term Deposits"))
            Assert.Equal("1,10,800.250", Runner.Footer(1))
        Finally
            DatabaseHandles.CompanyConnection.Execute("UPDATE CompanyInfo SET CurrFormat = '##,##,##0.00'")
            AppGlobals.LoadCompanySettings()
        End Try
    End Sub
End Class

''' <summary>
''' TrialBalanceCompany of its own, plus journal J/8 adding 2000.25 of Machinery paid from City Bank
''' on 20-Aug-2024, journal J/9 adding 3000 more on 15-Dec-2024, and sales vouchers SV/1 and SV/2
''' selling 1000 and 500.50 of it for cash on 10-Nov-2024 and 15-Jan-2025.
''' </summary>
Public Class AssetSalesVoucherTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Dim Co As MastersFixture.MastersCompany = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        If Not Co.Code.ContainsKey("SV/1") Then
            Co.Code("J/8") = VoucherFixture.SaveAcc(Co, JOURNAL, "J/8", #8/20/2024#, {New Object() {Co.Code("Machinery"), -2000.25}, New Object() {Co.Code("City Bank"), 2000.25}}, Nothing)
            Co.Code("J/9") = VoucherFixture.SaveAcc(Co, JOURNAL, "J/9", #12/15/2024#, {New Object() {Co.Code("Machinery"), -3000.0}, New Object() {Co.Code("City Bank"), 3000.0}}, Nothing)
            Co.Code("SV/1") = VoucherFixture.SaveAcc(Co, SALE, "SV/1", #11/10/2024#, {New Object() {Co.Code("Cash"), -1000.0}, New Object() {Co.Code("Machinery"), 1000.0}}, Nothing)
            Co.Code("SV/2") = VoucherFixture.SaveAcc(Co, SALE, "SV/2", #1/15/2025#, {New Object() {Co.Code("Cash"), -500.5}, New Object() {Co.Code("Machinery"), 500.5}}, Nothing)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub DepreciationChartSellsOnceAndKeepsThePaise()
        ' First half (to day 180): 20000 of June and the 2000.25 of 20 August; second half: the
        ' 3000 of 15 December. Both sales, 1500.50, come off the balance once (123499.75) and off
        ' the full-rate part once: 15% of 120499.75 and 7.5% of 3000 give 18299.96.
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "loadDepreciationReport2", 1, #4/1/2024#, 2, #3/31/2025#, 3, "Depreciation", 4, "Not Reqd")
        Assert.Equal("1|Machinery|1,00,000.00|22,000.25|3,000.00|1,500.50|1,23,499.75|15.00 %|18,299.96|1,05,199.79", Row(List, 0))
        Assert.Equal("1,500.50", Runner.Footer(5))
    End Sub
End Class

Public Class GroupMonthStartBalanceTests
    Implements IClassFixture(Of TrialBalanceCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As TrialBalanceCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub AGroupsBalancesAtAMonthStartTakeTheEarlierMonthsOnADayFirstMachine()
        ' The start of July (cutoff 01-07-2024, read day first) takes every June entry: the balances
        ' as on 30 June that LoadGroup_Opening_Hierar_Bal gives, not the openings alone (Ram 1500 Dr).
        Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", "LoadGroup_Opening_Grp_Bal", 0, "Local Debtors", 1, "Month-Start", 2, "July", 4, "All Groups", 5, "Y")
        Assert.Equal("Ram Traders|Acc|2,378.00|", RowOf(List, "Ram Traders"))
        Assert.Equal("2,578.00|13,794.00", String.Join("|", Runner.Footer.Skip(2).Take(2)))
    End Sub
End Class

''' <summary>
''' A company of its own for the account ledgers' voucher details: VoucherFixture's masters, the
''' company record inserted as TrialBalanceCompany does, series Main and Branch, and on 10-Jun-2024
''' receipt R/1 in each series, numbered alike: 100 from Ram Traders (alias RT) into Cash in Main
''' and 200 from Shyam and Sons into Cash in Branch; on 12-Jun payment PY/1 of 50 for Packing from
''' Cash.
''' </summary>
Public Class LedgerDetailsCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVoucherMasters()

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        For Each Name As String In {"Main", "Branch"}
            Dim Series As New MasterConfig.udtMasterGeneral
            Series.Name = Name : Series.AliasName = Name : Series.PrintName = Name : Series.MasterType = MasterConfig.eMasterType.Voucher_Type
            Assert.Equal("Saved", Co.Config.SetGeneralMaster(Series, "Admin"))
            Co.Code(Name) = Co.Config.AfterSaveMasterCode
        Next
        Save("Main", RECEIPT, "R/1", #6/10/2024#, Co.Code("Ram Traders"), 100.0)
        Save("Branch", RECEIPT, "R/1", #6/10/2024#, Co.Code("Shyam and Sons"), 200.0)
        Save("Main", PAYMENT, "PY/1", #6/12/2024#, Co.Code("Packing"), -50.0)
    End Sub

    ''' <summary>A voucher in Series of two lines: Cash, and Other for Amount (credit positive).</summary>
    Private Sub Save(ByVal Series As String, ByVal VchType As Integer, ByVal VchNo As String, ByVal Dated As Date, ByVal Other As Long, ByVal Amount As Double)
        SaveAcc(Co, VchType, VchNo, Dated, {New Object() {Co.Code("Cash"), -Amount}, New Object() {Other, Amount}}, Nothing, SeriesCode:=Co.Code(Series))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub
End Class

Public Class LedgerDetailsTests
    Implements IClassFixture(Of LedgerDetailsCompany), IDisposable

    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly Runner As New ReportRunner(LabelsOnly:=True, Kind:="")

    Public Sub New(ByVal Fixture As LedgerDetailsCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    <Fact>
    Public Sub LedgersNameTheContraByTheChosenColumnAndKeepEachVoucherTogether()
        For Each P As String In {"OnePartyAccountLedger", "OnePartyAccountLedger2"}
            ' R/1's debit line names Ram Traders by the column asked for, its alias.
            Dim List As Windows.Forms.ListView = Runner.Run("AccRepModule", P, 0, "Cash", 2, "Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "alias", 6, "Single Account (Auto)")
            Assert.StartsWith("10-06-2024||R/1|RT|100.00| |100.00 Dr", Row(List, 0))
            ' The two R/1 of 10-Jun each give their own lines and move the balance once: 100 + 200 - 50.
            List = Runner.Run("AccRepModule", P, 0, "Cash", 2, "Cash", 3, #6/1/2024#, 4, #6/30/2024#, 5, "alias", 6, "Full Voucher Details")
            Assert.Equal({" : 100.00 Dr.", "RT : 100.00 Cr.", " : 200.00 Dr.", " : 200.00 Cr.", " : 50.00 Cr.", " : 50.00 Dr."}, Rows(List).Select(Function(R) R.Split("|"c)(3)).ToArray())
            Assert.Equal("300.00|50.00", Runner.Footer(4) & "|" & Runner.Footer(5))
            Assert.Equal("Closing Amt. : 250.00 Dr.", Runner.Labels("Lbl_Footer4").Text)
        Next
    End Sub
End Class
