Imports GALRAZO

''' <summary>
''' The account reports of AccRepModule part E2, run as a report window runs them, on
''' VoucherFixture's company with June 2024 vouchers, plus: groups Fixed Assets, Cash-in-Hand and
''' Bank Accounts under their fixed codes 104, 111 and 112 with accounts Machinery (opening 100000
''' Dr, depreciation 15% a year, 7.5% for half a year), Petty Cash and City Bank (opening 10000
''' Dr); bill-by-bill account Hari Stores under Local Debtors; cost centre group Branches with
''' Delhi Office and Mumbai Office; and in June: journal J/2 adding 20000 of Machinery paid from
''' City Bank, contra CT/2 moving 500 from City Bank to Petty Cash, payment PY/2 of 150 for
''' Packing from Petty Cash, journal J/3 billing Hari Stores 1000 (bill H/1) and receipt R/3 of
''' 800 from Hari Stores into Cash, 600 of it against H/1. What the reports read and screens
''' outside this project write is inserted, as ConfigurationTests and PartE1Tests do: the
''' company record (financial year and books from 1-Apr-2024, two decimals, English dates), each
''' account's Master2 row (V16 0: an account of its own), a cost centre's group, the cost centre
''' allocations (J/2... see CostCentres) and the opening allocation of Ram Traders' 1500 Dr to
''' Delhi Office, the shortcut keys list and a counter settlement of S/1. The report working file
''' is made by CreateCompDB.TmpDatabase, as the program makes it.
''' </summary>
Public Class E2ReportsCompany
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

        DatabaseHandles.Connection2.Execute("INSERT INTO Master2 (Code, MasterType, V16, V17) SELECT Code, 2, 0, 0 FROM Master1 WHERE MasterType = 2")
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
