''' <summary>
''' A company a user can work in. Create makes it the way the program makes a company
''' (CreateCompDB.ACCDatabase, its InsertDefault… procedures and TmpDatabase); AddCompanyInfo and
''' AddMasters then do the part the library leaves to its caller: the company's record and the
''' masters the library's reports and TallyToDollar's imports look up, by the codes and names they
''' look them up by. The masters go through MasterConfig's Set…Master calls; the company record,
''' the voucher series with their configuration and the states' GST codes, which nothing in the
''' library writes, by parameterized SQL.
''' </summary>
Public Module WorkingCompany
    Private Const User As String = "Admin"

    ''' <summary>
    ''' The account groups under the codes the library compares with (code, name, parent code or 0
    ''' for a primary group): 111 cash, 112 bank and 128 bank O/D (cash and bank accounts), 116 and
    ''' 117 (bill-by-bill parties), 118 (the GST ledgers the GST reports sum), 122 and 123 (purchase
    ''' and sale accounts), 124 to 127 (expenses and incomes), 115 stock and 101 to 106 (the balance
    ''' sheet heads). A group counts as a party, cash or bank group only below a primary group, as
    ''' MasterService walks them. The names are those TallyToDollar maps a Tally export's groups to.
    ''' </summary>
    Public ReadOnly AccountGroups As Object()() = {
        New Object() {101, "Capital Account", 0}, New Object() {102, "Current Assets", 0},
        New Object() {103, "Current Liabilities", 0}, New Object() {104, "Fixed Assets", 0},
        New Object() {105, "Investments", 0}, New Object() {106, "Loans (Liability)", 0},
        New Object() {111, "Cash-in-Hand", 102}, New Object() {112, "Bank Accounts", 102},
        New Object() {115, "Stock-in-Hand", 102}, New Object() {116, "Sundry Debtors", 102},
        New Object() {117, "Sundry Creditors", 103}, New Object() {118, "Duties & Taxes", 103},
        New Object() {122, "Purchase", 0}, New Object() {123, "Sale", 0},
        New Object() {124, "Expenses (Direct/Mfg.)", 0}, New Object() {125, "Expenses (Indirect/Admn.)", 0},
        New Object() {126, "Income (Direct/Opr.)", 0}, New Object() {127, "Income (Indirect)", 0},
        New Object() {128, "Bank O/D Account", 106}}

    ''' <summary>
    ''' The voucher types TallyToDollar imports and the gate passes in and out (type, short name,
    ''' name). Each gets one master of type 21 with V1 its type, under a code below 5000: the voucher
    ''' type whose short name (Alias) and name (PrintName) the ledgers, registers and messages print,
    ''' and the series "Main" its vouchers are saved in, which the day book prints by its Alias and
    ''' the import takes as the one series of the type; and the series' configuration row
    ''' (SeriesConfig, by its code) with the table's defaults, which the quality check reports read.
    ''' </summary>
    Public ReadOnly VoucherTypes As Object()() = {
        New Object() {2, "Purc", "Purchase"}, New Object() {3, "SRtn", "Sales Return"},
        New Object() {4, "MRcpt", "Material Receipt"}, New Object() {5, "STrf", "Stock Transfer"},
        New Object() {8, "SJrnl", "Stock Journal"}, New Object() {9, "Sale", "Sales"},
        New Object() {10, "PRtn", "Purchase Return"}, New Object() {11, "DNote", "Delivery Note"},
        New Object() {12, "SOrd", "Sales Order"}, New Object() {13, "POrd", "Purchase Order"},
        New Object() {14, "Rcpt", "Receipt"}, New Object() {15, "Cntr", "Contra"},
        New Object() {16, "Jrnl", "Journal"}, New Object() {17, "DrNt", "Debit Note"},
        New Object() {18, "CrNt", "Credit Note"}, New Object() {19, "Pymt", "Payment"},
        New Object() {26, "SQtn", "Sales Quotation"}, New Object() {27, "PQtn", "Purchase Quotation"},
        New Object() {28, "GPIn", "Gate Pass In"}, New Object() {29, "GPOut", "Gate Pass Out"}}

    ''' <summary>
    ''' The states and union territories of India with their GST state codes (name, code): state
    ''' masters (type 56), which TallyToDollar looks up by name (a voucher's consignee state, a
    ''' ledger's state) and the GST reports and print fields read the code of (V2).
    ''' </summary>
    Public ReadOnly States As Object()() = {
        New Object() {"Jammu and Kashmir", 1}, New Object() {"Himachal Pradesh", 2}, New Object() {"Punjab", 3},
        New Object() {"Chandigarh", 4}, New Object() {"Uttarakhand", 5}, New Object() {"Haryana", 6},
        New Object() {"Delhi", 7}, New Object() {"Rajasthan", 8}, New Object() {"Uttar Pradesh", 9},
        New Object() {"Bihar", 10}, New Object() {"Sikkim", 11}, New Object() {"Arunachal Pradesh", 12},
        New Object() {"Nagaland", 13}, New Object() {"Manipur", 14}, New Object() {"Mizoram", 15},
        New Object() {"Tripura", 16}, New Object() {"Meghalaya", 17}, New Object() {"Assam", 18},
        New Object() {"West Bengal", 19}, New Object() {"Jharkhand", 20}, New Object() {"Odisha", 21},
        New Object() {"Chhattisgarh", 22}, New Object() {"Madhya Pradesh", 23}, New Object() {"Gujarat", 24},
        New Object() {"Dadra and Nagar Haveli and Daman and Diu", 26}, New Object() {"Maharashtra", 27}, New Object() {"Karnataka", 29},
        New Object() {"Goa", 30}, New Object() {"Lakshadweep", 31}, New Object() {"Kerala", 32},
        New Object() {"Tamil Nadu", 33}, New Object() {"Puducherry", 34}, New Object() {"Andaman and Nicobar Islands", 35},
        New Object() {"Telangana", 36}, New Object() {"Andhra Pradesh", 37}, New Object() {"Ladakh", 38}}

    ''' <summary>
    ''' Makes a new company under the registry's data folder as the program does: ACCDatabase, the
    ''' default rows (InsertDefaults) and the working file TmpName.dds beside the library
    ''' (TmpDatabase; the caller deletes it when done). Returns the creator, whose CompanyCode names
    ''' the company, or Nothing when ACCDatabase made none.
    ''' </summary>
    Public Function Create(ByVal StartFYear As String, ByVal TmpName As String) As CreateCompDB
        Dim Creator As New CreateCompDB
        If Not Creator.ACCDatabase(StartFYear) Then Return Nothing
        InsertDefaults(Creator, StartFYear)
        Creator.TmpDatabase(TmpName)
        Return Creator
    End Function

    ''' <summary>The default rows of a company ACCDatabase has just made (its files still open).</summary>
    Public Sub InsertDefaults(ByVal Creator As CreateCompDB, ByVal StartFYear As String)
        Creator.NepalidateAcess()
        Creator.InsertDefaultMaster_Edition()
        Creator.InsertDefaultMasterHelp()
        Creator.InsertAccItemListConfig()
        Creator.InsertDefaultColumnConfig()
        Creator.InsertDefaultMasterAddFldDesc()
        Creator.InsertDefaultMaster_SeriesSideWays()
        Creator.InsertDefaultMaster_Configuration2()
        Creator.InsertDefaultMaster_DisStructure()
        Creator.InsertDefaultTDS_Config("#01-Apr-" & StartFYear & "#")
    End Sub

    ''' <summary>
    ''' The company's record in its company file (CompanyConn): name, address, state, its currency
    ''' (symbol, name, fraction and format: two decimals, grouped as rupees are), the financial year from
    ''' 1 April of StartFYear and GST on. Write it before the company is opened, which reads it.
    ''' </summary>
    Public Sub AddCompanyInfo(ByVal CompanyConn As String, ByVal StartFYear As String)
        Dim FYBegin As New Date(CInt(StartFYear), 4, 1)
        Run(CompanyConn, "INSERT INTO CompanyInfo (Name, PrintName, Country, State, Add1, Add2, GSTIN, CurrSymbol, CurrString, CurrSubString, CurrFormat, FYBegin, BooksFrom, EnableGST) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?)",
            "Asha Traders", "Asha Traders", "India", "Delhi", "4 Ring Road", "New Delhi", "07AAACA1234B1Z2", "Rs.", "Rupees", "Paise", "##,##,##0.00", FYBegin, FYBegin, True)
    End Sub

    ''' <summary>
    ''' Saves into the company Config has opened (its year file YearConn) the masters a working
    ''' company has, writing a line for each to Log when one is given, and returns each master's code
    ''' by name (a bill sundry named as its ledger by "Bill sundry " and its name). Throws when a save
    ''' is refused.
    ''' </summary>
    Public Function AddMasters(ByVal Config As MasterConfig, ByVal YearConn As String, Optional ByVal Log As IO.TextWriter = Nothing) As Dictionary(Of String, Long)
        Dim Code As New Dictionary(Of String, Long)
        Dim Save = Sub(Kind As String, Name As String, Ack As String)
                       If Ack <> "Saved" Then Throw New InvalidOperationException(Kind & " " & Name & ": " & Ack)
                       Code(If(Code.ContainsKey(Name), Kind & " " & Name, Name)) = Config.AfterSaveMasterCode
                       If Log IsNot Nothing Then Log.WriteLine(Kind & " " & Name & " (" & Config.AfterSaveMasterCode & ")")
                   End Sub

        For Each G As Object() In AccountGroups
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.MasterCode = G(0) : Grp.Name = G(1) : Grp.UnderGrp = G(2) : Grp.PrimaryGrp = (G(2) = 0)
            Save("Account group", Grp.Name, Config.SetAccountGrpMaster(Grp, User))
        Next

        ' The goods accounts of the sale and purchase types, and the GST ledgers (V25 the GST head,
        ' as TallyToDollar maps it: 0 integrated, 1 central, 2 state) their bill sundries post to.
        For Each A As Object() In {New Object() {"Sales", 123, 0}, New Object() {"Purchases", 122, 0},
                                   New Object() {"IGST", 118, 0}, New Object() {"CGST", 118, 1}, New Object() {"SGST", 118, 2}}
            Dim Acc As New MasterConfig.udtMasterAcc
            Acc.Name = A(0) : Acc.PrintName = A(0) : Acc.UnderGrp = A(1) : Acc.TaxType = A(2)
            Save("Account", Acc.Name, Config.SetAccountMaster(Acc, User))
        Next

        ' The store group TallyToDollar files godowns under ('General'), and the store the voucher
        ' import falls back on, under the code the item loader and the opening stock read (201).
        Dim MCGrp As New MasterConfig.udtMasterMCGrp
        MCGrp.Name = "General" : MCGrp.PrimaryGrp = True
        Save("Material centre group", MCGrp.Name, Config.SetMCGrpMaster(MCGrp, User))
        Dim MC As New MasterConfig.udtMasterMC
        MC.MasterCode = 201 : MC.Name = "Main Store" : MC.PrintName = MC.Name : MC.Group = Code("General") : MC.ReflectBSheet = True
        Save("Material centre", MC.Name, Config.SetMCMaster(MC, User))

        ' A GST tax category for each rate, under the names TallyToDollar's tax category screen
        ' offers for them; V5 1 zero rated, 4 taxable (ZeroTax_ZeroRated, ZeroTax_Taxable).
        For Each Rate As Double In {0, 3, 5, 12, 18, 28}
            Dim Tax As New MasterConfig.udtMasterTaxCategory
            Tax.Name = If(Rate = 0, "Zero Rated", "GST " & Rate & "%")
            Tax.TaxIGST = Rate : Tax.TaxCGST = Rate / 2 : Tax.TaxSGST = Rate / 2 : Tax.ZeroTaxType = If(Rate = 0, 1, 4)
            Save("Tax category", Tax.Name, Config.SetTaxCategoryMaster(Tax, User))
        Next

        ' Bill sundries CGST, SGST and IGST (nature 4, 5, 6), added to the bill and posted to their
        ' ledger in sales and purchases, as the import makes one from a GST ledger.
        For Each B As Object() In {New Object() {"CGST", 4}, New Object() {"SGST", 5}, New Object() {"IGST", 6}}
            Dim BS As New MasterConfig.udtMasterBillSundry
            BS.Name = B(0) : BS.PrintName = B(0) : BS.Nature = B(1) : BS.SubTotalHeading = "Total" : BS.ConsolidateBSAmt = True : BS.PrvBSNo = 1
            BS.SaleAffectAccounting = True : BS.SaleSpcAccHere = True : BS.SaleAdjustPartyAmt = True : BS.SaleAccHeadPost = Code(B(0))
            BS.PurAffectAccounting = True : BS.PurSpcAccHere = True : BS.PurAdjustPartyAmt = True : BS.PurAccHeadPost = Code(B(0))
            Save("Bill sundry", BS.Name, Config.SetBillSundryMaster(BS, User))
        Next

        ' Local and inter-state sale and purchase types: GST item-wise (ECTaxType.GSTTax), region 0
        ' local or 1 inter-state, the kind of transaction 1 (STPTTypeTrans_Others), posting the goods
        ' to Sales or Purchases and the tax to the GST ledgers.
        For Each T As Object() In {New Object() {"Local Sale", 0, True}, New Object() {"Central Sale", 1, True},
                                   New Object() {"Local Purchase", 0, False}, New Object() {"Central Purchase", 1, False}}
            Dim ST As New MasterConfig.udtMasterSalePurchaseType
            ST.Name = T(0) : ST.Region = T(1) : ST.TaxType = ECTaxType.GSTTax : ST.TypeTrans = 1
            ST.AccInfo = 1 : ST.GoodsAcc = Code(If(T(2), "Sales", "Purchases"))
            ST.TaxAccCGST = Code("CGST") : ST.TaxAccSGST = Code("SGST") : ST.TaxAccIGST = Code("IGST")
            If T(2) Then Save("Sale type", ST.Name, Config.SetSaleTypeMaster(ST, User)) Else Save("Purchase type", ST.Name, Config.SetPurchaseTypeMaster(ST, User))
        Next

        ' The company's currency, named by its symbol as the company record names it, with its name
        ' and fraction name, which amounts in words print; under 1391, the code TallyToDollar's
        ' vouchers and openings name.
        Dim Rupee As New MasterConfig.udtMasterCurrency
        Rupee.MasterCode = 1391 : Rupee.Name = "Rs." : Rupee.PrintName = "Rupees" : Rupee.SubString = "Paise"
        Save("Currency", Rupee.Name, Config.SetCurrencyMaster(Rupee, User))

        ' The states; a state's GST code (V2), which no Set…Master call writes, by SQL.
        For Each S As Object() In States
            Dim State As New MasterConfig.udtMasterGeneral
            State.Name = S(0) : State.PrintName = S(0) : State.MasterType = MasterConfig.eMasterType.State
            Save("State", State.Name, Config.SetGeneralMaster(State, User))
            Run(YearConn, "UPDATE Master1 SET V2 = ? WHERE Code = ?", S(1), Config.AfterSaveMasterCode)
        Next

        ' Nothing in the library writes a voucher type or series master, nor a series' configuration.
        For Each V As Object() In VoucherTypes
            Dim VchCode As Long = 4000 + V(0)
            Run(YearConn, "INSERT INTO Master1 (Code, MasterType, Name, Alias, PrintName, V1) VALUES (?, 21, ?, ?, ?, ?)", VchCode, "Main", V(1), V(2), V(0))
            Run(YearConn, "INSERT INTO SeriesConfig (Code) VALUES (?)", VchCode)
            If Log IsNot Nothing Then Log.WriteLine("Voucher type " & V(2) & ", series Main (" & VchCode & ")")
        Next
        Return Code
    End Function

    ''' <summary>Runs one statement on the file Conn names, its values as parameters.</summary>
    Private Sub Run(ByVal Conn As String, ByVal Sql As String, ByVal ParamArray Values() As Object)
        Dim Connection As New ADODB.Connection
        Connection.Open(Conn)
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = Connection
        Cmd.CommandText = Sql
        For Each Value As Object In Values
            Cmd.Parameters.Append(Cmd.CreateParameter("", 0, ADODB.ParameterDirectionEnum.adParamInput, 0, Value))
        Next
        Cmd.Execute()
        Connection.Close()
    End Sub
End Module
