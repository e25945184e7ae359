Imports GALRAZO

''' <summary>
''' VoucherFixture's company plus what a printed voucher reads that the fixture leaves out: the
''' company's record (CompanyInfo; nothing in the program writes it) in Rs., the currency Rs.
''' (Rupees, fraction Paise; code 1391), a city Delhi, a party Gupta Stores in Delhi with a website and a
''' shipping address in Delhi, and, saved without a currency after these: a sale S/2 to it (Shirt 3 x 333.50
''' and Trouser 1 x 1000), a purchase P/2 from it (Shirt 2 x 450), both at 6% CGST and 6% SGST,
''' and its receipt R/2 of 1500.75 in cash.
''' </summary>
Public Class PrintedVoucherCompany
    Public ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New()
        Co = VoucherFixture.NewCompanyWithVouchers()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, PrintName, ShortName, Country, State, Add1, Add2, GSTIN, PAN, CurrSymbol, CurrString, CurrSubString) " &
            "VALUES ('Galaxy Traders', 'Galaxy Traders Pvt. Ltd.', 'GT', 'India', 'Delhi', '4 Ring Road', 'New Delhi', '07AAACG1234B1Z2', 'AAACG1234B', 'Rs.', 'Rupees', 'Paise')")
        Dim Rupee As New MasterConfig.udtMasterCurrency
        ' Under the program's own code for it, which TallyToDollar's vouchers carry.
        Rupee.MasterCode = 1391 : Rupee.Name = "Rs." : Rupee.PrintName = "Rupees" : Rupee.SubString = "Paise"
        Save(Rupee.Name, Co.Config.SetCurrencyMaster(Rupee, "Admin"))
        Dim City As New MasterConfig.udtMasterGeneral
        City.Name = "Delhi" : City.PrintName = City.Name : City.MasterType = MasterConfig.eMasterType.City
        Save(City.Name, Co.Config.SetGeneralMaster(City, "Admin"))
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Gupta Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.Add1 = "5 Mall Road"
        Acc.City = Co.Code("Delhi") : Acc.CityAlt = Co.Code("Delhi") : Acc.Website = "guptastores.in" : Acc.AddAlt1 = "Plot 7 Industrial Area"
        Save(Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Gupta As Long = Co.Code("Gupta Stores")
        Co.Code("S/2") = VoucherFixture.SaveInv(Co, SALE, "S/2", VoucherFixture.JunDate.AddDays(9), Gupta, Co.Code("GST Sale"),
            {New Object() {Co.Code("Shirt"), 3.0, 333.5}, New Object() {Co.Code("Trouser"), 1.0, 1000.0}}, Nothing)
        Co.Code("P/2") = VoucherFixture.SaveInv(Co, PURCHASE, "P/2", VoucherFixture.JunDate.AddDays(10), Gupta, Co.Code("GST Purchase"), {New Object() {Co.Code("Shirt"), 2.0, 450.0}}, Nothing)
        Co.Code("R/2") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/2", VoucherFixture.JunDate.AddDays(11), {New Object() {Co.Code("Cash"), -1500.75}, New Object() {Gupta, 1500.75}}, Nothing)
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub
End Class

''' <summary>
''' The print field functions of PrintFuntions, called as a voucher's print layout calls them: the
''' voucher code and the line number. Figures follow from VoucherFixture's vouchers.
''' </summary>
Public Class PrintFieldTests
    Implements IClassFixture(Of PrintedVoucherCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly P As New PrintFuntions

    Public Sub New(ByVal Company As PrintedVoucherCompany)
        Co = Company.Co
    End Sub

    Private Function V(ByVal VchNo As String) As Long
        Return Co.Code(VchNo)
    End Function

    <Fact>
    Public Sub CompanyFieldsComeFromTheCompanyRecord()
        Dim S1 As Long = V("S/1")
        Assert.Equal("Galaxy Traders", P.Company_Name(S1, 1))
        Assert.Equal("Galaxy Traders Pvt. Ltd.", P.Company_Print_Name(S1, 1))
        Assert.Equal("GT", P.Company_Short_Name(S1, 1))
        Assert.Equal("4 Ring Road New Delhi", P.Company_Add_2Line_Line1(S1, 1))
        Assert.Equal("Delhi", P.Company_State(S1, 1))
        Assert.Equal("07AAACG1234B1Z2", P.Company_GST_Number(S1, 1))
        Assert.Equal("AAACG1234B", P.Company_PAN(S1, 1))
        Assert.Equal("Rs.", P.Company_Currency_Symbol(S1, 1))
        Assert.Equal("Paise", P.Company_Currency_Sub_String(S1, 1))
    End Sub

    <Fact>
    Public Sub VoucherHeaderFields()
        Dim S1 As Long = V("S/1")
        Assert.Equal("S/1", P.Voucher_Number(S1, 1))
        Assert.Equal("16-06-2024", P.Voucher_Date(S1, 1))
        Assert.Equal("Voucher S/1", P.Narration(S1, 1))
        Assert.Equal("GST Sale", P.Sale_Purchase_Type(S1, 1))
        Assert.Equal("GST Purchase", P.Sale_Purchase_Type(V("P/1"), 1))
        Assert.Equal("Main Store", P.Location_Name(S1, 1))
        Assert.Equal("Admin", P.User_Name(S1, 1))
        Assert.Equal("Billing S/1", P.Billed_Party_Name(S1, 1))
        Assert.Equal("Speed Cargo", P.Transport(S1, 1))
        Assert.Equal("GR-S/1", P.GR_No(S1, 1))
        Assert.Equal("GR-S/1 And 16-06-2024", P.GR_No_And_Date(S1, 1))
        Assert.Equal("GST INVOICE", P.GST_Invoice_Type(S1, 1))
        Assert.Equal("Not Required", P.Vch_Approval_Status(S1, 1))
    End Sub

    <Fact>
    Public Sub PartyFieldsAndBalances()
        Dim S1 As Long = V("S/1"), P1 As Long = V("P/1"), S2 As Long = V("S/2")
        Assert.Equal("Ram Traders", P.Party_Name(S1, 1))
        Assert.Equal("RT", P.Party_Alias(S1, 1))
        Assert.Equal("12 Main Road", P.Party_Add_Line1(S1, 1))
        Assert.Equal("07AAACR1234A1Z5", P.Party_GSTNo(S1, 1))
        Assert.Equal("Local Debtors", P.Party_Group(S1, 1))
        ' Before the sale only the opening 1500 Dr; with it 1500 + 5700.
        Assert.Equal("1,500.00 Dr", P.Party_Previous_Balance(S1, 1))
        Assert.Equal("7,200.00 Dr.", P.Party_Balance(S1, 1))
        ' The purchase: opening 700 Cr, then 19240 Cr (17000 + 2040 tax + 200 packing).
        Assert.Equal("Shyam and Sons", P.Party_Name(P1, 1))
        Assert.Equal("700.00 Cr", P.Party_Previous_Balance(P1, 1))
        Assert.Equal("19,940.00 Cr.", P.Party_Balance(P1, 1))
        ' The party's city, website and shipping address.
        Assert.Equal("Delhi", P.Party_City(S2, 1))
        Assert.Equal("Delhi", P.Account_City(S2, 1))
        Assert.Equal("guptastores.in", P.Party_Website(S2, 1))
        Assert.Equal("Plot 7 Industrial Area", P.Party_Shipping_Add_Line1(S2, 1))
        Assert.Equal("Delhi", P.Account_Shipping_City(S2, 1))
        ' By master code, as a master's print calls them.
        Assert.Equal("Ram Traders", P.Party_Name_Master(Co.Code("Ram Traders")))
        Assert.Equal("07AAACR1234A1Z5", P.Party_GSTIN_Master(Co.Code("Ram Traders")))
    End Sub

    <Fact>
    Public Sub AccountLinesOfAReceiptAndTheBillItSettles()
        Dim R1 As Long = V("R/1")
        Assert.Equal("Cash", P.Account_Name(R1, 1))
        Assert.Equal("Ram Traders", P.Account_Name(R1, 2))
        Assert.Equal("4,000.00", P.Amount_Dr(R1, 1))
        Assert.Equal(" ", P.Amount_Cr(R1, 1))
        Assert.Equal("4,000.00", P.Amount_Cr(R1, 2))
        Assert.Equal("Dr.", P.Account_Type_Dr_Cr(R1, 1))
        Assert.Equal("Cr.", P.Account_Type_Dr_Cr(R1, 2))
        ' Ram Traders on the receipt's date: 1500 + 5700 (S/1) - 672 (SR/1) - 4000.
        Assert.Equal("(Cur. Balance. 2,528.00 Dr)", P.Account_Balance(R1, 2))
        Assert.Equal("4,000.00", P.Amount_Grand_Total(R1, 1))
        Assert.Equal("S/1", P.Ref_No_Acc(R1, 1))
        Assert.Equal("Adj. Ref.", P.Ref_Method_Acc(R1, 1))
        Assert.Equal("4,000.00", P.Ref_Amount_Acc(R1, 1))
    End Sub

    <Fact>
    Public Sub ItemLines()
        Dim P1 As Long = V("P/1")
        Assert.Equal({"Shirt", "Trouser"}, {P.Item_Name(P1, 1), P.Item_Name(P1, 2)})
        Assert.Equal({"1", "2"}, {P.Sr_No(P1, 1), P.Sr_No(P1, 2)})
        Assert.Equal("6205", P.Item_HSN(P1, 1))
        Assert.Equal("Pcs", P.Item_Main_Unit(P1, 1))
        Assert.Equal({"20.00", "10.00"}, {P.Quantity_Main_Unit(P1, 1), P.Quantity_Main_Unit(P1, 2)})
        Assert.Equal({"450.00", "800.00"}, {P.List_Price(P1, 1), P.List_Price(P1, 2)})
        Assert.Equal({"9,000.00", "8,000.00"}, {P.Amount_Before_GST_Tax(P1, 1), P.Amount_Before_GST_Tax(P1, 2)})
        Assert.Equal("6", P.CGST_Perc(P1, 1))
        Assert.Equal("12 %", P.GST_Perc(P1, 1))
        Assert.Equal({"540.00", "480.00"}, {P.CGST_Amount(P1, 1), P.CGST_Amount(P1, 2)})
        Assert.Equal({"9,000.00", "8,000.00"}, {P.Amount(P1, 1), P.Amount(P1, 2)})
        ' Running totals up to the line.
        Assert.Equal({"9,000.00", "17,000.00"}, {P.Amount_Before_GST_Tax_Sub_Total(P1, 1), P.Amount_Before_GST_Tax_Sub_Total(P1, 2)})
        Assert.Equal("Trouser", P.Item_Name_Second(V("S/1"), 1))
        ' The line amounts print above zero on a sale as on a purchase: S/1's 5 x 600 and 2 x 1000,
        ' P/1's 20 x 450; before markup the amount and the price, 3000 + 600 and 9000 + 450.
        Dim S1 As Long = V("S/1")
        Assert.Equal({"3,000.00", "2,000.00", "9,000.00"}, {P.Item_Amount_First(S1, 1), P.Item_Amount_Second(S1, 1), P.Item_Amount_First(P1, 1)})
        Assert.Equal({"3,600.00", "9,450.00"}, {P.Amount_Before_Markup(S1, 1), P.Amount_Before_Markup(P1, 1)})
        ' By master code.
        Dim Shirt As Long = Co.Code("Shirt")
        Assert.Equal("Shirt", P.Item_Name_Master(Shirt))
        Assert.Equal("6205", P.Item_HSN_Code_Master(Shirt))
        Assert.Equal("Pcs", P.Item_Main_Unit_Master(Shirt))
        Assert.Equal("Box", P.Item_Alt_Unit_Master(Shirt))
    End Sub

    <Fact>
    Public Sub SerialNumbersOfALine()
        ' Nothing in the program writes VchItemSerialNumer: two serials of S/1's Shirt line.
        Dim S1 As Long = V("S/1")
        For Each Sn As Object() In {New Object() {1, "SN-001", 650}, New Object() {2, "SN-002", 700}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemSerialNumer (VchCode, VchType, VchItemSN, ItemCode, GridSN, SerialNo, MRP) VALUES (" &
                S1 & ", 9, 1, " & Co.Code("Shirt") & ", " & Sn(0) & ", '" & Sn(1) & "', " & Sn(2) & ")")
        Next
        Assert.Equal("SN-001", P.Single_Serial_Number(S1, 1))
        Assert.Equal(" SN-001, SN-002,", P.Serial_Number_Continuous(S1, 1))
        Assert.Equal("", P.Serial_Number_Continuous(S1, 2))
    End Sub

    <Fact>
    Public Sub TotalsAndTaxSummary()
        Dim S1 As Long = V("S/1")
        Assert.Equal("5,000.00", P.Amount_Before_Tax_Total(S1, 1))
        Assert.Equal("300.00", P.CGST_Grand_Total(S1, 1))
        Assert.Equal("300.00", P.SGST_Grand_Total(S1, 1))
        Assert.Equal("600.00", P.GST_Grand_Total(S1, 1))
        Assert.Equal("5,000.00", P.Amount_Sub_Total(S1, 1))
        Assert.Equal("5,700.00", P.Amount_Grand_Total(S1, 1))
        Assert.Equal("2.00", P.Total_No_of_Items(S1, 1))
        Assert.Equal("30.00", P.Quantity_Grand_Total(V("P/1"), 1))
        ' Line 1 of the summary in the local layout (1) and the interstate layout (2), read from
        ' GSTSummary as saved (a purchase above zero; a sale's below, as the GST reports read it).
        Dim P1 As Long = V("P/1")
        Assert.Equal("{TEXT,12.00%,9,L}{TEXT,17,000.00,10,R}{TEXT,1,020.00,10,R}{TEXT,1,020.00,10,R}{TEXT,2,040.00,10,R}", P.Tax_Summary_Line1(P1, 1))
        Assert.Equal("{TEXT,12.00%,9,L}{TEXT,17,000.00,10,R}{TEXT,0.00,10,R}{TEXT,2,040.00,10,R}", P.Tax_Summary_Line1(P1, 2))
        Assert.Equal("{BOLD_ON}{TEXT,Total,9,L}{TEXT,17,000.00,10,R}{TEXT,1,020.00,10,R}{TEXT,1,020.00,10,R}{TEXT,2,040.00,10,R}{BOLD_OFF}{HLINE2,10,50}", P.Tax_Summary_Total(P1, 1))
        ' The summary by HSN code turns a sale's sign: S/1's 5000 at 12%, 300 CGST and 300 SGST.
        Assert.Contains("{TEXT,6205,12,L}{TEXT,12%,9,L}{TEXT,5,000.00,12,R}{TEXT,300.00,12,R}{TEXT,300.00,12,R}{TEXT,600.00,12,R}", P.Tax_Summary_With_HSN(V("S/1"), 1))
    End Sub

    <Fact>
    Public Sub BillByBillColumnsAndTheHSNTotal()
        ' The reference columns follow the print settings of a receipt, payment, journal, note or
        ' contra (nothing in the program writes them): a receipt's with Ref No and Amount on prints
        ' R/1's bill S/1, 4000 Cr. A sale and a purchase have none, so they print nothing.
        DatabaseHandles.Connection2.Execute("INSERT INTO StandardPrintSetting (Code, [Type], B60, B62) VALUES (1355, 1, 1, 1)")
        Assert.Equal("Ref No.".PadRight(20) & "Amount".PadLeft(20) & "  ", P.Bill_By_Bill_ReferanceNo_ContinuousHeader(V("R/1"), 1))
        Assert.Equal("S/1".PadRight(20) & "4,000.00 Cr".PadLeft(20) & "  ", P.Bill_By_Bill_ReferanceNo_Continuous(V("R/1"), 1, 2))
        For Each Vch As Long In {V("S/1"), V("P/1")}
            Assert.Equal("", P.Bill_By_Bill_ReferanceNo_ContinuousHeader(Vch, 1))
            Assert.Equal("", P.Bill_By_Bill_ReferanceNo_Continuous(Vch, 1))
        Next
        ' The HSN summary's total leaves the rate column blank: P/1's 17000, 1020 CGST and SGST, 2040 tax.
        Assert.Equal("{BOLD_ON}{TEXT,Total,15,L}{TEXT,,9,L}{TEXT,17,000.00,10,R}{TEXT,1,020.00,10,R}{TEXT,1,020.00,10,R}{TEXT,2,040.00,10,R}{BOLD_OFF}{HLINE2,10,65}", P.Tax_Summary_Total_With_HSN(V("P/1"), 1))
    End Sub

    <Fact>
    Public Sub TheHSNSummaryLinePrintsTheCodeAsStored()
        ' P/1's HSN 6205 at 12%: 17000, 1020 CGST and as much SGST, 2040 tax.
        Assert.Equal("{TEXT,6205,15,L}{TEXT,12.00%,9,R}{TEXT,17,000.00,10,R}{TEXT,1,020.00,10,R}{TEXT,1,020.00,10,R}{TEXT,2,040.00,10,R}",
            P.Tax_Summary_With_HSN_Line1(V("P/1"), 1, "6205"))
    End Sub

    <Fact>
    Public Sub BillSundries()
        Dim S1 As Long = V("S/1")
        Assert.Equal("Packing Charges", P.Bill_Sundry1_Name(S1, 1))
        Assert.Equal("Packing", P.Bill_Sundry1_Print_Name(S1, 1))
        Assert.Equal("100.00", P.Bill_Sundry1_Amount(S1, 1))
        Assert.Equal("ADD", P.Bill_Sundry1_Type_Add_Less(S1, 1))
        Assert.Equal("Total", P.BS_SubTotal_Heading(S1, 1))
        ' The sub-total the first sundry is worked on: the items' amounts.
        Assert.Equal("5,000.00", P.Bill_Sundry1_Subtotal(S1, 1))
        Assert.Equal("", P.Bill_Sundry2_Name(S1, 1))
    End Sub

    <Fact>
    Public Sub AmountsInWordsInTheCompanysCurrency()
        ' S/2: 1000.50 + 1000 before tax, 60.03 + 60 CGST and as much SGST: 2240.56 in all.
        Dim S2 As Long = V("S/2"), P2 As Long = V("P/2"), R2 As Long = V("R/2")
        Assert.Equal("2,240.56", P.Amount_Grand_Total(S2, 1))
        ' The fraction's words are not trimmed as the whole's are, hence the double spaces.
        Dim Words As String = "Rupees Two Thousand Two Hundred Forty  and Paise  Fifty Six Only"
        Assert.Equal(Words, P.Amount_In_Words(S2, 1))
        Assert.Equal(Words.Substring(0, 20), P.Amount_In_Words_Line1(S2, 1, 20))
        Assert.Equal(Words.Substring(20), P.Amount_In_Words_Line2(S2, 1, 20))
        ' The sale's CGST and SGST, 120.03 each, kept below zero in GSTSummary, are worded without the sign.
        Assert.Equal({"Rupees One Hundred Twenty and Paise  Three Only", "Rupees One Hundred Twenty and Paise  Three Only"}, {P.CGST_In_Words(S2, 1), P.SGST_In_Words(S2, 1)})
        ' P/2: 900 and 54 each of CGST and SGST, 1008 in all.
        Assert.Equal({"Rupees One Thousand  Eight Only", "Rupees Fifty Four Only"}, {P.Amount_In_Words(P2, 1), P.CGST_In_Words(P2, 1)})
        ' R/2: 1500.75 received; the cheque's words name the fraction alone.
        Assert.Equal("Rupees One Thousand Five Hundred  and Paise  Seventy Five Only", P.Amount_In_Words_Acc_Vch(R2, 1))
        Assert.Equal(" One Thousand Five Hundred  and Paise  Seventy Five Only", P.Cheque_Amount_in_Words(R2, 1))
    End Sub

    <Fact>
    Public Sub PageAndCopyNumbers()
        Dim Info As New CompanyInfo
        Info.CurrentPrintPageNumber("2")
        Info.PrintTotalPagestoPrint("3")
        Dim S1 As Long = V("S/1")
        Assert.Equal({"2", "1", "3", "3"}, {P.Page_No(S1, 1), P.Previous_Page_No(S1, 1), P.Next_Page_No(S1, 1), P.Total_Page_Nos(S1, 1)})
    End Sub

    <Fact>
    Public Sub AVoucherCodeThatDoesNotExistPrintsBlanks()
        Const None As Long = 999999
        Assert.Equal("", P.Voucher_Number(None, 1))
        Assert.Equal("", P.Voucher_Date(None, 1))
        Assert.Equal("", P.Party_Name(None, 1))
        Assert.Equal("", P.Item_Name(None, 1))
        Assert.Equal("", P.Amount_Grand_Total(None, 1))
        Assert.Equal("", P.Tax_Summary_Line1(None, 1))
        Assert.Equal("", P.Amount_In_Words(None, 1))
        Assert.Equal("", P.Amount_In_Words_Acc_Vch(None, 1))
        Assert.Equal("", P.CGST_In_Words(None, 1))
        ' Some answer with a single space.
        Assert.Equal(" ", P.Voucher_Type(None, 1))
        Assert.Equal(" ", P.Item_Current_Stock(None, 1))
    End Sub

    <Fact>
    Public Sub AnOrdersTaxTotalsAndAnAccountLinesOwnTaxDetails()
        ' SO/1's GST summary is kept with other vouchers': 17000 before tax at 12%, 1020 CGST and as much SGST.
        Dim SO1 As Long = V("SO/1")
        Assert.Equal({"17,000.00", "17,000.00", "2,040.00", "1,020.00", "1,020.00"},
                     {P.Taxable_Value_Invoice(SO1, 1), P.Taxable_Value_WO_ZeroTax(SO1, 1), P.GST_Value_Invoice(SO1, 1), P.CGST_Value_Invoice(SO1, 1), P.SGST_Value_Invoice(SO1, 1)})
        Assert.Equal("{BOLD_ON}{TEXT,Total,9,L}{TEXT,17,000.00,10,R}{TEXT,1,020.00,10,R}{TEXT,1,020.00,10,R}{TEXT,2,040.00,10,R}{BOLD_OFF}{HLINE2,10,50}", P.Tax_Summary_Total(SO1, 1))
        ' R/1's second line is Ram Traders, its header Cash: Ram Traders' GSTIN and payee category 0.
        Dim R1 As Long = V("R/1")
        Assert.Equal({"", "07AAACR1234A1Z5"}, {P.Account_GSTNo(R1, 1), P.Account_GSTNo(R1, 2)})
        Assert.Equal("Domestic Company", P.Account_Payee_Catogery(R1, 2))
    End Sub

    <Fact>
    Public Sub AVoucherSavedBeforeTheCompanysCurrencyPrintsItsAmountsInWordsWithoutOne()
        ' S/1 and R/1 were saved before the currency Rs. was made, so they carry currency code 0:
        ' S/1's 5700 with 600 GST (300 CGST), its party's 7200 Dr, R/1's cash line of 4000 and
        ' Ram Traders' 2528 Dr on R/1's date are worded with no name.
        Dim S1 As Long = V("S/1"), R1 As Long = V("R/1")
        Assert.Equal({" Six Hundred Only", " Three Hundred Only", " Five Thousand Seven Hundred Only", " Seven Thousand Two Hundred Only"},
                     {P.GST_In_Words(S1, 1), P.CGST_In_Words(S1, 1), P.Amount_In_Words(S1, 1), P.Party_Balance_In_Words(S1, 1)})
        Assert.Equal({" Four Thousand Only", " Two Thousand Five Hundred Twenty Eight Only"}, {P.Cheque_Amount_in_Words(R1, 1), P.Account_Balance_In_Words(R1, 2)})
    End Sub

    <Fact>
    Public Sub TaxSummaryLinesPastTheVouchersLastRatePrintNothing()
        ' P/1 has the one rate 12%, which line 1 prints; lines 2 to 7 have no rate to print.
        Dim P1 As Long = V("P/1")
        Assert.Equal({"", "", "", ""}, {P.Tax_Summary_Line2(P1, 1), P.Tax_Summary_Line5(P1, 1), P.Tax_Summary_Line7(P1, 1), P.Tax_Summary_With_HSN_Line5(P1, 1, "6205")})
    End Sub

    <Fact>
    Public Sub DiscountAndMarkupTotalsOfAVoucherWithOneLevel()
        ' Nothing in the program writes DiscountMarkup: S/2's first line with a level 1 discount of
        ' 50 and markup of 20, the other levels left empty.
        Dim S2 As Long = V("S/2")
        DatabaseHandles.Connection2.Execute("INSERT INTO DiscountMarkup (vchcode, ItemSrno, DiscountAmount1, MarkupAmount1) VALUES (" & S2 & ", 1, 50, 20)")
        Assert.Equal({"50.00", "50.00", "20.00", "20.00"}, {P.Discount_Amt_Grand_Total(S2, 1), P.Multiple_Disc_Amt_Grand_Total(S2, 1), P.Multiple_Markup_Amt_Grand_Total(S2, 1), P.Markup_Grand_Total(S2, 1)})
    End Sub

    <Fact>
    Public Sub TheUnitTotalsOfLinesThatNameNoAlternateOrSubUnitPrintABlank()
        ' S/1's lines name only their main unit, Pcs.
        Dim S1 As Long = V("S/1")
        Assert.Equal({" ", " ", " ", " "}, {P.Unit_Total_Alt(S1, 2), P.Alt_Unit_Total(S1, 2), P.Sub_Unit_Total(S1, 2), P.Unit_Total_Sub(S1, 2)})
    End Sub

    <Fact>
    Public Sub AnItemsMinimumPriceInEachUnit()
        ' Nothing in the program writes an item's minimum prices: Shirt's 550 a Pcs, 5000 a Box and 25000 a sub unit.
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V28 = 550, V29 = 5000, V30 = 25000 WHERE Code = " & Co.Code("Shirt"))
        Dim S1 As Long = V("S/1")
        Assert.Equal({"550.00", "5,000.00", "25,000.00"}, {P.Item_Min_Price_Main_Unit(S1, 1), P.Item_Min_Price_Alt_Unit(S1, 1), P.Item_Min_Price_Sub_Unit(S1, 1)})
    End Sub

    <Fact>
    Public Sub APackedItemsSubUnit()
        ' The packing screen outside this project writes packed rows: packing list 901's line 1
        ' holds as its fourth packed item 2 Shirts, counted as 1 Box in the sub unit.
        DatabaseHandles.Connection2.Execute("INSERT INTO Tran2 (vchcode, VchType, Dated, VchNo, TranType, SrNo, Mastercode1, V1, V4, V8, V10, V153) VALUES (901, 35, #15-Jun-2024#, 'PL/9', 8, 4, " &
            Co.Code("Shirt") & ", 2, " & Co.Code("Pcs") & ", 1, " & Co.Code("Box") & ", 1)")
        Assert.Equal({"Shirt", "Pcs", "Box"}, {P.Packed_ItemName_4(901, 1), P.Packed_MainUnit_4(901, 1), P.Packed_SubUnit_4(901, 1)})
    End Sub
End Class

''' <summary>
''' VoucherFixture's masters plus an account Mehta Bros banking at the Karol Bagh branch, its
''' receipt R/9 of 1000 in cash, and a sale S/9 to it (Shirt 10 x 500) whose Packing Charges are
''' worked as 2% (basis 3) on the items.
''' </summary>
Public Class PercentSundryCompany
    Public ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New()
        Co = VoucherFixture.NewCompanyWithVoucherMasters()
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Mehta Bros" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.BranchName = "Karol Bagh"
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Mehta As Long = Co.Config.AfterSaveMasterCode
        Co.Code("R/9") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/9", VoucherFixture.JunDate, {New Object() {Co.Code("Cash"), -1000.0}, New Object() {Mehta, 1000.0}}, Nothing)
        Dim S9 As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/9", VoucherFixture.JunDate, Mehta, Co.Code("GST Sale"),
            {New Object() {Co.Code("Shirt"), 10.0, 500.0}}, {New Object() {Co.Code("Packing Charges"), 100.0}})
        S9.GridBSInfo(0).Percentage = 2 : S9.GridBSInfo(0).Calculate = "3"
        Co.Code("S/9") = New InventryVoucherUDT().SaveInvVoucher(S9, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
    End Sub
End Class

Public Class PercentSundryPrintTests
    Implements IClassFixture(Of PercentSundryCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly P As New PrintFuntions

    Public Sub New(ByVal Company As PercentSundryCompany)
        Co = Company.Co
    End Sub

    <Fact>
    Public Sub APercentSundryPrintsWhatItIsWorkedOnAndAnAccountLineItsBankBranch()
        ' S/9's Packing Charges, 2% of the items' 5000; R/9's second line, Mehta Bros.
        Assert.Equal("5,000.00", P.BS_CalculatedOn(Co.Code("S/9"), 1))
        Assert.Equal("Karol Bagh", P.Account_Bank_Branch(Co.Code("R/9"), 2))
    End Sub
End Class
