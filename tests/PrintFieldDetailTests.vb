Imports GALRAZO

''' <summary>
''' The print field functions of PrintFuntions' later pieces (Param_Continuous_Row_Wise on), called as a voucher's print layout calls
''' them (voucher code, line), on PrintedVoucherCompany's vouchers. Figures follow from VoucherFixture.
''' </summary>
Public Class PrintFieldDetailTests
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
    Public Sub FirstAccountsAndTitleOfAVoucher()
        Dim S1 As Long = V("S/1"), P1 As Long = V("P/1"), R1 As Long = V("R/1")
        Assert.Equal({"Ram Traders", "RT", "Sales"}, {P.DR_Account_Name_First(S1, 1), P.DR_Account_Alias_First(S1, 1), P.CR_Account_Name_First(S1, 1)})
        Assert.Equal({"Purchase", "Shyam and Sons"}, {P.DR_Account_Name_First(P1, 1), P.CR_Account_PrintName_First(P1, 1)})
        Assert.Equal({"Cash", "Ram Traders"}, {P.DR_Account_PrintName_First(R1, 1), P.CR_Account_Name_First(R1, 1)})
        Assert.Equal({"SUPPLY OUTWARD", "SUPPLY INWARD", "RECEIPT ADVICE", "Sale Order", "STOCK JOURNAL"},
                     {P.TAX_INVOICE(S1, 1), P.TAX_INVOICE(P1, 1), P.TAX_INVOICE(R1, 1), P.TAX_INVOICE(V("SO/1"), 1), P.TAX_INVOICE(V("SJ/1"), 1)})
        Assert.Equal("N", P.Reverse_Charges(S1, 1))
    End Sub

    <Fact>
    Public Sub ItemLinesAsEnteredInTheVoucher()
        Dim S1 As Long = V("S/1"), SJ1 As Long = V("SJ/1"), ST1 As Long = V("ST/1")
        Assert.Equal({"Pcs", "5.00", "600.00"}, {P.Unit_As_Per_Vch(S1, 1), P.Qty_As_Per_Vch(S1, 1), P.Price_As_Per_Vch(S1, 1)})
        Assert.Equal({"2.00", "1,000.00"}, {P.Qty_As_Per_Vch(S1, 2), P.Price_As_Per_Vch(S1, 2)})
        Assert.Equal({"7.00", "Pcs", "2"}, {P.Quantity_Total_As_Per_Vch(S1, 1), P.Unit_Total_As_Per_Vch(S1, 1), P.Item_Count(S1, 1)})
        ' The sale's items: 3000 + 2000.
        Assert.Equal({"7.00", "5,000.00"}, {P.Generated_Total_Main_Qty(S1, 1), P.Generated_Total_Amount(S1, 1)})
        ' The stock journal makes 1 Shirt out of 2 Trousers (1600); the transfer moves 4 + 2 (1800 + 1600).
        Assert.Equal({"1.00", "2.00", "1,600.00"}, {P.Generated_Total_Main_Qty(SJ1, 1), P.Consumed_Total_Main_Qty(SJ1, 1), P.Consumed_Total_Amount(SJ1, 1)})
        Assert.Equal({"6.00", "3,400.00"}, {P.Consumed_Total_Main_Qty(ST1, 1), P.Consumed_Total_Amount(ST1, 1)})
    End Sub

    <Fact>
    Public Sub StockOfTheLinesItemByLocation()
        ' Shirt in Main Store: 20 - 5 + 1 - 2 + 3 - 4 + 1 - 3 (S/2) + 2 (P/2), and 4 moved to Shop;
        ' the opening stock, kept in no material centre, is in neither.
        Dim S1 As Long = V("S/1")
        Assert.Equal("{TEXT,Main Store : 13.00<NewRow>Shop : 4.00<NewRow>,0,}", P.Item_Stock_Location_Wise_Main_Unit(S1, 1))
        ' Trouser: 10 - 2 - 1 - 1 + 3 - 2 - 2 - 1 in Main Store, 2 in Shop.
        Assert.Equal("{TEXT,Main Store : 4.00<NewRow>Shop : 2.00<NewRow>,0,}", P.Item_Stock_Location_Wise_Main_Unit(S1, 2))
        Assert.Equal("{TEXT,Main Store :  : 4.00<NewRow>,0,}", P.Item_Stock_BIN_Wise_Main_Unit_Current_Location(S1, 2))
    End Sub

    <Fact>
    Public Sub BillsTheReceiptSettles()
        ' R/1's line 2 (Ram Traders) settles 4000 of S/1's 5700 bill.
        Dim R1 As Long = V("R/1")
        Assert.Equal("{TEXT,Adj. Ref.<NewRow>,0,}", P.BBB_Method_Continuous(R1, 2))
        Assert.Equal("{TEXT,S/1<NewRow>,0,}", P.BBB_Ref_No_Continuous(R1, 2))
        Assert.Equal("{TEXT,16-06-2024<NewRow>,0,}", P.BBB_Ref_Date_Continuous(R1, 2))
        Assert.Equal("{TEXT,21-06-2024<NewRow>,0,}", P.BBB_Ref_Adjustment_Date_Continuous(R1, 2))
        Assert.Equal("{TEXT,4,000.00Cr.<NewRow>,0,}", P.BBB_Ref_Amount_Continuous(R1, 2))
        Assert.Equal("{TEXT,4,000.00<NewRow>,0,}", P.BBB_Ref_Original_Amount_Continuous(R1, 2))
        Assert.Equal("{TEXT,1,700.00Dr.<NewRow>,0,}", P.BBB_Ref_Pending_Amount_Continuous(R1, 2))
        ' The cash line has no bills.
        Assert.Equal("", P.BBB_Ref_No_Continuous(R1, 1))
    End Sub

    <Fact>
    Public Sub NamesInTheSecondLanguage()
        ' Nothing in the program writes MasterSecondLang: T1 name, T2 alias, T3 print name, T4 address.
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterSecondLang (Mastercode, MasterType, T1, T2, T3, T4) VALUES (" & Co.Code("Ram Traders") & ", 2, 'Ram Vyapari', 'RV', 'Shri Ram Vyapari', 'Mukhya Marg 12')")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterSecondLang (Mastercode, MasterType, T1, T2, T3) VALUES (" & Co.Code("Shirt") & ", 6, 'Kameez', 'KM', 'Sooti Kameez')")
        Dim S1 As Long = V("S/1")
        Assert.Equal({"Ram Vyapari", "RV", "Shri Ram Vyapari", "Mukhya Marg 12"}, {P.Party_Name_AL(S1, 1), P.Party_Alias_AL(S1, 1), P.Party_Print_Name_AL(S1, 1), P.Party_Add_Line1_AL(S1, 1)})
        Assert.Equal({"Kameez", "KM", "Sooti Kameez"}, {P.Item_Name_AL(S1, 1), P.Item_Alias_AL(S1, 1), P.Item_Print_Name_AL(S1, 1)})
        ' An item without a second-language name prints its own name.
        Assert.Equal("Trouser", P.Item_Name_AL(S1, 2))
    End Sub

    <Fact>
    Public Sub TermsOfTheVoucher()
        ' Nothing in the program writes VchNotesTerms.
        Dim S1 As Long = V("S/1")
        DatabaseHandles.Connection2.Execute("INSERT INTO VchNotesTerms (vchcode, SrNo, Mastercode, NotesTerms) VALUES (" & S1 & ", 1, " & Co.Code("Ram Traders") & ", 'Goods once sold are not taken back')")
        DatabaseHandles.Connection2.Execute("INSERT INTO VchNotesTerms (vchcode, SrNo, Mastercode, NotesTerms) VALUES (" & S1 & ", 2, 0, 'Interest at 18%')")
        Assert.Equal({"Goods once sold are not taken back", "Interest at 18%", ""}, {P.Voucher_Terms_1(S1, 1), P.Voucher_Terms_2(S1, 1), P.Voucher_Terms_3(S1, 1)})
        ' With its heading (the master's name), wrapped at the field's width.
        P.CharSize = 20 : P.CharAlign = "L"
        Assert.Equal("{FONT_ON,Tahoma,10}{BOLD_ON}{Text,Ram Traders,20,L}{BOLD_OFF}" & vbCrLf &
                     "{FONT_ON,Tahoma,10}{Text,Goods once sold are ,20,L}" & vbCrLf & "{FONT_ON,Tahoma,10}{Text,not taken back,20,L}" & vbCrLf,
                     P.Voucher_Add_Terms_1(S1, 1))
    End Sub

    <Fact>
    Public Sub BatchesOfALine()
        ' Nothing in a voucher's save writes BatchDetails: two batches of S/1's Shirt line.
        Dim S1 As Long = V("S/1")
        For Each B As Object() In {New Object() {1, "B-101", 3, 700, "2025-12-31", "2024-01-10", "first lot"}, New Object() {2, "B-102", 2, 720, "2026-03-31", "2024-02-20", "second lot"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, ExpDated, MfgDated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty, MainPrice, MRP, SalePrice1, Narration, Desc1) VALUES (" &
                S1 & ", 9, 'S/1', '2024-06-16', '" & B(4) & "', '" & B(5) & "', '" & B(1) & "', " & Co.Code("Shirt") & ", " & Co.Code("Main Store") & ", 1, " & B(0) & ", " & B(2) & ", 600, " & B(3) & ", 650, '" & B(6) & "', 'cotton')")
        Next
        P.CharSize = 20 : P.CharAlign = "L"
        Assert.Equal({"B-101", "3.00", "700.00", "650.00", "first lot", "cotton"}, {P.Batch_No(S1, 1), P.Batch_Main_Qty(S1, 1), P.Batch_MRP(S1, 1), P.Batch_SalesPrice1(S1, 1), P.Batch_Narration(S1, 1), P.Batch_Description1(S1, 1)})
        Assert.Equal({"31-12-2025", "Jan-2024"}, {P.Batch_Expiry_Date(S1, 1), P.Batch_Mfg_Month_Year(S1, 1)})
        Assert.Equal("{TEXT,B-101<NewRow>B-102<NewRow>,20,L}", P.Batch_No_MultiRow(S1, 1))
        Assert.Equal("{TEXT,3.00<NewRow>2.00<NewRow>,20,L}", P.Batch_Qty_MultiRow(S1, 1))
        Assert.Equal("{SET_LEFT,*}{TEXT,B-101 , 3.00,80,L}" & vbCrLf & "{SET_LEFT,*}{TEXT,B-102 , 2.00,80,L}" & vbCrLf, P.Batch_No_Continuous(S1, 1))
        ' The Trouser line has no batch.
        Assert.Equal({"", ""}, {P.Batch_No(S1, 2), P.Batch_No_MultiRow(S1, 2)})
    End Sub

    <Fact>
    Public Sub BatchDatesOfEachLine()
        ' Nothing in a voucher's save writes BatchDetails: one batch on each of P/1's two lines,
        ' each with its own dates.
        Dim P1 As Long = V("P/1")
        For Each B As Object() In {New Object() {1, Co.Code("Shirt"), "2025-12-31", "2024-01-10"}, New Object() {2, Co.Code("Trouser"), "2026-03-31", "2024-02-20"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO BatchDetails (Vchcode, Vchtype, VchNo, Dated, ExpDated, MfgDated, BatchNo, MasterCode1, MasterCode2, ItemSrno, Srno, MainQty) VALUES (" &
                P1 & ", " & PURCHASE & ", 'P/1', '2024-06-16', '" & B(2) & "', '" & B(3) & "', 'PB-" & B(0) & "', " & Co.Code("Main Store") & ", " & B(1) & ", " & B(0) & ", 1, 10)")
        Next
        Assert.Equal({"31-12-2025", "10-01-2024", "31-03-2026", "20-02-2024"}, {P.Batch_Expiry_Date(P1, 1), P.Batch_Mfg_Date(P1, 1), P.Batch_Expiry_Date(P1, 2), P.Batch_Mfg_Date(P1, 2)})
    End Sub

    <Fact>
    Public Sub ParametersOfALine()
        ' S/1's parameter lines (ItemParameterDetails; R/1 has settled its bill, so S/1 is not saved
        ' again): its 5 Shirts as 3 Red M and 2 Blue L, going out (negative quantity) as a sale keeps them.
        Dim S1 As Long = V("S/1")
        For Each R As Object() In {New Object() {1, -3, 700, 1800, "L-1", "BC-1", "Red", "M"}, New Object() {2, -2, 720, 1200, "L-2", "BC-2", "Blue", "L"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO ItemParameterDetails (Vchcode, Vchtype, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrno, Srno, MainQty, MainPrice, MRP, V3, LotNo, BCN, Para1, Para2) VALUES (" &
                S1 & ", 9, 'S/1', '2024-06-16', '2024-06-16', " & Co.Code("Shirt") & ", " & Co.Code("Main Store") & ", 1, " & R(0) & ", " & R(1) & ", 600, " & R(2) & ", " & R(3) & ", '" & R(4) & "', '" & R(5) & "', '" & R(6) & "', '" & R(7) & "')")
        Next
        P.CharSize = 20 : P.CharAlign = "L"
        Assert.Equal({"Red", "M", "Blue", "L"}, {P.Param1_Value(S1, 1), P.Param2_Value(S1, 1), P.Param1_Value(S1, 1, 2), P.Param2_Value(S1, 1, 2)})
        Assert.Equal({"3.00", "2.00", "1,800.00", "BC-1", "L-2"}, {P.Param_Qty_Main(S1, 1), P.Param_Qty_Main(S1, 1, 2), P.Param_Amount(S1, 1), P.UBC_No(S1, 1), P.Param_LotNo(S1, 1, 2)})
        Assert.Equal("{TEXT,3.00<NewRow>2.00<NewRow>,20,L}", P.Param_Qty_Main_Continue(S1, 1))
        Assert.Equal("{TEXT,5.00<NewRow>,20,L}", P.Param_Qty_Main_Total(S1, 1))
        Assert.Equal("{TEXT,3,000.00<NewRow>,20,L}", P.Param_Amount_Total(S1, 1))
        ' 3 x 700 + 2 x 720.
        Assert.Equal("3,540.00", P.Param_MRP_GrandTotal(S1, 1))
        Assert.Equal("{SET_LEFT,*}{TEXT,Red , 3.00,80,L}" & vbCrLf & "{SET_LEFT,*}{TEXT,Blue , 2.00,80,L}" & vbCrLf, P.Param_Continuous_2(S1, 1))
        Assert.Equal({"", "{TEXT,0.00<NewRow>,20,L}"}, {P.Param1_Value(S1, 2), P.Param_Qty_Main_Total(S1, 2)})
    End Sub

    <Fact>
    Public Sub SerialNumbersAndBundleItemsOfALine()
        ' Nothing in a voucher's save writes ItemSerialNumer or MasterBundle.
        Dim S1 As Long = V("S/1"), Shirt As Long = Co.Code("Shirt")
        For Each Sn As Object() In {New Object() {1, "SN-001", "d2a"}, New Object() {2, "SN-002", "d2b"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO ItemSerialNumer (VchCode, VchType, VchNo, VchItemSN, Dated, ItemCode, GridSN, SerialNo, Des2) VALUES (" &
                S1 & ", 9, 'S/1', 1, '2024-06-16', " & Shirt & ", " & Sn(0) & ", '" & Sn(1) & "', '" & Sn(2) & "')")
        Next
        Assert.Equal({"d2a", "d2b", "16-06-2024"}, {P.Serial_No_Description2(S1, 1), P.Serial_No_Description2(S1, 1, 2), P.Serial_No_In_Date(S1, 1)})
        ' The Shirt line sold as a bundle of 2 Trousers at 500 and 1 Shirt at 300.
        For Each B As Object() In {New Object() {1, Co.Code("Trouser"), 2, 500, "LU-1"}, New Object() {2, Shirt, 1, 300, "LU-2"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO MasterBundle (VchCode, VchType, VchNo, VchItemSrno, GridSN, Dated, ItemCode, SrNo, GridItemCode, MainQty, MainUnit, MainPrice, ListPriceMU, LotUID) VALUES (" &
                S1 & ", 9, 'S/1', 1, 1, '2024-06-16', " & Shirt & ", " & B(0) & ", " & B(1) & ", " & B(2) & ", " & Co.Code("Pcs") & ", " & B(3) & ", " & B(3) & ", '" & B(4) & "')")
        Next
        Assert.Equal({"Trouser", "Shirt", "2.00", "Pcs", "LU-2"}, {P.Bundle_ItemName(S1, 1), P.Bundle_ItemName2(S1, 1), P.Bundle_MainQty1(S1, 1), P.Bundle_MainUnit(S1, 1), P.Bundle_LotUID2(S1, 1)})
        Assert.Equal("Trouser   2 Pcs 500.00, Shirt   1 Pcs 300.00", P.Bundle_ItemQty_Amt_Continous(S1, 1))
        Assert.Equal({"", ""}, {P.Serial_No_Description2(S1, 2), P.Bundle_ItemName(S1, 2)})
    End Sub

    <Fact>
    Public Sub OrderReferencesOfALineAndLoyaltyPoints()
        ' SO/1 and S/1 are saved under no rec type, so their saves raise and adjust no reference, and
        ' nothing writes VchPoints: SO/1's Shirt line opens reference ORD-7 (due 30-Jun) and S/1's
        ' Shirt line takes 5 of it; S/1 earns 57 points.
        Dim S1 As Long = V("S/1"), SO1 As Long = V("SO/1")
        For Each R As Object() In {New Object() {1, SO1, "SO/1", 12, "2024-06-20", 20}, New Object() {2, S1, "S/1", 9, "2024-06-16", -5}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, ItemSrNo, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, SrNo, Dated, DueDate, RefNo, MainQty) VALUES (77, 1, 1, " &
                R(0) & ", " & R(1) & ", '" & R(2) & "', " & R(3) & ", " & Co.Code("Ram Traders") & ", " & Co.Code("Shirt") & ", 1, '" & R(4) & "', '2024-06-30', 'ORD-7', " & R(5) & ")")
        Next
        Assert.Equal({"ORD-7 ; ", "ORD-7, 30-06-2024 ; ", "ORD-7, Shirt ; "}, {P.RefNo(SO1, 1), P.RefNo_DueDate(SO1, 1), P.RefNo_Item(SO1, 1)})
        Assert.Equal({"ORD-7", "ORD-7, Shirt ; ", "ORD-7"}, {P.RefNo_Adj(S1, 1), P.RefNo_Adj_Item(S1, 1), P.Sale_Order_Item_RefNo(S1, 1)})
        Assert.Equal({"SO/1", "20-06-2024"}, {P.Ref_No_Adjust(S1, 1), P.Ref_Date_Adjust(S1, 1)})
        Assert.Equal({"", ""}, {P.RefNo_Adj(S1, 2), P.RefNo(S1, 1)})
        DatabaseHandles.Connection2.Execute("INSERT INTO VchPoints (VchCode, VchType, Dated, RefNo, Method, MasterCode1, Points, PerPts, PointsVal) VALUES (" & S1 & ", 9, '2024-06-16', 'S/1', 1, " & Co.Code("Ram Traders") & ", 57, 1, 57)")
        Assert.Equal({"57.00", "57.00", "0.00"}, {P.CLP_Point_Earned(S1, 1), P.CLP_Point_Earned_Amt(S1, 1), P.CLP_Point_Redeemed(S1, 1)})
    End Sub

    <Fact>
    Public Sub PartyByMasterCodeAndItsSalesmanOnEachLine()
        ' A party whose master names salesman Mohan at 2.5%, and an order SO/2 to it.
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Verma Retail" : Acc.AliasName = "VR" : Acc.PrintName = "Verma Retail Co." : Acc.UnderGrp = Co.Code("Local Debtors")
        Acc.Add1 = "9 Lake Road" : Acc.City = Co.Code("Delhi") : Acc.GSTIN = "07AAACV1234C1Z9" : Acc.MaxCrLmt = 50000 : Acc.CreditDaySale = 30
        Acc.udtSalemanDetails.SalesmanName1 = Co.Code("Mohan") : Acc.udtSalemanDetails.Commission1 = 2.5
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Verma As Long = Co.Config.AfterSaveMasterCode
        Assert.Equal({"Verma Retail", "Verma Retail Co.", "VR", "Local Debtors", "9 Lake Road", "Delhi", "07AAACV1234C1Z9"},
                     {P.PR_Party_Name(Verma, 1), P.PR_Party_Print_Name(Verma, 1), P.PR_Party_Alias(Verma, 1), P.PR_Party_Group(Verma, 1), P.PR_Party_Address_Line_1(Verma, 1), P.PR_Party_City(Verma, 1), P.PR_Party_GSTIN_No(Verma, 1)})
        Assert.Equal({"50000", "30"}, {P.PR_Party_Credit_Limit(Verma, 1), P.PR_Party_Credit_Days(Verma, 1)})
        Assert.Equal("", P.PR_Party_Name(999999, 1))

        Dim SO2 As Long = VoucherFixture.SaveInv(Co, SALE_ORDER, "SO/2", VoucherFixture.JunDate.AddDays(9), Verma, Co.Code("GST Sale"),
                                                 {New Object() {Co.Code("Shirt"), 2.0, 600.0}, New Object() {Co.Code("Trouser"), 1.0, 1000.0}}, Nothing)
        Assert.Equal({"Mohan", "9810012345", "Precentage"}, {P.Salesman1_Name_ItemWise(SO2, 1), P.Salesman1_MobileNo_ItemWise(SO2, 1), P.Salesman1_Commission_Mode_ItemWise(SO2, 1)})
        ' 2.5% of each line: 1200 and 1000.
        Assert.Equal({"2.5", "30.00", "25.00"}, {P.Salesman1_Commission_Value_ItemWise(SO2, 1), P.Salesman1_Commission_Amount_ItemWise(SO2, 1), P.Salesman1_Commission_Amount_ItemWise(SO2, 2)})
        Assert.Equal("", P.Salesman2_Name_ItemWise(SO2, 1))
    End Sub

    <Fact>
    Public Sub QuantitiesOfAReferenceInTheItemsUnits()
        ' An item kept in Pcs, Box (of 10) and Carton (of 5 Boxes): order SO/3 of 120 Jackets opens
        ' reference ORD-9, and sale S/3 of 50 takes from it (saved under no rec type, so inserted).
        Dim Unit As New MasterConfig.udtMasterUnit
        Unit.Name = "Carton" : Unit.PrintName = Unit.Name
        Assert.Equal("Saved", Co.Config.SetUnitMaster(Unit, "Admin"))
        Dim Itm As New MasterConfig.udtMasterItem
        Itm.Name = "Jacket" : Itm.PrintName = Itm.Name : Itm.UnderGrp = Co.Code("Garments") : Itm.MainUnit = Co.Code("Pcs")
        Itm.AltUnit = Co.Code("Box") : Itm.AltConFact = 10 : Itm.SubUnit = Co.Config.AfterSaveMasterCode : Itm.SubConFact = 5 : Itm.TaxCategory = Co.Code("GST 12%")
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Jacket As Long = Co.Config.AfterSaveMasterCode
        Dim SO3 As Long = VoucherFixture.SaveInv(Co, SALE_ORDER, "SO/3", VoucherFixture.JunDate.AddDays(10), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Jacket, 120.0, 900.0}}, Nothing)
        Dim S3 As Long = VoucherFixture.SaveInv(Co, SALE, "S/3", VoucherFixture.JunDate.AddDays(11), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Jacket, 50.0, 900.0}}, Nothing)
        For Each R As Object() In {New Object() {1, SO3, "SO/3", 12, 120, 12, 2.4}, New Object() {2, S3, "S/3", 9, -50, -5, -1}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, ItemSrNo, Method, VchCode, VchNo, VchType, ItemCode, SrNo, Dated, DueDate, RefNo, MainQty, AltQty, SubQty) VALUES (91, 1, 1, " &
                R(0) & ", " & R(1) & ", '" & R(2) & "', " & R(3) & ", " & Jacket & ", 1, '2024-06-25', '2024-07-15', 'ORD-9', " & R(4) & ", " & R(5) & ", " & R(6) & ")")
        Next
        Assert.Equal("ORD-9, 120.00(Pcs), 12.00(Box), 2.40(Carton) ; ", P.RefNo_Qty(SO3, 1))
        Assert.Equal("ORD-9, Jacket, 120.00(Pcs), 12.00(Box), 2.40(Carton), 15-07-2024 ; ", P.RefNo_Item_Qty_DueDate(SO3, 1))
        ' The sale's share prints without its sign.
        Assert.Equal("ORD-9, 50.00(Pcs), 5.00(Box), 1.00(Carton) ; ", P.RefNo_Adj_Qty(S3, 1))
        Assert.Equal("ORD-9, Jacket, 50.00(Pcs), 5.00(Box), 1.00(Carton) ; ", P.RefNo_Adj_Item_Qty(S3, 1))
    End Sub

    <Fact>
    Public Sub JobsOfALine()
        ' Nothing in a voucher's save writes VchJobDetails: DN/1 sends its Shirts out on job JB-1
        ' (2 Pcs, 2.5% wastage of 0.05 Pcs worth 30) and its Trouser on job JB-2.
        Dim DN1 As Long = V("DN/1")
        For Each J As Object() In {New Object() {1, "JB-1", 2, 2.5, 0.05, 30, "Red"}, New Object() {2, "JB-2", 1, 0, 0, 0, "Blue"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchJobDetails (RefCode, VchCode, VchType, VchNo, Dated, DueDated, ItemSrNo, Method, JobID, SrNo, V3, V4, V16, V17, V18, Para1) VALUES (" &
                J(0) + 50 & ", " & DN1 & ", " & MATERIAL_ISSUE & ", 'DN/1', '2024-06-18', '2024-07-01', " & J(0) & ", 1, '" & J(1) & "', 1, " & J(2) & ", " & Co.Code("Pcs") & ", " & J(3) & ", " & J(4) & ", " & J(5) & ", '" & J(6) & "')")
        Next
        Assert.Equal({"JB-1 , JB-2", "JB-1 ; 01-07-2024 , JB-2 ; 01-07-2024"}, {P.Job_Id(DN1, 1), P.Job_Id_Date(DN1, 1)})
        Assert.Equal({"JB-2", "JB-1 ; 01-07-2024", "2.00", "JB-1 /18-06-2024 : 2.00Pcs", "Red"},
                     {P.Job_Id_Adjust(DN1, 2), P.Job_Id_Date_Adjust(DN1, 1), P.Job_Id_MainQty_Adjust(DN1, 1), P.Job_Id_MainQty_Adjust_Continous(DN1, 1), P.Job_Id_Para1_Adjust(DN1, 1)})
        Assert.Equal({"2.50", "0.05", "30.00", "0.00"}, {P.Job_Id_Wastage_Per(DN1, 1), P.Job_Id_Wastage_Qty(DN1, 1), P.Job_Id_Wastage_Amt(DN1, 1), P.Job_Id_Wastage_Per(DN1, 2)})
    End Sub

    <Fact>
    Public Sub QualityCheckOfALine()
        ' Nothing in a voucher's save writes VchQCItems: MR/1's 3 Shirts checked in Main Store, 1
        ' rejected and 2 accepted; its 3 Trousers all accepted.
        Dim MR1 As Long = V("MR/1")
        For Each Q As Object() In {New Object() {1, Co.Code("Shirt"), 3, 1, 2, "Torn seam"}, New Object() {2, Co.Code("Trouser"), 3, 0, 3, ""}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchQCItems (SrNo, ItemCode, MCCode, Vchcode, V1, V11, V14, V17, V20, Narration1, DesReject1) VALUES (" &
                Q(0) & ", " & Q(1) & ", " & Co.Code("Main Store") & ", " & MR1 & ", " & Q(2) & ", 0, " & Q(3) & ", " & Q(4) & ", 0, 'Checked', '" & Q(5) & "')")
        Next
        Assert.Equal({"Shirt", "Main Store", "3.00", "0.00", "1.00", "2.00", "Checked", "Torn seam"},
                     {P.QC_ItemName(MR1, 1), P.QC_Location(MR1, 1), P.QC_Rec_Main_Qty(MR1, 1), P.QC_Short_Main_Qty(MR1, 1), P.QC_Rejected_Main_Qty(MR1, 1), P.QC_Accepted_Main_Qty(MR1, 1), P.QC_Narration_1(MR1, 1), P.QC_Reject_Desc_1(MR1, 1)})
        Assert.Equal({"Trouser", "3.00", "0.00", ""}, {P.QC_ItemName(MR1, 2), P.QC_Accepted_Main_Qty(MR1, 2), P.QC_Rejected_Main_Qty(MR1, 2), P.QC_ItemName(MR1, 3)})
    End Sub

    <Fact>
    Public Sub FinishedGoodsOfAJob()
        ' Nothing in a voucher's save writes TrackFinishGoods: MR/1 brings back from Shyam and Sons
        ' 3 Shirts (job JB-1, due 1-Jul) and 3 Trousers (job JB-2), both through process Cutting.
        Dim M As New MasterConfig.udtMasterGeneral
        M.Name = "Cutting" : M.PrintName = M.Name : M.MasterType = MasterConfig.eMasterType.ProcessMaster
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(M, "Admin"))
        Dim Cutting As Long = Co.Config.AfterSaveMasterCode, MR1 As Long = V("MR/1")
        For Each F As Object() In {New Object() {1, "JB-1", Co.Code("Shirt"), 3, "L-7"}, New Object() {2, "JB-2", Co.Code("Trouser"), 3, ""}}
            DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, vchtype, PartyCode, ItemCode, ProcessCode, v1, v4, LotNo) VALUES (" &
                F(0) & ", " & MR1 & ", '" & F(1) & "', 1, '2024-07-01', '2024-06-18', " & MATERIAL_RECEIPT & ", " & Co.Code("Shyam and Sons") & ", " & F(2) & ", " & Cutting & ", " & F(3) & ", " & Co.Code("Pcs") & ", '" & F(4) & "')")
        Next
        Assert.Equal({"JB-1", "01-07-2024", "Shyam and Sons", "Shirt", "Garments", "Cutting", "3.00", "Pcs", "L-7"},
                     {P.FG_Job_Id(MR1, 1), P.FG_Due_Dated(MR1, 1), P.FG_Party_Name(MR1, 1), P.FG_Item_Name(MR1, 1), P.FG_Item_Group_Name(MR1, 1), P.FG_Process_Name(MR1, 1), P.FG_Item_Main_Qty(MR1, 1), P.FG_Item_Main_Unit(MR1, 1), P.FG_LotNo(MR1, 1)})
        Assert.Equal({"JB-2", "Trouser", ""}, {P.FG_Job_Id(MR1, 2), P.FG_Item_Name(MR1, 2), P.FG_Job_Id(MR1, 3)})
        ' The receivable block: a row a line and their total.
        Dim Block As String = P.FG_Items_Receivable_With_Process_Main_Qty(MR1, 1)
        Assert.Contains("{TEXT,,30,L}{TEXT,Cutting,30,L}{TEXT,Shirt,30,L}{TEXT,3,16,R}{TEXT,01-07-2024,15,C}" & vbCrLf & "{TEXT,,30,L}{TEXT,Cutting,30,L}{TEXT,Trouser,30,L}{TEXT,3,16,R}", Block)
        Assert.Contains("{TEXT,Total,30,L}{TEXT,,30,L}{TEXT,,30,L}{TEXT,6,16,R}", Block)
    End Sub

    <Fact>
    Public Sub AVoucherCodeThatDoesNotExistPrintsBlanksOrZeros()
        Const None As Long = 999999
        Assert.Equal({"", "", "", "", ""}, {P.DR_Account_Name_First(None, 1), P.TAX_INVOICE(None, 1), P.Qty_As_Per_Vch(None, 1), P.BBB_Ref_No_Continuous(None, 1), P.Voucher_Terms_1(None, 1)})
        Assert.Equal({"0", "0.00", " ", "Unit"}, {P.Item_Count(None, 1), P.Quantity_Total_As_Per_Vch(None, 1), P.Price_As_Per_Vch(None, 1), P.Unit_Total_As_Per_Vch(None, 1)})
    End Sub
End Class

''' <summary>
''' Print fields of PrintFuntions on rows a voucher's print meets as another program
''' stores them (empty columns, Windows line breaks, several references, no job or finished goods,
''' a table heading that names no parameter), on a company of their own.
''' </summary>
Public Class PrintFieldStoredRowsTests
    Implements IClassFixture(Of PrintedVoucherCompany)

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly P As New PrintFuntions

    Public Sub New(ByVal Company As PrintedVoucherCompany)
        Co = Company.Co
    End Sub

    <Fact>
    Public Sub FinishedGoodsRowsWithEmptyColumnsPrintBlanks()
        ' Nothing in a voucher's save writes TrackFinishGoods or FGParameterDetails: MR/1's Shirt
        ' line tracked with no job id, and its parameter row with no narration.
        Dim MR1 As Long = Co.Code("MR/1")
        DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, vchtype, ItemCode) VALUES (1, " & MR1 & ", NULL, 1, " & MATERIAL_RECEIPT & ", " & Co.Code("Shirt") & ")")
        DatabaseHandles.Connection2.Execute("INSERT INTO FGParameterDetails (Vchcode, Vchtype, ItemCode, ItemSrno, Srno, Narration) VALUES (" & MR1 & ", " & MATERIAL_RECEIPT & ", " & Co.Code("Shirt") & ", 1, 1, NULL)")
        Assert.Equal({"", "Shirt", ""}, {P.FG_Job_Id(MR1, 1), P.FG_Item_Name(MR1, 1), P.FG_Param_Narration(MR1, 1)})
    End Sub

    <Fact>
    Public Sub TermsTypedOnTwoLinesPrintTwoLines()
        ' Nothing in the program writes VchNotesTerms: a term typed on two lines (CR LF).
        Dim S1 As Long = Co.Code("S/1")
        DatabaseHandles.Connection2.Execute("INSERT INTO VchNotesTerms (vchcode, SrNo, Mastercode, NotesTerms) VALUES (" & S1 & ", 1, " & Co.Code("Ram Traders") & ", 'No returns" & vbCrLf & "No exchange')")
        P.CharSize = 20 : P.CharAlign = "L"
        Assert.Equal("{FONT_ON,Tahoma,10}{BOLD_ON}{Text,Ram Traders,20,L}{BOLD_OFF}" & vbCrLf &
                     "{FONT_ON,Tahoma,10}{Text,No returns,20,L}" & vbCrLf & "{FONT_ON,Tahoma,10}{Text,No exchange,20,L}" & vbCrLf,
                     P.Voucher_Add_Terms_1(S1, 1))
    End Sub

    <Fact>
    Public Sub ALineThatTakesFromTwoOrdersListsBoth()
        ' S/1's Shirt line takes 3 from order ORD-1 and 2 from ORD-2 (saved under no rec type, so inserted).
        Dim S1 As Long = Co.Code("S/1")
        For Each R As Object() In {New Object() {81, "ORD-1", -3}, New Object() {82, "ORD-2", -2}}
            DatabaseHandles.Connection2.Execute("INSERT INTO VchItemRef (RefCode, RecType, ItemSrNo, Method, VchCode, VchNo, VchType, ItemCode, SrNo, Dated, RefNo, MainQty) VALUES (" &
                R(0) & ", 1, 1, 2, " & S1 & ", 'S/1', 9, " & Co.Code("Shirt") & ", 1, '2024-06-16', '" & R(1) & "', " & R(2) & ")")
        Next
        Assert.Equal("ORD-1 ; ORD-2", P.RefNo_Adj(S1, 1))
    End Sub

    <Fact>
    Public Sub ALineWithoutJobsAndAVoucherWithoutFinishedGoods()
        ' S/1 has no job rows and no finished goods, so every SUM comes back null.
        Dim S1 As Long = Co.Code("S/1")
        Assert.Equal({"", "", ""}, {P.Job_Id_Wastage_Per(S1, 1), P.Job_Id_Wastage_Qty(S1, 1), P.Job_Id_Wastage_Amt(S1, 1)})
        For Each Block As String In {P.FG_Items_Receivable_With_Process_Main_Qty(S1, 1), P.FG_Items_Receivable_With_Process_Alt_Qty(S1, 1), P.FG_Items_Receivable_With_Process_Sub_Qty(S1, 1)}
            Assert.Contains("{TEXT,Total,30,L}{TEXT,,30,L}{TEXT,,30,L}{TEXT,0,16,R}", Block)
        Next
        For Each Block As String In {P.FG_Items_Receivable_With_Process_Parameter_Alt_Qty(S1, 1), P.FG_Items_Receivable_With_Process_Parameter_Sub_Qty(S1, 1)}
            Assert.Contains("{TEXT,0,12,R}{TEXT,,15,C}", Block)
        Next
    End Sub

    <Fact>
    Public Sub FinishedGoodsRowWithoutProcessOrDueDate()
        ' Nothing in the program writes TrackFinishGoods: P/1 brings back 2 Shirts through
        ' Stitching (due 1-Jul) and then 3 Trousers through no process and with no due date, both
        ' kept as negative quantities.
        Dim M As New MasterConfig.udtMasterGeneral
        M.Name = "Stitching" : M.PrintName = M.Name : M.MasterType = MasterConfig.eMasterType.ProcessMaster
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(M, "Admin"))
        Dim Stitching As Long = Co.Config.AfterSaveMasterCode, P1 As Long = Co.Code("P/1")
        For Each F As Object() In {New Object() {1, Co.Code("Shirt"), Stitching, -2, "'2024-07-01'"}, New Object() {2, Co.Code("Trouser"), 0, -3, "NULL"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO TrackFinishGoods (Srno, vchcode, JobId, Method, DueDated, Dated, vchtype, PartyCode, ItemCode, ProcessCode, v1, v2, v3, v4) VALUES (" &
                F(0) & ", " & P1 & ", 'JB-7', 1, " & F(4) & ", '2024-06-18', " & MATERIAL_RECEIPT & ", " & Co.Code("Shyam and Sons") & ", " & F(1) & ", " & F(2) & ", " & F(3) & ", " & F(3) & ", " & F(3) & ", " & Co.Code("Pcs") & ")")
        Next
        Assert.Equal({"Stitching", ""}, {P.Recieve_Finish_Goods_Process_Name(P1, 1), P.Recieve_Finish_Goods_Process_Name(P1, 2)})
        ' The Trouser row prints no process and no date, and the totals add the quantities as the
        ' rows print them: 2 + 3.
        For Each Block As String In {P.FG_Items_Receivable_With_Process_Main_Qty(P1, 1), P.FG_Items_Receivable_With_Process_Sub_Qty(P1, 1)}
            Assert.Contains("{TEXT,,30,L}{TEXT,,30,L}{TEXT,Trouser,30,L}{TEXT,3,16,R}{TEXT,,15,C}", Block)
            Assert.Contains("{TEXT,Total,30,L}{TEXT,,30,L}{TEXT,,30,L}{TEXT,5,16,R}", Block)
        Next
        Dim Main As String = P.FG_Items_Receivable_With_Process_Parameter_Main_Qty(P1, 1)
        Assert.Contains("{TEXT,,14,L}{TEXT,Trouser,12,L}{TEXT,,13,L}{TEXT,,2,L}{TEXT,3,12,R}{TEXT,,12,R}{TEXT,,15,C}", Main)
        Assert.Contains("{TEXT,5,12,R}{TEXT,,12,R}", Main)
        For Each Block As String In {P.FG_Items_Receivable_With_Process_Parameter_Alt_Qty(P1, 1), P.FG_Items_Receivable_With_Process_Parameter_Sub_Qty(P1, 1)}
            Assert.Contains("{TEXT,,13,L}{TEXT,,14,L}{TEXT,Trouser,12,L}{TEXT,,2,L}{TEXT,3,12,R}{TEXT,,15,C}", Block)
            Assert.Contains("{TEXT,5,12,R}{TEXT,,15,C}", Block)
        Next
    End Sub

    <Fact>
    Public Sub ParameterTableWhoseHeadingNamesNoParameter()
        ' Knitwear's Sweater, ordered on SO/4. Nothing in the program writes ParameterConfig,
        ' ParamColumnConfig or an order's ItemParameterDetails: Knitwear's parameters are Colour
        ' and Size, its table is headed Fabric (neither of them, so nothing is spread across
        ' columns), and SO/4's 5 Sweaters are 3 Red M and 2 Blue L.
        Dim Grp As New MasterConfig.udtMasterItemGrp
        Grp.Name = "Knitwear" : Grp.PrimaryGrp = True
        Assert.Equal("Saved", Co.Config.SetItemGrpMaster(Grp, "Admin"))
        Dim Knit As Long = Co.Config.AfterSaveMasterCode
        Dim Itm As New MasterConfig.udtMasterItem
        Itm.Name = "Sweater" : Itm.PrintName = Itm.Name : Itm.UnderGrp = Knit : Itm.MainUnit = Co.Code("Pcs") : Itm.TaxCategory = Co.Code("GST 12%")
        Assert.Equal("Saved", Co.Config.SetItemMaster(Itm, "Admin"))
        Dim Sweater As Long = Co.Config.AfterSaveMasterCode
        Dim SO4 As Long = VoucherFixture.SaveInv(Co, SALE_ORDER, "SO/4", VoucherFixture.JunDate.AddDays(12), Co.Code("Ram Traders"), Co.Code("GST Sale"), {New Object() {Sweater, 5.0, 500.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1, P2) VALUES (" & Knit & ", 2, 'Colour', 'Size')")
        For Each C As Object() In {New Object() {-1, -1, 0, "Fabric"}, New Object() {2, 4, 130, "Colour"}, New Object() {2, 20, 130, "Size"}, New Object() {2, 84, 100, "Qty"}, New Object() {2, 196, 220, "Qty"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO ParamColumnConfig (Code, GridNo, SrNo, Width, Name) VALUES (" & Knit & ", " & C(0) & ", " & C(1) & ", " & C(2) & ", '" & C(3) & "')")
        Next
        For Each R As Object() In {New Object() {1, 3, "Red", "M"}, New Object() {2, 2, "Blue", "L"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO ItemParameterDetails (Vchcode, Vchtype, VchNo, ItemCode, ItemSrno, Srno, MainQty, V4, Para1, Para2) VALUES (" &
                SO4 & ", " & SALE_ORDER & ", 'SO/4', " & Sweater & ", 1, " & R(0) & ", " & R(1) & ", 500, '" & R(2) & "', '" & R(3) & "')")
        Next
        ' Both parameters and the quantity; 130 / 13 = 10, and the Qty heading rounds 220 / 15 to
        ' 15 as its cells do.
        Dim Table As String = "{BLANK_SPACE,4}{START_H_LINE}{BOLD_OFF}{VERTICAL_LINE_FULL}{TEXT,Colour,10,C}{VERTICAL_LINE_FULL}{TEXT,Size,10,C}{VERTICAL_LINE_FULL}{TEXT,Qty,15,C}{BOLD_OFF}{END_H_LINE}{VERTICAL_LINE_FULL}" & vbCrLf &
            "{BLANK_SPACE,4}{VERTICAL_LINE_FULL}{TEXT,Blue,10,C}{VERTICAL_LINE_FULL}{TEXT,L,10,C}{VERTICAL_LINE_FULL}{TEXT,2.00,15,C}{VERTICAL_LINE_FULL}" & vbCrLf &
            "{BLANK_SPACE,4}{VERTICAL_LINE_FULL}{TEXT,Red,10,C}{VERTICAL_LINE_FULL}{TEXT,M,10,C}{VERTICAL_LINE_FULL}{TEXT,3.00,15,C}{VERTICAL_LINE_FULL}" & vbCrLf
        Assert.Equal({Table, Table, Table}, {P.ColumnerParameters_With_Price(SO4, 1), P.ColumnerParameters_With_Price_Only(SO4, 1), P.ColumnerParameters_With_Amount_Only(SO4, 1)})
        ' The plain table divides by 16 (220 / 16 = 13.75, so 14); the old one by 10 and only to SrNo 84.
        Dim Plain As String = P.ColumnerParameters(SO4, 1)
        Assert.Contains("{TEXT,Qty,14,C}", Plain)
        Assert.Contains("{TEXT,M,8.125,C}{VERTICAL_LINE_FULL}{TEXT,3.00,14,C}", Plain)
        Assert.Contains("{TEXT,Red,13,C}{VERTICAL_LINE_FULL}{TEXT,M,13,C}{VERTICAL_LINE_FULL}{TEXT,3,10,C}", P.ColumnerParameters_With_PriceOLD(SO4, 1))
    End Sub
End Class
