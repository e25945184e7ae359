Imports GALRAZO

' The program keeps its company in shared connections, so tests run one at a time.

''' <summary>
''' A company made by CreateCompDB.ACCDatabase under a fresh data folder, opened through
''' MasterConfig.ActivateAddOn, with one or more masters of each type saved through MasterConfig.
''' Other test files may build on it (NewCompanyWithMasters).
''' </summary>
Public Module MastersFixture
    Public Class MastersCompany
        Public DataDir As String
        Public CompanyConn As String
        Public YearConn As String
        Public Config As New MasterConfig
        ''' <summary>The code each master was saved under, by name.</summary>
        Public Code As New Dictionary(Of String, Long)
    End Class

    ''' <summary>Creates a company (ACCDatabase) and leaves it open, with no masters.</summary>
    Public Function NewCompany() As MastersCompany
        Dim Co As New MastersCompany
        Co.DataDir = CompanyFile.NewFolder()
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", Co.DataDir)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", "Acc_Model")
        Dim Creator As New CreateCompDB
        Assert.True(Creator.ACCDatabase("2024"))
        LibraryExample.WorkingCompany.InsertDefaults(Creator, "2024")
        Co.CompanyConn = CompanyFile.JetString(Co.DataDir & "\" & Creator.CompanyCode & "\db.dds")
        Co.YearConn = CompanyFile.JetString(Co.DataDir & "\" & Creator.CompanyCode & "\db2024.dds")
        Assert.Equal("Sucess", Co.Config.ActivateAddOn(Co.YearConn, Co.CompanyConn, "Acc_Model"))
        AppGlobals.ReportBranchName = "ALL"
        Return Co
    End Function

    ''' <summary>
    ''' Creates a company and saves through MasterConfig: account groups Sundry Debtors (primary)
    ''' and Local Debtors under it; accounts Ram Traders (opening 1500 Dr) and Shyam and Sons (700
    ''' Cr) under Local Debtors; item groups Garments (its own parameter configuration) and General;
    ''' units Pcs and Box; tax category GST 12% (12/6/6, 18/9/9 from 1-Oct-2024); items Shirt (10
    ''' Pcs) and Trouser (5.5 Pcs) under Garments; material centre group Stores and centre Main
    ''' Store; bill sundry Freight; sale type Local Sale and purchase type Central Purchase;
    ''' salesman Mohan (2.5%); bill of material Shirt Kit (Shirt from 2 Trouser); transport Speed
    ''' Cargo.
    ''' </summary>
    Public Function NewCompanyWithMasters() As MastersCompany
        Dim Co As MastersCompany = NewCompany()
        Dim C As MasterConfig = Co.Config

        Dim AccGrp As New MasterConfig.udtMasterAccGrp
        AccGrp.Name = "Sundry Debtors" : AccGrp.PrimaryGrp = True
        Save(Co, AccGrp.Name, C.SetAccountGrpMaster(AccGrp, "Admin"))
        AccGrp = New MasterConfig.udtMasterAccGrp
        AccGrp.Name = "Local Debtors" : AccGrp.AliasName = "LD" : AccGrp.UnderGrp = Co.Code("Sundry Debtors")
        Save(Co, AccGrp.Name, C.SetAccountGrpMaster(AccGrp, "Admin"))

        For Each A As Object() In {New Object() {"Ram Traders", "RT", 1500.0, 1}, New Object() {"Shyam and Sons", "", 700.0, 2}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.AliasName = A(1) : Acc.PrintName = A(0) : Acc.UnderGrp = Co.Code("Local Debtors")
            Acc.OpnBal = A(2) : Acc.OpnBalDRCR = A(3) : Acc.GSTIN = "07AAACR1234A1Z5" : Acc.Add1 = "12 Main Road"
            Save(Co, Acc.Name, C.SetAccountMaster(Acc, "Admin"))
        Next

        Dim ItemGrp As New MasterConfig.udtMasterItemGrp
        ItemGrp.Name = "Garments" : ItemGrp.PrimaryGrp = True
        ItemGrp.ParameterConfigType = MasterConfig.EnumGrpCategory.GroupConfig
        Save(Co, ItemGrp.Name, C.SetItemGrpMaster(ItemGrp, "Admin"))
        ItemGrp = New MasterConfig.udtMasterItemGrp
        ItemGrp.Name = "General" : ItemGrp.UnderGrp = Co.Code("Garments")
        Save(Co, ItemGrp.Name, C.SetItemGrpMaster(ItemGrp, "Admin"))

        For Each U As String() In {New String() {"Pcs", "PCS"}, New String() {"Box", "BOX"}}
            Dim Unit As New MasterConfig.udtMasterUnit
            Unit.Name = U(0) : Unit.PrintName = U(0) : Unit.GSTEReturn = U(1)
            Save(Co, Unit.Name, C.SetUnitMaster(Unit, "Admin"))
        Next

        Dim Tax As New MasterConfig.udtMasterTaxCategory
        Tax.Name = "GST 12%" : Tax.TaxIGST = 12 : Tax.TaxCGST = 6 : Tax.TaxSGST = 6 : Tax.ZeroTaxType = 4 : Tax.EnableGrid = True
        ReDim Tax.Info(0)
        Tax.Info(0).SrNo = 1 : Tax.Info(0).WEF = #10/1/2024# : Tax.Info(0).IGSTPer = 18 : Tax.Info(0).CGSTPer = 9 : Tax.Info(0).SGSTPer = 9
        Save(Co, Tax.Name, C.SetTaxCategoryMaster(Tax, "Admin"))

        For Each I As Object() In {New Object() {"Shirt", 10.0, 450.0}, New Object() {"Trouser", 5.5, 800.0}}
            Dim Itm As MasterConfig.udtMasterItem = GarmentItem(Co, I(0), I(1), I(2))
            Save(Co, Itm.Name, C.SetItemMaster(Itm, "Admin"))
        Next

        Dim MCGrp As New MasterConfig.udtMasterMCGrp
        MCGrp.Name = "Stores" : MCGrp.PrimaryGrp = True
        Save(Co, MCGrp.Name, C.SetMCGrpMaster(MCGrp, "Admin"))
        Dim MC As New MasterConfig.udtMasterMC
        MC.Name = "Main Store" : MC.PrintName = MC.Name : MC.Group = Co.Code("Stores") : MC.ReflectBSheet = True
        Save(Co, MC.Name, C.SetMCMaster(MC, "Admin"))

        Dim BS As New MasterConfig.udtMasterBillSundry
        BS.Name = "Freight" : BS.PrintName = BS.Name : BS.Type = 0 : BS.Nature = 6 : BS.SubTotalHeading = "Total" : BS.SaleAccHeadPost = Co.Code("Ram Traders")
        Save(Co, BS.Name, C.SetBillSundryMaster(BS, "Admin"))

        Dim ST As New MasterConfig.udtMasterSalePurchaseType
        ST.Name = "Local Sale" : ST.TypeTrans = 0 : ST.CGST = 6 : ST.SGST = 6 : ST.IGST = 12
        Save(Co, ST.Name, C.SetSaleTypeMaster(ST, "Admin"))
        ST = New MasterConfig.udtMasterSalePurchaseType
        ST.Name = "Central Purchase" : ST.TypeTrans = 1 : ST.Region = 1 : ST.IGST = 12
        Save(Co, ST.Name, C.SetPurchaseTypeMaster(ST, "Admin"))

        Dim SM As New MasterConfig.udtMasterSalesMan
        SM.Name = "Mohan" : SM.PrintName = SM.Name : SM.Commision = 2.5 : SM.MobNo = "9810012345"
        Save(Co, SM.Name, C.SetSaleManMaster(SM, "Admin"))

        Dim Bom As New MasterConfig.udtMasterBOM
        Bom.Name = "Shirt Kit" : Bom.ItemProduce = Co.Code("Shirt") : Bom.Unit = Co.Code("Pcs") : Bom.Qty = 1
        ReDim Bom.udtMasterBOMRawConsumedDetails(0)
        Bom.udtMasterBOMRawConsumedDetails(0).SrNo = 1 : Bom.udtMasterBOMRawConsumedDetails(0).Type = 1
        Bom.udtMasterBOMRawConsumedDetails(0).MasterCode = Co.Code("Trouser") : Bom.udtMasterBOMRawConsumedDetails(0).Qty = 2
        Save(Co, Bom.Name, C.SetBomMaster(Bom, "Admin"))

        Dim General As New MasterConfig.udtMasterGeneral
        General.Name = "Speed Cargo" : General.PrintName = General.Name : General.MasterType = MasterConfig.eMasterType.Transport
        Save(Co, General.Name, C.SetGeneralMaster(General, "Admin"))
        Return Co
    End Function

    ''' <summary>
    ''' An item of Garments as NewCompanyWithMasters saves Shirt and Trouser: in Pcs (Box of 10), GST
    ''' 12%, HSN code 6205, with its opening quantity (no centre named) and sale price.
    ''' </summary>
    Public Function GarmentItem(ByVal Co As MastersCompany, ByVal Name As String, ByVal Opening As Double, ByVal Price As Double) As MasterConfig.udtMasterItem
        Dim Itm As New MasterConfig.udtMasterItem
        Itm.Name = Name : Itm.PrintName = Name : Itm.UnderGrp = Co.Code("Garments")
        Itm.MainUnit = Co.Code("Pcs") : Itm.AltUnit = Co.Code("Box") : Itm.AltConFact = 10
        Itm.MainOpnStkValue = Opening : Itm.MainSalePrice = Price : Itm.TaxCategory = Co.Code("GST 12%")
        Itm.HSNCodeGST = "6205" : Itm.MaintainStk = True
        Return Itm
    End Function

    Private Sub Save(ByVal Co As MastersCompany, ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    ''' <summary>One value read from the year file.</summary>
    Public Function ReadValue(ByVal Sql As String) As Object
        Dim Rs As New ADODB.Recordset
        Rs.Open(Sql, DatabaseHandles.Connection2)
        If Rs.EOF Then Return Nothing
        Return Rs.Fields(0).Value
    End Function
End Module

Public Class MastersTests
    Implements IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany = MastersFixture.NewCompanyWithMasters()
    Private ReadOnly MS As New MasterService

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
    End Sub

    <Fact>
    Public Sub CompanyOpensAndClosesThroughTheAddOn()
        Co.Config.DeActivateAddOn()
        Assert.Equal(0, DatabaseHandles.Connection2.State)
        Assert.Equal(0, DatabaseHandles.CompanyConnection.State)

        Assert.Equal("Sucess", Co.Config.ActivateAddOn(Co.YearConn, Co.CompanyConn, "Acc_Model"))
        Assert.Equal(1, DatabaseHandles.CompanyConnection.State)
        Assert.Equal("Acc_Model", DatabaseHandles.ActiveModel)
        Assert.Equal(Co.Code("Ram Traders"), MS.MasterName2Code("Ram Traders", 2, 0))

        ' A company that isn't there says so (ActiveDatase's own message) and leaves nothing open.
        Dim Ack As String
        Using A As New Answerer
            Ack = Co.Config.ActivateAddOn(Co.YearConn, CompanyFile.JetString(Co.DataDir & "\COMP0099\db.dds"), "Acc_Model")
            Assert.Contains(A.Messages, Function(M) M.Contains("COMP0099"))
        End Using
        Assert.NotEqual("Sucess", Ack)
        Assert.Equal(0, DatabaseHandles.CompanyConnection.State)
        Assert.Equal(0, DatabaseHandles.Connection2.State)
    End Sub

    <Fact>
    Public Sub MastersOfEachTypeAreSavedAndReadBack()
        ' New masters get codes from 5000 up, the codes below being the program's own.
        Assert.Equal(5000, Co.Code("Sundry Debtors"))
        Assert.Equal(19, Co.Code.Values.Distinct.Count)
        Dim Types As New Dictionary(Of String, Integer) From {
            {"Sundry Debtors", 1}, {"Ram Traders", 2}, {"Garments", 5}, {"Shirt", 6}, {"Pcs", 8}, {"Freight", 9},
            {"Stores", 10}, {"Main Store", 11}, {"Local Sale", 13}, {"Central Purchase", 14}, {"Shirt Kit", 15},
            {"Mohan", 19}, {"GST 12%", 25}, {"Speed Cargo", 70}}
        For Each T As KeyValuePair(Of String, Integer) In Types
            Assert.Equal(Co.Code(T.Key), MS.MasterName2Code(T.Key, T.Value, 0))
            Assert.Equal(T.Key, MS.MasterCode2Name(Co.Code(T.Key)))
        Next

        ' An account comes back through NewMasterService's loader, its opening signed as balances are.
        Dim Acc As MasterConfig.udtMasterAcc = Co.Config.LoadAccMaster(Co.Code("Ram Traders"), 0, "")
        Assert.Equal("RT", Acc.AliasName)
        Assert.Equal(Co.Code("Local Debtors"), Acc.UnderGrp)
        Assert.Equal(1500.0, Acc.OpnBal)
        Assert.Equal(1, Acc.OpnBalDRCR)
        Assert.Equal("07AAACR1234A1Z5", Acc.GSTIN)
        Assert.Equal("12 Main Road", Acc.Add1)
        Assert.Equal(-1500.0, MS.GetAccOpnBal(Co.Code("Ram Traders")))
        Assert.Equal(700.0, MS.GetAccOpnBal(Co.Code("Shyam and Sons")))
        Assert.Equal(-700.0, CDbl(ReadValue("SELECT OpBalRs FROM MultiCurrency WHERE Code = " & Co.Code("Shyam and Sons"))))

        Dim Grp As MasterConfig.udtMasterItemGrp = Co.Config.LoadItemGrpMaster(Co.Code("Garments"))
        Assert.True(Grp.PrimaryGrp)
        Assert.Equal(CInt(MasterConfig.EnumGrpCategory.GroupConfig), Grp.ParameterConfigType)
        Assert.Equal(CInt(MasterConfig.EnumGrpCategory.DefaultConfig), Co.Config.LoadItemGrpMaster(Co.Code("General")).ParameterConfigType)
        Assert.Equal(0, Co.Config.LoadItemGrpMaster(-1).MasterCode)

        ' The tax category's rates are the dated ones in force on the day asked for.
        Dim Tax As MasterConfig.udtMasterTaxCategory = Co.Config.LoadTaxCategory(Co.Code("GST 12%"), #6/1/2024#)
        Assert.Equal(12.0, Tax.TaxIGST)
        Assert.True(Tax.EnableGrid)
        Assert.Single(Tax.Info)
        Tax = Co.Config.LoadTaxCategory(Co.Code("GST 12%"), #11/1/2024#)
        Assert.Equal(18.0, Tax.TaxIGST)
        Assert.Equal(9.0, Tax.TaxSGST)

        Assert.Equal(Co.Code("Pcs"), CLng(ReadValue("SELECT V1 FROM Master1 WHERE Code = " & Co.Code("Shirt"))))
        Assert.Equal(Co.Code("GST 12%"), CLng(ReadValue("SELECT V40 FROM Master1 WHERE Code = " & Co.Code("Shirt"))))
        Assert.Equal("PCS", ReadValue("SELECT T1 FROM Master1 WHERE Code = " & Co.Code("Pcs")))
        Assert.Equal(Co.Code("Stores"), MS.MasterCode2ParGrpCode(Co.Code("Main Store")))
        Assert.Equal(-1, CInt(ReadValue("SELECT B1 FROM Master1 WHERE Code = " & Co.Code("Main Store"))))
        Assert.Equal(2.5, CDbl(ReadValue("SELECT V1 FROM Master1 WHERE Code = " & Co.Code("Mohan"))))
        Assert.Equal(Co.Code("Trouser"), CLng(ReadValue("SELECT MasterCode FROM BomMaster WHERE Type = 1 AND BomCode = " & Co.Code("Shirt Kit"))))
        Assert.Equal(2.0, CDbl(ReadValue("SELECT Qty FROM BomMaster WHERE BomCode = " & Co.Code("Shirt Kit"))))
    End Sub

    <Fact>
    Public Sub SaveRefusesABlankOrTakenNameAndSavesOverAnExistingCode()
        Dim Unit As New MasterConfig.udtMasterUnit
        Unit.Name = "Pcs"
        Assert.Equal("Master Already Exists", Co.Config.SetUnitMaster(Unit, "Admin"))
        Assert.Equal(0, Co.Config.AfterSaveMasterCode)
        Unit.Name = "  "
        Assert.Equal("Master Name Is Blank", Co.Config.SetUnitMaster(Unit, "Admin"))

        ' The same name under another master type is another master.
        Dim General As New MasterConfig.udtMasterGeneral
        General.Name = "Pcs" : General.MasterType = MasterConfig.eMasterType.Transport
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(General, "Admin"))

        ' Saving with a code writes over that master, keeping its code, and replaces its rows beside.
        Dim Acc As MasterConfig.udtMasterAcc = Co.Config.LoadAccMaster(Co.Code("Shyam and Sons"), 0, "")
        Acc.Name = "Shyam & Sons" : Acc.OpnBal = 250 : Acc.OpnBalDRCR = 1
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Assert.Equal(Co.Code("Shyam and Sons"), Co.Config.AfterSaveMasterCode)
        Assert.Equal("Shyam & Sons", MS.MasterCode2Name(Co.Code("Shyam and Sons")))
        Assert.Equal(-250.0, MS.GetAccOpnBal(Co.Code("Shyam and Sons")))
        Assert.Equal(1, CInt(ReadValue("SELECT COUNT(*) FROM MultiCurrency WHERE Code = " & Co.Code("Shyam and Sons"))))
    End Sub

    <Fact>
    Public Sub LookUpsAnswerFromTheSavedMasters()
        ' Name or alias to code; a name of another type or unknown gives 0.
        Assert.Equal(Co.Code("Ram Traders"), MS.MasterName2Code("RT", 2, 0))
        Assert.Equal(0, MS.MasterName2Code("Ram Traders", 1, 0))
        Assert.Equal(0, MS.MasterName2Code("Nobody", 2, 0))
        Assert.Equal(Co.Code("Sundry Debtors"), MS.MasterCode2ParGrpCode(Co.Code("Local Debtors")))

        ' A group's balance is its children's openings.
        Assert.Equal(-800.0, MS.GetAccountGrpBalance(Co.Code("Local Debtors"), #3/31/2025#))

        ' Series (master type 21, v1 its voucher type) and parameters have no save of their own
        ' here, so their rows are put in as the program keeps them.
        DatabaseHandles.Connection2.Execute("INSERT INTO Master1 (Code, MasterType, Name, V1) VALUES (1289, 21, 'Main', 9)")
        Assert.Equal(1289, Co.Config.MasterSeriesName2Code("Main", 9))
        Assert.Equal(0, Co.Config.MasterSeriesName2Code("Main", 2))
        DatabaseHandles.Connection2.Execute("INSERT INTO PreDefineParameter (MasterCode, ParameterSrno, ItemGrpCode, Name, Alias) VALUES (7, 1, -1, 'Red', 'R')")
        Assert.Equal("Red", Co.Config.MasterParameterCode2Name("@#@#@#7"))
        Assert.Equal(7, MS.MasterParaName2Code("R", 1, 0, -1))
    End Sub

    <Fact>
    Public Sub AnAccountsGstDetailsBringBackItsReverseCharge()
        ' Reverse charge (B8) has no save of its own here, so it is set as the program keeps it.
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET B8 = -1 WHERE Code = " & Co.Code("Ram Traders"))
        Dim RCM As Boolean, ITC As String = "", HSN As String = "", TaxCat As Long, IGST As Double, CGST As Double, SGST As Double
        MS.IsGStApplicableDET("Ram Traders", RCM, ITC, HSN, TaxCat, IGST, CGST, SGST)
        Assert.True(RCM)
    End Sub

    ''' <summary>Runs one master list as a report window does and returns its list.</summary>
    Private Function RunList(ByVal ListName As String, ByVal ParamArray Filters() As String) As Windows.Forms.ListView
        Dim Args() As Object = {New Windows.Forms.Label, New Windows.Forms.ProgressBar, New Windows.Forms.ListView, New ArrayList(Filters), New String(10) {},
                                New Windows.Forms.Label With {.Text = "x"}, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label, New Windows.Forms.Label,
                                New String() {}, New Windows.Forms.CheckBox, False}
        GetType(MasterListModule).GetMethod(ListName).Invoke(New MasterListModule, Args)
        Footer = Args(4)
        Heading = CType(Args(0), Windows.Forms.Label).Text
        Assert.Equal("", CType(Args(5), Windows.Forms.Label).Text)
        Return Args(2)
    End Function
    Private Footer() As String
    Private Heading As String

    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Private Shared Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    ''' <summary>An amount as the list shows it, in the company's currency decimals.</summary>
    Private Shared Function Amt(ByVal Value As Double) As String
        Return FormatNumber(Value, CInt(Val(AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)))
    End Function

    <Fact>
    Public Sub MasterListsFillTheirRowsAndTotals()
        Dim List As Windows.Forms.ListView = RunList("LoadAccountListMaster", "", "ALL", "", "", "N")
        Assert.Equal("List Of Accounts", Heading)
        Assert.Equal(2, List.Items.Count)
        Assert.Equal("Ram Traders|RT|Local Debtors|" & Amt(1500) & "|", Row(List, 0))
        Assert.Equal("Shyam and Sons||Local Debtors||" & Amt(700), Row(List, 1))
        Assert.Equal(Co.Code("Ram Traders") & ";2;", List.Items(0).Tag)
        Assert.Equal(1500.0, CDbl(Footer(3)))
        Assert.Equal(700.0, CDbl(Footer(4)))
        List = RunList("LoadAccountListMaster", "", "ONE", "", "Shyam and Sons", "N")
        Assert.Equal(1, List.Items.Count)

        List = RunList("LoadAccountGroupMaster")
        Assert.Equal("Local Debtors|LD|N|Sundry Debtors", Row(List, 0))
        Assert.Equal("Sundry Debtors||Y|", Row(List, 1))

        List = RunList("LoadItemMaster", "", "ALL", "", "", "N", "", "Y")
        Assert.Equal("Shirt||Garments|GST 12%|10.00|Pcs", Row(List, 0))
        Assert.Equal("Trouser||Garments|GST 12%|5.50|Pcs", Row(List, 1))
        Assert.Equal("15.50", Footer(4))
        List = RunList("LoadItemMaster", "", "ALL", "", "", "Y", "GST 5%", "Y")
        Assert.Equal(0, List.Items.Count)

        Assert.Equal("General|N|Garments", Row(RunList("LoadItemGroupMaster"), 1))
        Assert.Equal("Stores|Y|", Row(RunList("LoadMCGroupMaster"), 0))
        Assert.Equal(2, RunList("LoadUnitMaster").Items.Count)
        Assert.Equal("Freight", RunList("LoadBillSundryMaster").Items(0).Text)
        Assert.StartsWith("GST 12%|12.00|6.00|6.00", Row(RunList("LoadTaxCategory"), 0))
        Assert.Equal("Local Sale|Local", Row(RunList("LoadSaleTypeMaster"), 0))
        Assert.Equal("Central Purchase|Inter-State", Row(RunList("LoadPurchaseTypeMaster"), 0))
        Assert.StartsWith("Mohan", Row(RunList("LoadSalesMan"), 0))
        Assert.Equal(Co.Code("Speed Cargo") & "|Speed Cargo|", Row(RunList("LoadTransport"), 0))
    End Sub
    <Fact>
    Public Sub CopyMasterFromAnotherDBLeavesTheOtherCompanysMasters()
        Using First As New CompanyFixture, Second As New CompanyFixture
            Second.MakeWorking()
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = "Gopal Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 116 : Acc.OpnBal = 2500 : Acc.OpnBalDRCR = 1
            Assert.Equal("Saved", Second.Config.SetAccountMaster(Acc, "Admin"))
            Dim Unit As New MasterConfig.udtMasterUnit
            Unit.Name = "Pcs" : Unit.PrintName = "Pcs"
            Assert.Equal("Saved", Second.Config.SetUnitMaster(Unit, "Admin"))
            Dim Pcs As Long = Second.Config.AfterSaveMasterCode
            Dim ItemGrp As New MasterConfig.udtMasterItemGrp
            ItemGrp.Name = "Appliances" : ItemGrp.PrimaryGrp = True
            Assert.Equal("Saved", Second.Config.SetItemGrpMaster(ItemGrp, "Admin"))
            Dim Grp As Long = Second.Config.AfterSaveMasterCode
            For Each I As Object() In {New Object() {"Kettle", 4.0}, New Object() {"Toaster", 2.0}}
                Dim Itm As New MasterConfig.udtMasterItem
                Itm.Name = I(0) : Itm.PrintName = I(0) : Itm.UnderGrp = Grp : Itm.MainUnit = Pcs : Itm.MainOpnStkValue = I(1) : Itm.MaintainStk = True
                Assert.Equal("Saved", Second.Config.SetItemMaster(Itm, "Admin"))
            Next

            First.MakeWorking()
            Acc = New MasterConfig.udtMasterAcc
            Acc.Name = "Ram Traders" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 116
            Assert.Equal("Saved", First.Config.SetAccountMaster(Acc, "Admin"))
            Dim SecondFile As String = Second.DataDir & "\" & Second.CompanyCode & "\db" & CompanyFixture.StartFYear & ".dds"

            ' A file that is not there: the bulk copy into Master1 throws, after its delete (Master1
            ' empty) and before the tables after it are read or cleared.
            Dim Help As Object = ReadValue("SELECT COUNT(*) FROM MasterHelp")
            Assert.Throws(Of IO.FileNotFoundException)(Sub() Call New CreateCompDB().CopyMasterFromAnotherDB(SecondFile & ".missing"))
            Assert.Equal(0, CInt(ReadValue("SELECT COUNT(*) FROM Master1")))
            Assert.Equal(Help, ReadValue("SELECT COUNT(*) FROM MasterHelp"))

            ' The second's file: the first now lists the second's accounts (Ram Traders gone, Gopal
            ' Stores 2500 Dr) and its two items (4 + 2 = 6 Pcs).
            Call New CreateCompDB().CopyMasterFromAnotherDB(SecondFile)
            Dim List As Windows.Forms.ListView = RunList("LoadAccountListMaster", "", "ALL", "", "", "N")
            Assert.Equal({"CGST||Duties & Taxes||", "Gopal Stores||Sundry Debtors|2,500.00|", "IGST||Duties & Taxes||", "Purchases||Purchase||", "Sales||Sale||", "SGST||Duties & Taxes||"},
                         Enumerable.Range(0, List.Items.Count).Select(Function(K) Row(List, K)))
            Assert.Equal(2500.0, CDbl(Footer(3)))
            List = RunList("LoadItemMaster", "", "ALL", "", "", "N", "", "Y")
            Assert.Equal({"Kettle||Appliances||4.00|Pcs", "Toaster||Appliances||2.00|Pcs"}, Enumerable.Range(0, List.Items.Count).Select(Function(K) Row(List, K)))
            Assert.Equal("6.00", Footer(4))
        End Using
    End Sub

    <Fact>
    Public Sub AnItemWithASubUnitButNoAlternateUnitShowsItsStockText()
        ' Scarf in Pcs with a sub unit Box and no alternate unit (so the alternate is Pcs): 8 Pcs
        ' and 2 Box open in Main Store.
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Scarf", 0, 150.0)
        Itm.AltUnit = 0 : Itm.SubUnit = Co.Code("Box") : Itm.SubConFact = 4
        ReDim Itm.OpnItm(0)
        Itm.OpnItm(0).MC = Co.Code("Main Store") : Itm.OpnItm(0).MainQty = 8 : Itm.OpnItm(0).AltQty = 8 : Itm.OpnItm(0).SubQty = 2
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Scarf As Long = Co.Config.AfterSaveMasterCode
        Assert.Equal("( Main Store : 8.00 Pcs 8.00 Pcs 2.00 Box)", MS.GetStk_Balance(Scarf, Co.Code("Main Store"), #6/30/2024#).StkBalanceString)
        Assert.Equal("( Main Store : 8.00 Pcs 8.00 Pcs 2.00 Box)", MS.GetStk_Balance_new(Scarf, Co.Code("Main Store"), #6/30/2024#).StkBalanceString)
    End Sub
End Class

''' <summary>
''' NewMasterService's item costing, group walk and account loading, and MasterService's cost
''' sheet rate, each on a company of its own (MastersFixture, VoucherFixture), so the shared
''' companies keep their masters and vouchers.
''' </summary>
Public Class NewMasterServiceTests
    Implements IDisposable

    Private Co As MastersFixture.MastersCompany
    Private ReadOnly Method As Integer = AppGlobals.InventorySettings.StkValueMethod

    Public Sub Dispose() Implements IDisposable.Dispose
        AppGlobals.InventorySettings.StkValueMethod = Method
        If Co IsNot Nothing Then Co.Config.DeActivateAddOn()
    End Sub

    <Fact>
    Public Sub FifoCostTakesEveryReceiptLayerInTurn()
        Co = VoucherFixture.NewCompanyWithVoucherMasters()
        Assert.Equal("Saved", Co.Config.SetItemMaster(MastersFixture.GarmentItem(Co, "Jacket", 0, 900.0), "Admin"))
        Dim Jacket As Long = Co.Config.AfterSaveMasterCode
        For Each P As Object() In {New Object() {"P/1", 1, 4.0}, New Object() {"P/2", 2, 5.0}, New Object() {"P/3", 3, 6.0}}
            VoucherFixture.SaveInv(Co, PURCHASE, P(0), VoucherFixture.JunDate.AddDays(P(1)), Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Jacket, 10.0, P(2)}}, Nothing)
        Next
        ' First in, first out (method 0): 10 at 4, 10 at 5 and 10 at 6 cost the 30 in stock
        ' 40 + 50 + 60 = 150, 5 each, as the stock issue screen loads the item.
        AppGlobals.InventorySettings.StkValueMethod = 0
        Dim Item As MasterConfig.udtMasterItem = Co.Config.LoadItemInfo_Vch(Jacket, VchTypeCode:=VchType.RawMaterialsInward, VchDated:=VoucherFixture.JunDate.AddDays(5), MCCode:=Co.Code("Main Store"))
        Assert.Equal(5.0, Item.MainPurPrice)
    End Sub

    <Fact>
    Public Sub ItemGroupCodesHoldEveryGroupUnderItOnce()
        ' Garments holds Men and Women; Men holds Shirts, which holds Formal: Formal is two levels
        ' under a group that is not the last of its row.
        Co = MastersFixture.NewCompany()
        Dim Codes As New Dictionary(Of String, Long)
        For Each G As String() In {New String() {"Garments", ""}, New String() {"Men", "Garments"}, New String() {"Women", "Garments"},
                                   New String() {"Shirts", "Men"}, New String() {"Formal", "Shirts"}}
            Dim Grp As New MasterConfig.udtMasterItemGrp
            Grp.Name = G(0) : Grp.PrimaryGrp = G(1) = ""
            If G(1) <> "" Then Grp.UnderGrp = Codes(G(1))
            Assert.Equal("Saved", Co.Config.SetItemGrpMaster(Grp, "Admin"))
            Codes(G(0)) = Co.Config.AfterSaveMasterCode
        Next
        Dim Found As String() = NewMasterService.getItemGrpCode(Codes("Garments")).Split(","c).Select(Function(C) C.Trim).Where(Function(C) C <> "").ToArray
        Assert.Equal(Codes.Values.Select(Function(C) C.ToString).OrderBy(Function(C) C), Found.OrderBy(Function(C) C))
    End Sub

    <Fact>
    Public Sub AnAccountWithoutAStateLoadsItsTaxDetails()
        Co = MastersFixture.NewCompany()
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Gopal Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 116 : Acc.TDSTCSApplicable = True : Acc.TDS194Q = 2
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Acc = Co.Config.LoadAccMaster(Co.Config.AfterSaveMasterCode, 0, "")
        Assert.Equal("Gopal Stores", Acc.Name)
        Assert.True(Acc.TDSTCSApplicable)
        Assert.Equal(2, Acc.TDS194Q)
    End Sub

    <Fact>
    Public Sub AnItemWithoutATaxCategoryLoadsItsUnitsForAVoucher()
        ' No tax category: the category's tax type reads Null, and the item is exempt.
        Co = MastersFixture.NewCompanyWithMasters()
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Scarf", 0, 150.0)
        Itm.TaxCategory = 0
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Loaded As NewMasterService.udtMasterItem = New NewMasterService().LoadItemInfo_Vch(Co.Config.AfterSaveMasterCode)
        Assert.Equal("Exempt", Loaded.TaxTypeName)
        Assert.Equal(Co.Code("Pcs"), Loaded.MainUnit)
        Assert.Equal(10.0, Loaded.AltConFact)
    End Sub

    <Fact>
    Public Sub AZeroOpeningInAStoreLeavesTheCostSheetRateToTheOtherSources()
        ' Scarf lists Main Store with no opening stock; its purchase rate is 45, and P/9 buys 10 at 50.
        Co = VoucherFixture.NewCompanyWithVoucherMasters()
        Dim Itm As MasterConfig.udtMasterItem = MastersFixture.GarmentItem(Co, "Scarf", 0, 90.0)
        Itm.MainPurPrice = 45
        ReDim Itm.OpnItm(0)
        Itm.OpnItm(0).MC = Co.Code("Main Store")
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Scarf As Long = Co.Config.AfterSaveMasterCode
        Dim MS As New MasterService
        ' Last purchase rate (method 1) with no purchase yet: the item's purchase rate.
        Assert.Equal(45.0, MS.CostSheetCostingWoMCWise(Scarf, #6/30/2024#, 1))
        Assert.Equal(45.0, MS.CostSheetCostingMCWise(Scarf, Co.Code("Main Store"), #6/30/2024#, 1))
        ' Receipts in turn (method 0): the first receipt with stock in it, P/9's 50.
        VoucherFixture.SaveInv(Co, PURCHASE, "P/9", VoucherFixture.JunDate, Co.Code("Shyam and Sons"), Co.Code("GST Purchase"), {New Object() {Scarf, 10.0, 50.0}}, Nothing)
        Assert.Equal(50.0, MS.CostSheetCostingWoMCWise(Scarf, #6/30/2024#, 0))
    End Sub
End Class
