Imports GALRAZO

''' <summary>
''' The stock, sale, audit and work order reports of MixReport, run as a report window runs them,
''' on CostedStockCompany (VoucherFixture's June 2024 vouchers, costed, with opening stock and Shirt's batch B-1), plus:
''' the report working file (CreateCompDB.TmpDatabase); account group Cash-in-Hand under its fixed
''' code 111 with Petty Cash; Gita Stores (Local Debtors) with salesman Mohan at 2.5%; on 22-Jun-2024
''' sale S/2 of 2 Shirt (0.2 Box) at 700 to Gita Stores; on 23-Jun receipt R/2 of 1000 from Gita Stores into
''' Petty Cash and payment PY/2 of 400 from Petty Cash to Shyam and Sons; account group Sundry
''' Creditors under its fixed code 117 with Hari Mills and Shiv Traders (regular dealers in Delhi,
''' GSTINs a character short and of another state); states Delhi (code 7) and Goa (none); unit
''' Dozen (no GST unit); on 24-Jun purchase P/2 of 5 Trouser (0.5 Box) at 750 from Hari Mills; SO/1
''' and PO/1 saved again as fixed orders, and DN/1 and MR/1 against them (the item references of
''' their lines, VchItemRef). What screens outside this project write is inserted: the party of
''' each item line (tran2.V150). Further: series Main (S/2, P/2), process Stitching,
''' bin Rack A, parameter item Kurta (group Kurtas), physical stock count PS/1, requisition PRQ/1,
''' work order WO/1; and, as outside screens write them, the audit trail, master
''' approvals, packing list PL/1, parameter and lot lines, work order and transfer references,
''' and the opening job card OJC/1 (each described where it is made).
''' Dates show as the program's users see them (en-IN, dd-MM-yyyy).
''' </summary>
Public Class MixReportCompany
    Implements IDisposable
    Public ReadOnly Stock As New CostedStockCompany
    Public ReadOnly Co As MastersFixture.MastersCompany = Stock.Co
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        Call New CreateCompDB().TmpDatabase(TmpName)
        Dim C As MasterConfig = Co.Config
        Dim Grp As New MasterConfig.udtMasterAccGrp
        Grp.MasterCode = 111 : Grp.Name = "Cash-in-Hand" : Grp.PrimaryGrp = True
        Save(Grp.Name, C.SetAccountGrpMaster(Grp, "Admin"))
        Dim Acc As New NewMasterService.udtMasterAcc
        Acc.Name = "Petty Cash" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 111
        Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))
        Acc = New NewMasterService.udtMasterAcc
        Acc.Name = "Gita Stores" : Acc.PrintName = Acc.Name : Acc.UnderGrp = Co.Code("Local Debtors") : Acc.GSTIN = "07AAACR1234A1Z5"
        Acc.udtSalemanDetails.SalesmanName1 = Co.Code("Mohan") : Acc.udtSalemanDetails.Commission1 = 2.5
        Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))

        ' Series Main, which S/2 and P/2 are numbered in; process Stitching; bin Rack A.
        For Each General As MasterConfig.udtMasterGeneral In {New MasterConfig.udtMasterGeneral With {.Name = "Main", .PrintName = "Main", .MasterType = MasterConfig.eMasterType.Voucher_Type},
                                                               New MasterConfig.udtMasterGeneral With {.Name = "Stitching", .PrintName = "Stitching", .MasterType = MasterConfig.eMasterType.ProcessMaster},
                                                               New MasterConfig.udtMasterGeneral With {.Name = "Rack A", .PrintName = "Rack A", .MasterType = MasterConfig.eMasterType.Bin}}
            Save(General.Name, C.SetGeneralMaster(General, "Admin"))
        Next
        ' SO/1 and PO/1 saved again as fixed orders (rec types 3 and 18), which raise a reference for
        ' each line, and DN/1 and MR/1 as issued and received against them (adjusting rec types 3
        ' and 18), which take their quantities out of those references; costed again as CostedStockCompany costs them.
        Dim Items As Object() = {New Object() {Co.Code("Shirt"), 20.0, 450.0}, New Object() {Co.Code("Trouser"), 10.0, 800.0}}
        For Each V As Object() In {New Object() {SALE_ORDER, "SO/1", 5, "Ram Traders", "GST Sale", Items, 3, 0},
                                   New Object() {PURCHASE_ORDER, "PO/1", 5, "Shyam and Sons", "GST Purchase", Items, 18, 0},
                                   New Object() {MATERIAL_ISSUE, "DN/1", 3, "Ram Traders", "", New Object() {New Object() {Co.Code("Shirt"), 2.0, 600.0}, New Object() {Co.Code("Trouser"), 1.0, 1000.0}}, 0, 3},
                                   New Object() {MATERIAL_RECEIPT, "MR/1", 3, "Shyam and Sons", "", New Object() {New Object() {Co.Code("Shirt"), 3.0, 450.0}, New Object() {Co.Code("Trouser"), 3.0, 800.0}}, 0, 18}}
            Dim Vch As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), VoucherFixture.JunDate.AddDays(V(2)), Co.Code(V(3)), If(V(4) = "", 0, Co.Code(V(4))), V(5), Nothing)
            Vch.Rectype = V(6) : Vch.RectypeAdjustID = V(7)
            Call New InventryVoucherUDT().SaveInvVoucher(Vch, V(0), Nothing, Co.Code(V(1)), "", #4/1/2024#, False, False, #4/1/2024#, True)
            If V(7) <> 0 Then Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code(V(1)), V(0), New InventryVoucherUDT.TranSaleVchHeaderDetails With {.UserName = "Admin"})
        Next
        ' S/2's line also carries its quantity in the alternate unit (Box of 10).
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, SALE, "S/2", #6/22/2024#, Co.Code("Gita Stores"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 700.0}}, Nothing)
        H.GridInfo(0).AltUnit = Co.Code("Box") : H.GridInfo(0).AltQty = 0.2 : H.SeriesCode = Co.Code("Main")
        Co.Code("S/2") = New InventryVoucherUDT().SaveInvVoucher(H, SALE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code("S/2"), SALE, H)
        ' The creditors: account group Sundry Creditors under its fixed code 117, state masters Delhi
        ' (GST state code 7, which only the state screen writes) and Goa (no code yet); regular
        ' dealers (type 22) in Delhi Hari Mills, whose GSTIN is a character short, and Shiv Traders,
        ' whose GSTIN is of Maharashtra (27); unit Dozen with no GST unit code.
        Grp = New MasterConfig.udtMasterAccGrp
        Grp.MasterCode = 117 : Grp.Name = "Sundry Creditors" : Grp.PrimaryGrp = True
        Save(Grp.Name, C.SetAccountGrpMaster(Grp, "Admin"))
        For Each State As String In {"Delhi", "Goa"}
            Dim General As New MasterConfig.udtMasterGeneral
            General.Name = State : General.PrintName = State : General.MasterType = MasterConfig.eMasterType.State
            Save(State, C.SetGeneralMaster(General, "Admin"))
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET V2 = 7 WHERE Code = " & Co.Code("Delhi"))
        For Each Party As String() In {New String() {"Hari Mills", "07AAACH1234H1Z"}, New String() {"Shiv Traders", "27AAACS1234S1Z1"}}
            Acc = New NewMasterService.udtMasterAcc
            Acc.Name = Party(0) : Acc.PrintName = Acc.Name : Acc.UnderGrp = 117 : Acc.GSTIN = Party(1) : Acc.TypeDealer = 22 : Acc.StateName = Co.Code("Delhi")
            Save(Acc.Name, C.SetAccountMaster(Acc, "Admin"))
        Next
        Dim Unit As New MasterConfig.udtMasterUnit
        Unit.Name = "Dozen" : Unit.PrintName = Unit.Name
        Save(Unit.Name, C.SetUnitMaster(Unit, "Admin"))
        ' On 24-Jun purchase P/2 of 5 Trouser (0.5 Box) at 750 from Hari Mills.
        H = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #6/24/2024#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 5.0, 750.0}}, Nothing)
        H.GridInfo(0).AltUnit = Co.Code("Box") : H.GridInfo(0).AltQty = 0.5 : H.SeriesCode = Co.Code("Main")
        Co.Code("P/2") = New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Call New ExternalVoucherUDT().AfterSaveRegenerate(Co.Code("P/2"), PURCHASE, H)
        AppGlobals.BalanceRecalculator.UpdateLedgers(New Dictionary(Of Long, Date) From {{Co.Code("Shirt"), Date.MinValue}, {Co.Code("Trouser"), Date.MinValue}})
        ' Kurta, kept by one parameter (colour): group Kurtas (parameter-wise, V21 2; its B7 and the
        ' item's B6 set by the masters screens), 10 at the start, 6 Red and 4 Blue; the parameter
        ' lines are the voucher and item screens' (ItemParameterDetails).
        Dim KGrp As New MasterConfig.udtMasterItemGrp
        KGrp.Name = "Kurtas" : KGrp.PrimaryGrp = True : KGrp.ParameterConfigType = 2
        Save(KGrp.Name, C.SetItemGrpMaster(KGrp, "Admin"))
        Dim Kurta As New MasterConfig.udtMasterItem
        Kurta.Name = "Kurta" : Kurta.PrintName = "Kurta" : Kurta.UnderGrp = Co.Code("Kurtas") : Kurta.MainUnit = Co.Code("Pcs") : Kurta.MainOpnStkValue = 10
        Kurta.TaxCategory = Co.Code("GST 12%") : Kurta.HSNCodeGST = "6205" : Kurta.MaintainStk = True
        Save(Kurta.Name, C.SetItemMaster(Kurta, "Admin"))
        ' Saree, kept by unique barcode (group Sarees, V21 0), and Stole, by batch (Stoles, V21 1),
        ' in the same way.
        For Each G As Object() In {New Object() {"Sarees", "Saree", 0}, New Object() {"Stoles", "Stole", 1}}
            KGrp = New MasterConfig.udtMasterItemGrp
            KGrp.Name = G(0) : KGrp.PrimaryGrp = True : KGrp.ParameterConfigType = G(2)
            Save(KGrp.Name, C.SetItemGrpMaster(KGrp, "Admin"))
            Kurta = New MasterConfig.udtMasterItem
            Kurta.Name = G(1) : Kurta.PrintName = G(1) : Kurta.UnderGrp = Co.Code(G(0)) : Kurta.MainUnit = Co.Code("Pcs")
            Kurta.TaxCategory = Co.Code("GST 12%") : Kurta.HSNCodeGST = "6205" : Kurta.MaintainStk = True
            Save(Kurta.Name, C.SetItemMaster(Kurta, "Admin"))
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET B7 = -1 WHERE Code IN (" & Co.Code("Kurtas") & ", " & Co.Code("Sarees") & ", " & Co.Code("Stoles") & ")")
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET B6 = -1 WHERE Code IN (" & Co.Code("Kurta") & ", " & Co.Code("Saree") & ", " & Co.Code("Stole") & ")")
        ' On 25-Jun physical stock count PS/1 of 25 Shirt and 5 Kurta in Main Store.
        Co.Code("PS/1") = VoucherFixture.SaveInv(Co, PSTK_VERIFICATION, "PS/1", #6/25/2024#, 0, 0, {New Object() {Co.Code("Shirt"), 25.0, 450.0}, New Object() {Co.Code("Kurta"), 5.0, 400.0}}, Nothing)
        ' Packing list PL/1 (23-Jun), which the packing screen outside this project writes: S/2's
        ' 2 Shirt (the sale in Tran1 ExternalVchCode) in carton BOX-1 marked GS-01, worth 1400
        ' (the packed goods line, TranType 8).
        Co.Code("PL/1") = 9101
        AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran1 (VchCode, VchType, Dated, VchNo, V1, ExternalVchCode) VALUES (9101, 35, ?, 'PL/1', ?, ?)", New Object() {#6/23/2024#, Co.Code("Gita Stores"), Co.Code("S/2")})
        For Each Line As Object() In {New Object() {1, 0.0}, New Object() {8, 1400.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran2 (VchCode, VchType, Dated, VchNo, TranType, SrNo, MasterCode1, MasterCode2, V1, V4, V19, T24, T25) VALUES (9101, 35, ?, 'PL/1', ?, 1, ?, ?, 2, ?, ?, 'BOX-1', 'GS-01')",
                New Object() {#6/23/2024#, Line(0), Co.Code("Shirt"), Co.Code("Main Store"), Co.Code("Pcs"), Line(1)})
        Next
        ' Kurta's parameter lines: the opening 6 Red and 4 Blue, PS/1's 5 Red, and production PD/7's
        ' (24-Jun) 5 Green of lot L-7 out of 4 Trouser (a consumed line, ItemSrNo past 1000);
        ' Saree's: the opening U-1 and U-2, PS/1's U-1; Stole's: the opening 7 of batch B-9, PS/1's 6.
        For Each P As Object() In {New Object() {0L, 0, "", #4/1/2024#, "Kurta", 2, 1, "Red", 6.0, ""}, New Object() {0L, 0, "", #4/1/2024#, "Kurta", 2, 2, "Blue", 4.0, ""},
                                   New Object() {Co.Code("PS/1"), PSTK_VERIFICATION, "PS/1", #6/25/2024#, "Kurta", 2, 1, "Red", 5.0, ""},
                                   New Object() {9102L, PRODUCTION, "PD/7", #6/24/2024#, "Kurta", 1, 1, "Green", 5.0, "L-7"}, New Object() {9102L, PRODUCTION, "PD/7", #6/24/2024#, "Trouser", 1001, 1, "", -4.0, "L-7"},
                                   New Object() {0L, 0, "", #4/1/2024#, "Saree", 3, 1, "", 1.0, "", "U-1"}, New Object() {0L, 0, "", #4/1/2024#, "Saree", 3, 2, "", 1.0, "", "U-2"},
                                   New Object() {Co.Code("PS/1"), PSTK_VERIFICATION, "PS/1", #6/25/2024#, "Saree", 3, 1, "", 1.0, "", "U-1"},
                                   New Object() {0L, 0, "", #4/1/2024#, "Stole", 4, 1, "", 7.0, "", "", "B-9"}, New Object() {Co.Code("PS/1"), PSTK_VERIFICATION, "PS/1", #6/25/2024#, "Stole", 4, 1, "", 6.0, "", "", "B-9"}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO ItemParameterDetails (VchCode, VchType, RecType, AdjRecType, VchNo, VchDate, Dated, ItemCode, MasterCode1, ItemSrNo, SrNo, Para1, Para2, Para3, Para4, Para5, BCN, BatchNo, LotNo, MainQty, AltQty, SubQty, MainPrice) VALUES (?, ?, 0, 0, ?, ?, ?, ?, ?, ?, ?, ?, '', '', '', '', ?, ?, ?, ?, 0, 0, 400)",
                New Object() {P(0), P(1), P(2), P(3), P(3), Co.Code(P(4)), Co.Code("Main Store"), P(5), P(6), P(7), If(P.Length > 10, P(10), ""), If(P.Length > 11, P(11), ""), P(9), P(8)})
        Next
        ' On 25-Jun purchase requisition PRQ/1 of 4 Trouser from Shyam and Sons; on 18-Jun work
        ' order WO/1 of Ram Traders for 6 Shirt out of 3 Trouser.
        Co.Code("PRQ/1") = VoucherFixture.SaveInv(Co, PURCHASE_REQUISITION, "PRQ/1", #6/25/2024#, Co.Code("Shyam and Sons"), 0, {New Object() {Co.Code("Trouser"), 4.0, 800.0}}, Nothing)
        Co.Code("WO/1") = VoucherFixture.SaveInv(Co, WORK_ORDER, "WO/1", #6/18/2024#, Co.Code("Ram Traders"), 0, {New Object() {Co.Code("Shirt"), 6.0, 500.0}, New Object() {Co.Code("Trouser"), 3.0, 800.0}}, Nothing)
        ' The work order screen keeps each line's process (V12), work area (V13, 1 in-house) and
        ' mode (V14): Shirt the output goods (1), Trouser the input goods (2).
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V12 = " & Co.Code("Stitching") & ", V13 = 1, V14 = SrNo WHERE TranType = 1 AND VchCode = " & Co.Code("WO/1"))
        ' and the bill of material chosen on it, Shirt Kit for 6 Pcs (Tran1 V35 to V37).
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V35 = " & Co.Code("Shirt Kit") & ", V36 = 6, V37 = " & Co.Code("Pcs") & " WHERE VchCode = " & Co.Code("WO/1"))
        DatabaseHandles.Connection2.Execute("UPDATE Tran1 SET V40 = -1")
        ' The party of each item line (tran2.V150), which the reports read and the voucher screen
        ' writes; InventryVoucherUDT writes it to V80 only.
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
        Co.Code("R/2") = VoucherFixture.SaveAcc(Co, RECEIPT, "R/2", #6/23/2024#, {New Object() {Co.Code("Petty Cash"), -1000.0}, New Object() {Co.Code("Gita Stores"), 1000.0}}, Nothing)
        Co.Code("PY/2") = VoucherFixture.SaveAcc(Co, PAYMENT, "PY/2", #6/23/2024#, {New Object() {Co.Code("Shyam and Sons"), -400.0}, New Object() {Co.Code("Petty Cash"), 400.0}}, Nothing)

        ' WO/1's output line (job work rectype 41, process Stitching in V4, output V6 1, tracking
        ' ID TR-1 in T1), 2 Shirt of it made by SJ/1.
        Ref(5, 41, 1, "WO/1", WORK_ORDER, "Ram Traders", "Shirt", 1, 6, 3000)
        Ref(5, 41, 2, "SJ/1", STOCK_JOURNAL, "Ram Traders", "Shirt", 1, -2, -1000)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & ", V5 = 0, V6 = 1, T1 = 'TR-1', T3 = '' WHERE RefCode = 5")
        ' ST/1's 4 Shirt sent to Shop for Stitching (a transfer reference, T3 '1'), 1 back by S/2.
        Ref(6, 41, 1, "ST/1", STOCK_TRANSFER, "Ram Traders", "Shirt", 1, 4, 1800)
        Ref(6, 41, 2, "S/2", SALE, "Ram Traders", "Shirt", 1, -1, -450)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & ", V5 = 0, V6 = 1, T3 = '1' WHERE RefCode = 6")
        ' ST/1 also sends 3 Red Kurta for Stitching (only its reference is kept here, so the stock
        ' stays as the other tests count it), 1 back by S/2; Kurtas' own parameter, Colour.
        Ref(7, 41, 1, "ST/1", STOCK_TRANSFER, "Ram Traders", "Kurta", 2, 3, 1200)
        Ref(7, 41, 2, "S/2", SALE, "Ram Traders", "Kurta", 1, -1, -400)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & ", V5 = 0, V6 = 1, T3 = '1', Para1 = 'Red', Para2 = '', Para3 = '', Para4 = '', Para5 = '' WHERE RefCode = 7")
        ' WO/1 also asks for 2 Blue Kurta by Stitching, 1 of them made by SJ/1.
        Ref(8, 41, 1, "WO/1", WORK_ORDER, "Ram Traders", "Kurta", 3, 2, 800)
        Ref(8, 41, 2, "SJ/1", STOCK_JOURNAL, "Ram Traders", "Kurta", 1, -1, -400)
        DatabaseHandles.Connection2.Execute("UPDATE VchItemRef SET V4 = " & Co.Code("Stitching") & ", V5 = 0, V6 = 1, T3 = '', Para1 = 'Blue', Para2 = '', Para3 = '', Para4 = '', Para5 = '' WHERE RefCode = 8")
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter, P1) VALUES (" & Co.Code("Kurtas") & ", 1, 'Colour')")
        ' The job cards open at the start (1-Apr), which the opening screen writes: OJC/1 of Ram
        ' Traders to make 5 Shirt by Shirt Kit, holding 4 Trouser (Main Store, Rack A, lot L-1) for
        ' Stitching.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO OpenJobCardOpn (Dated, VchType, VchCode, TranType, SrNo, VchNo, MasterCode1, MasterCode2, MasterCode4, MainQty, MainUnit) VALUES (?, 1300, 9001, 1, 1, 'OJC/1', ?, ?, ?, 5, ?)",
            New Object() {#4/1/2024#, Co.Code("Ram Traders"), Co.Code("Shirt Kit"), Co.Code("Shirt"), Co.Code("Pcs")})
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, BinCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, V4, T1, T2, T3, T5, Para1, Para2, Para3, Para4, Para5) " &
            "VALUES (9, 50, 1, 9001, 'OJC/1', 1300, ?, ?, ?, ?, 1, 1, ?, ?, 'OJC/1', 4, 3200, ?, '', 'L-1', '', 'OJC/1', '', '', '', '', '')",
            New Object() {Co.Code("Ram Traders"), Co.Code("Trouser"), Co.Code("Main Store"), Co.Code("Rack A"), #4/1/2024#, #6/30/2024#, Co.Code("Stitching")})

        ' The audit trail and the approvals the screens write: S/2 added then modified, P/2 added;
        ' Gita Stores waiting for approval (g1 2), added by Admin, Hari Mills for verification (g1 1).
        For Each Row As String In {"9, " & Co.Code("S/2") & ", 'S/2', 1, #22-Jun-2024#, '22-06-2024 10:20', #22-Jun-2024#, 1568", "9, " & Co.Code("S/2") & ", 'S/2', 2, #22-Jun-2024#, '23-06-2024 16:40', #23-Jun-2024#, 1680",
                                 "2, " & Co.Code("P/2") & ", 'P/2', 1, #24-Jun-2024#, '24-06-2024 11:00', #24-Jun-2024#, 4200"}
            DatabaseHandles.Connection2.Execute("INSERT INTO CheckList (Type, TranMastType, Vchcode, Vchno, Method, VchDate, EntryDate, EntryDate1, VchAmount, UserName, ComputerName) VALUES (2, " & Row & ", 'Admin', 'DESK-1')")
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET G1 = 2 WHERE Code = " & Co.Code("Gita Stores"))
        DatabaseHandles.Connection2.Execute("UPDATE Master1 SET G1 = 1 WHERE Code = " & Co.Code("Hari Mills"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterVchApproval (Code, T1, T2) VALUES (" & Co.Code("Gita Stores") & ", 'Admin', '21-06-2024 09:30')")
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterVchApproval (Code, T1, T2) VALUES (" & Co.Code("Hari Mills") & ", 'Admin', '21-06-2024 09:45')")
    End Sub

    Private Sub Ref(ByVal RefCode As Long, ByVal RecType As Integer, ByVal Method As Integer, ByVal VchNo As String, ByVal VchType As Integer, ByVal Party As String, ByVal Item As String, ByVal ItemSrNo As Integer,
                    ByVal Qty As Double, ByVal Amount As Double)
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus) VALUES (?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 1, ?, ?, ?, ?, ?, 1)",
            New Object() {RefCode, RecType, Method, Co.Code(VchNo), VchNo, VchType, Co.Code(Party), Co.Code(Item), Co.Code("Main Store"), ItemSrNo,
                          MastersFixture.ReadValue("SELECT Dated FROM Tran1 WHERE VchCode = " & Co.Code(VchNo)), #6/30/2024#, VchNo, Qty, Amount})
    End Sub

    Private Sub Save(ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Stock.Dispose()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class

Public Class MixReportStockSaleAndAuditTests
    Implements IClassFixture(Of MixReportCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String
    Private ReadOnly Runner As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
        AppGlobals.TempSelectedItem = "" : AppGlobals.TempSelectedMC = "" : AppGlobals.TempSelectedAccount = ""
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>Runs report Proc of MixReport as a report window does (see ReportRunner), 40 filters, the unset ones "N".</summary>
    Private Function Run(ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        Run = Runner.Run("MixReport", Proc, Filters) : Labels = Runner.Labels : Footer = Runner.Footer
    End Function

    <Fact>
    Public Sub StockSummariesGroupTheStockByHsnAndItemGroup()
        ' In: P/1, MR/1, the transfers into Shop, SJ/1's Shirt and P/2; out: S/1, DN/1, the
        ' transfers out of Main Store, SJ/1's Trouser and S/2; the returns only move the closing.
        Dim L = Run("loadStockStatusHSNCode_Wise", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "All")
        Assert.Equal("HSN Code|Opn. Qty.|Opn. Amt|Qty. In|Amt. In|Qty. Out|Amt. Out|Cl. Qty.|Cl. Amt.", Columns(L))
        Assert.StartsWith("6205|15.50|8,900.00|48.00|", Row(L, 0))
        Assert.Contains("|20.00|", Row(L, 0))
        Assert.Contains("|43.50|", Row(L, 0))
        L = Run("loadStockStatusHSNCode_Wise1", 0, F, 1, T, 2, "Y", 3, "6205")
        Assert.Equal({"Kurta|0.00|0.00|0.00", "Saree|0.00|0.00|0.00", "Shirt|10.00|4,500.00|28.00", "Stole|0.00|0.00|0.00", "Trouser|5.50|4,400.00|20.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Equal({"13.00", "7.00"}, Rows(L).Where(Function(R) R.StartsWith("Shirt|") Or R.StartsWith("Trouser|")).Select(Function(R) R.Split("|"c)(5)).ToArray())
        Assert.Equal({"26.00", "17.50"}, Rows(L).Where(Function(R) R.StartsWith("Shirt|") Or R.StartsWith("Trouser|")).Select(Function(R) R.Split("|"c)(7)).ToArray())
        Assert.Empty(Rows(Run("loadStockStatusHSNCode_Wise1", 0, F, 1, T, 2, "Y", 3, "9999")))
        ' Grouped: In and Out here count the returns too (SR/1 in, PR/1 out).
        L = Run("loadClosingStockGroupedDetail", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y", 10, "Main")
        Assert.StartsWith("Garments|15.50|8,900.00|49.00|", Row(L, 0))
        Assert.Contains("|21.00|", Row(L, 0))
        L = Run("loadClosingStockGroupedDetail_Old", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y")
        Assert.StartsWith("Garments|15.50|8,900.00|48.00|", Row(L, 0))
        Assert.Equal(Row(L, 0).Substring(8), Totals(L))
        L = Run("loadClosingStockGroupedDetail1", 0, "ALL", 2, "ALL", 5, F, 6, T, 7, "Y", 8, Co.Code("Garments"))
        Assert.Equal({"Shirt", "Trouser"}, L.Items.Cast(Of Windows.Forms.ListViewItem).Select(Function(I) I.Text).ToArray())
        Assert.Equal({"26.00", "17.50"}, Rows(L).Select(Function(R) R.Split("|"c)(7)).ToArray())
    End Sub

    <Fact>
    Public Sub OrderStatementsShowWhatIsStillPending()
        ' PO/1: 20 Shirt and 10 Trouser, MR/1 received 3 of each against it; SO/1: the same, DN/1 cleared 2 and 1.
        Dim L = Run("loadPurcOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both")
        Assert.Equal("Date|Vch. No.|Type|Party Name|Item Name| Main Unit|Order Qty.|Cleared Qty.|Pending Qty.|Main Price|Main Amount", Columns(L))
        Assert.Equal({"20-06-2024|PO/1|Fixed|Shyam and Sons|Shirt|Pcs|20.00|3.00|17.00|450.00|9,000.00", "||||Trouser|Pcs|10.00|3.00|7.00|800.00|8,000.00"}, Rows(L))
        Dim SalesOrders As String() = {"20-06-2024|SO/1|Fixed|Ram Traders|Shirt|Pcs|20.00|2.00|18.00|450.00|9,000.00", "||||Trouser|Pcs|10.00|1.00|9.00|800.00|8,000.00"}
        L = Run("loadSalesOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both")
        Assert.Equal(SalesOrders, Rows(L))
        Assert.Equal("||||||30.00|3.00|27.00|1,250.00|17,000.00", Totals(L))
        ' The parameter-wise statement lines up the same cells under its columns.
        L = Run("loadSalesOrderParameter", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 18, "Y", 21, "Both", 22, "Y")
        Assert.Equal(SalesOrders, Rows(L))
        ' Open orders only: SO/1 is a fixed order.
        Assert.Empty(Rows(Run("loadSalesOrderParameter", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 21, "Open Order", 22, "Y")))
        ' Open orders only: both are fixed orders.
        Assert.Empty(Rows(Run("loadPurcOrder", 0, "ALL", 3, "ALL", 6, "ALL", 9, "ALL", 12, "--All Series--", 13, F, 14, T, 15, "Name", 16, "Name", 17, "Main", 21, "Open Order")))
    End Sub

    <Fact>
    Public Sub BatchReportsFollowBatchB1()
        Dim L = Run("loadItemBatchNoStk", 0, T, 1, "ALL", 5, "ALL", 4, "Y", 12, "Y")
        Assert.Equal("Item Name|Location|Total Main Qty|Total Amt.|Batch No|Batch Main Qty|Amount", Columns(L))
        Assert.StartsWith("Shirt|Main Store|15.00|", Row(L, 0))
        Assert.Contains("|B-1|15.00|", Row(L, 0))
        ' With one description column, a batch entry whose Desc1 is NULL shows it blank.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        DatabaseHandles.Connection2.Execute("UPDATE BatchDetails SET Desc1 = NULL WHERE BatchNo = 'B-1'")
        Try
            AppGlobals.InventorySettings.udtInvBatchDet.NoOfDescription = 1
            L = Run("loadItemBatchNoStk", 0, T, 1, "ALL", 5, "ALL", 4, "Y", 17, "Y")
            Assert.Equal("Item Name|Location|Total Main Qty|Batch No|Batch Main Qty|Desc1", Columns(L))
            Assert.Equal("Shirt|Main Store|15.00|B-1|15.00|", Row(L, 0))
        Finally
            AppGlobals.InventorySettings = Inv
            DatabaseHandles.Connection2.Execute("UPDATE BatchDetails SET Desc1 = '' WHERE BatchNo = 'B-1'")
        End Try
        ' The same with stock valued first in, first out (costing method 0).
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V1 = 0 WHERE MasterCode = 6 AND MasterType = 6")
        Try
            Assert.Contains("|B-1|15.00|", Row(Run("loadItemBatchNoStk", 0, T, 1, "ALL", 5, "ALL", 4, "Y", 12, "Y"), 0))
        Finally
            DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V1 = 3 WHERE MasterCode = 6 AND MasterType = 6")
        End Try
        L = Run("loadBatchExp1", 2, "ALL", 5, "Name", 6, #6/30/2025#, 7, "Y", 8, "B-1")
        Assert.Equal({"Shyam and Sons|P/1||15-06-2024|20.00|0.00|0.00|0.00|01-05-2024|30-04-2025", "Ram Traders|S/1||16-06-2024|0.00|0.00|5.00|0.00|01-05-2024|30-04-2025"}, Rows(L))
        Assert.Empty(Rows(Run("loadBatchExp1", 2, "ALL", 5, "Name", 6, #6/30/2025#, 7, "Y", 8, "B-9")))
    End Sub

    <Fact>
    Public Sub CashFlowListsTheOtherSideOfCashVouchers()
        ' R/2 brought 1000 from Gita Stores into Petty Cash, PY/2 paid 400 of it to Shyam and Sons.
        Dim L = Run("loadCashFlowDetailsLst", 0, "Local Debtors", 1, F, 2, #7/1/2024#, 3, "INFLOW")
        Assert.Equal("Account|Cash In", Columns(L))
        Assert.Equal({"Gita Stores|1,000.00"}, Rows(L))
        Assert.Equal("Cash Inflow Details", Labels("LableHading").Text)
        L = Run("loadCashFlowDetailsLst", 0, "Local Debtors", 1, F, 2, #7/1/2024#, 3, "OUTFLOW")
        Assert.Equal("Account|Cash Out", Columns(L))
        Assert.Equal({"Shyam and Sons|400.00"}, Rows(L))
        L = Run("loadCashFlowLedger", 0, "Gita Stores", 1, F, 2, #7/1/2024#, 3, "INFLOW")
        Assert.Equal({"23-06-2024||R/2|Gita Stores|1,000.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadCashFlowLedger", 0, "Gita Stores", 1, #7/1/2024#, 2, #7/31/2024#, 3, "INFLOW")))
    End Sub

    <Fact>
    Public Sub TransactionReportsListTheVoucherLines()
        ' Amounts are the lines' taxable amounts (before GST): S/1 Shirt 3000 and Trouser 2000, SR/1 600, S/2 1400.
        Dim L = Run("loadParty_Transaction_Date_VchNo_Wise", 0, "Ram Traders", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Y", 14, "Y")
        Assert.Equal({"16-06-2024|S/1|Unit|7.00|714.29|5,000.00", "17-06-2024|SR/1|Unit|-1.00|600.00|-600.00"}, Rows(L))
        L = Run("loadItem_Transaction_Sales", 0, "Shirt", 1, "ALL", 4, "ALL", 7, F, 8, T)
        Assert.Equal({"16-06-2024|Ram Traders|S/1|5.00|Pcs|600.00|3,000.00", "17-06-2024|Ram Traders|SR/1|-1.00|Pcs|600.00|-600.00", "22-06-2024|Gita Stores|S/2|2.00|Pcs|700.00|1,400.00"}, Rows(L))
        Assert.Equal("|||6.00|||3,800.00", Totals(L))
        L = Run("loadItem_Transaction_Date_VchNo_Wise", 0, "Shirt", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Main", 14, "Y", 15, "Y", 16, "Y", 17, "Nett Sale")
        Assert.Equal({"16-06-2024|Ram Traders|S/1|Pcs|5.00|600.00|3,000.00", "17-06-2024|Ram Traders|SR/1|Pcs|-1.00|600.00|600.00", "22-06-2024|Gita Stores|S/2|Pcs|2.00|700.00|1,400.00"}, Rows(L).Select(Function(R) R.Substring(0, R.LastIndexOf("|"c))).ToArray())
        L = Run("loadItemPurchaseTrans", 0, "Shirt", 1, "ALL", 4, "ALL", 7, F, 8, T, 9, "Name", 10, "Main", 11, "Y", 12, "Y")
        Assert.Equal({"15-06-2024|Shyam and Sons|P/1|20.00|Pcs|450.00|9,000.00"}, Rows(L))
        L = Run("loadDateVchItemTransPurc", 0, "Shirt", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 12, "Name", 13, "Main", 14, "Y", 15, "Y")
        Assert.StartsWith("15-06-2024|Shyam and Sons|P/1|Pcs|20.00|450.00|9,000.00|", Row(L, 0))
        L = Run("loadDateVchPartyTransPurc", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, "Date-Wise", 9, F, 11, T, 13, "Main", 14, "Y")
        Assert.Equal({"15-06-2024|P/1|Shirt||Pcs|20.00|450.00|9,000.00", "15-06-2024|P/1|Trouser||Pcs|10.00|800.00|8,000.00", "17-06-2024|PR/1|Trouser||Pcs|-1.00|-800.00|800.00"}, Rows(L))
        L = Run("loadPartyPurchaseTrans", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, F, 8, T, 10, "Main", 12, "Y")
        Assert.Equal({"15-06-2024|P/1|Shirt||20.00|Unit |9,000.00", "15-06-2024|P/1|Trouser||10.00|Unit |8,000.00", "17-06-2024|PR/1|Trouser||-1.00|Unit |800.00"}, Rows(L))
        L = Run("loadParty_GroupTransaction_Sales", 0, F, 1, T, 2, "Main", 3, "Y", 4, Co.Code("Ram Traders"))
        Assert.Equal({"16-06-2024|S/1|7.00|Pcs|5,000.00", "17-06-2024|SR/1|-1.00|Pcs|-600.00"}, Rows(L))
        ' The sales list of the period, one row a voucher.
        L = Run("loadtempsalereport", 0, "Sale", 1, F, 2, T)
        Assert.Equal({"16-06-2024|S/1|Ram Traders|Main Store|Main Store|Shirt", "22-06-2024|S/2|Gita Stores|Main Store|Main Store|Shirt"}, Rows(L))
        Assert.Empty(Rows(Run("loadItem_Transaction_Sales", 0, "Shirt", 1, "ALL", 4, "ALL", 7, #7/1/2024#, 8, #7/31/2024#)))
    End Sub

    <Fact>
    Public Sub SaleAnalysesSumSalesAndReturns()
        ' Ram Traders: S/1 5 Shirt, 2 Trouser; SR/1 1 Shirt back. Gita Stores: S/2 2 Shirt.
        Dim L = Run("loadOneParty_AllItems", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal("Item Details|Unit|Nett Sale Qty|Nett Sale Amt|Avg Price|GST Amt (Sale)|GST Amt (sale Return)|No. of vch (sales)|No. of vch (sale Return)", Columns(L))
        Assert.Equal({"Shirt|Pcs|4.00", "Trouser|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        Assert.EndsWith("|360.00|72.00|1.00|1.00", Row(L, 0))
        L = Run("loadSalesOnePartyAllItemGroups", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.StartsWith("Garments|Unit|6.00|", Row(L, 0))
        L = Run("loadSalesOnePartyGroupAllItems", 0, "Local Debtors", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.Equal({"Kurta|Pcs|0.00", "Saree|Pcs|0.00", "Shirt|Pcs|6.00", "Stole|Pcs|0.00", "Trouser|Pcs|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(3))).ToArray())
        L = Run("loadOneItem_AllParties", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 14, "Y", 15, "Item Basic Amount")
        Assert.Equal({"Gita Stores;   |07AAACR1234A1Z5|2.00|1,400.00", "Ram Traders;12 Main Road   |07AAACR1234A1Z5|4.00|3,600.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        L = Run("loadSalesOneItemAllPartyGroups", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 12, "Y")
        Assert.StartsWith("Local Debtors|6.00|", Row(L, 0))
        L = Run("loadSalesOneItemGroupAllParties", 0, "Garments", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 14, "Y")
        Assert.Equal({"2.00", "6.00"}, Rows(L).Select(Function(R) R.Split("|"c)(2)).ToArray())
        L = Run("loadSalesOneItemGroupGroupParties", 0, "Local Debtors", 1, "Garments", 2, "N", 4, F, 5, T, 6, "Net Sale", 7, "Name", 8, "Y", 9, "Y", 10, "Y", 11, "Y", 12, "Y", 15, "Y")
        Assert.Equal({"2.00", "6.00"}, Rows(L).Select(Function(R) R.Split("|"c)(2)).ToArray())
        ' The lines of one party and item: S/2, shown in its alternate unit.
        L = Run("loadOnClickSalesAnalysis", 0, "Gita Stores", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Nett Sale", 7, "Y", 10, "Y", 11, "Item Basic Amount")
        Assert.Equal({"22-06-2024|S/2||2.00|Box|700.00|1,400.00|168.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadOnClickSalesAnalysis", 0, "Shyam and Sons", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Nett Sale", 7, "Y", 10, "Y", 11, "Item Basic Amount")))
    End Sub

    <Fact>
    Public Sub PeriodSalesSplitByMonthAndQuarter()
        ' June: Shirt 5 + 2 - 1 returned = 6, Trouser 2; with GST, Shirt 3360 + 1568 - 672.
        Dim L = Run("loadSalesItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "Y")
        Assert.Equal({"Shirt|||||6.00|4,256.00", "Trouser|||||2.00|2,240.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadSalesItemGroupWiseStandardQuarterly2", 0, "N", 2, "N", 3, "Y", 6, "Garments")
        Assert.Equal({"Shirt|Pcs|6.00|3,800.00|||||||6.00|3,800.00", "Trouser|Pcs|2.00|2,000.00|||||||2.00|2,000.00"}, Rows(L))
        L = Run("loadSalesPartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal({"Ram Traders|||||6.00|5,600.00", "Gita Stores|||||2.00|1,400.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal({"Ram Traders|6.00|5,600.00|||||||6.00|5,600.00", "Gita Stores|2.00|1,400.00|||||||2.00|1,400.00"}, Rows(L))
        L = Run("loadSalesPartyGroupWiseStandardDateRange2", 0, "N", 7, "Net Sale", 9, "Y", 10, Co.Code("Ram Traders"))
        Assert.Equal({"16-06-2024|S/1||Ram Traders|7.00|Pcs|5,000.00", "17-06-2024|SR/1||Ram Traders|-1.00|Pcs|-600.00"}, Rows(L).Select(Function(R) R.Substring(0, R.LastIndexOf("|"c))).ToArray())
        L = Run("LoadonclickPartywiseGrpMonthSaleAnalysis", 0, "Local Debtors", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Gita Stores|||||2.00", "Ram Traders|||||6.00", "Shyam and Sons|||||"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(6))).ToArray())
        L = Run("LoadonclickItemwiseGrpMonthSaleAnalysis", 0, "Garments", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal({"Shirt|Pcs|0.00|0.00|0.00|0.00|6.00", "Trouser|Pcs|0.00|0.00|0.00|0.00|2.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.Empty(Rows(Run("loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Sundry Creditors")))
    End Sub

    <Fact>
    Public Sub PurchaseAnalysesSumPurchasesAndReturns()
        ' Shyam and Sons: P/1 20 Shirt and 10 Trouser, PR/1 1 Trouser back; Hari Mills: P/2 5 Trouser.
        Dim L = Run("loadPurchaseOnePartyAllItemGroups", 0, "Shyam and Sons", 1, "N", 3, F, 4, T, 5, "Nett Purchase", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 10, "Y")
        Assert.StartsWith("Garments|Unit|₹ 29.00|", Row(L, 0))
        L = Run("loadPurchaseOneItemAllPartyGroups", 0, "Shirt", 1, "N", 3, F, 4, T, 5, "Nett Purchase", 6, "Name", 7, "Y", 8, "Y", 9, "Y", 12, "Y")
        Assert.Equal({"Local Debtors|20.00|9,000.00|450.00|1,080.00|0.00|1.00|0.00", "Sundry Creditors|0.00|0.00|0.00|0.00|0.00|0.00|0.00"}, Rows(L))
        L = Run("loadPurchaseItemGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 6, "Y", 7, "Y", 8, "Y", 9, "Nett Purchase", 10, "Y", 12, "Garments")
        Assert.Equal({"General|||0.00", "Shirt|6205|Pcs|20.00", "Trouser|6205|Pcs|14.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        L = Run("loadPurchaseItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "Y")
        Assert.Equal({"Shirt|||||20.00|9,000.00", "Trouser|||||15.00|11,750.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadPurchaseItemGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 6, "Garments")
        Assert.Equal({"Shirt|Pcs|20.00|9,000.00|||||||20.00|9,000.00", "Trouser|Pcs|15.00|11,750.00|||||||15.00|11,750.00"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 5, "Y", 7, "Nett Purchase", 8, "Y", 10, "Local Debtors")
        Assert.Equal({"Shyam and Sons|Unit|29.00|17,800.00|1.00|1.00"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardDateRange22", 0, "N", 2, F, 3, T, 5, "Y", 6, "N", 7, "Nett Purchase", 8, "Y")
        Assert.Equal({"Cash-in-Hand|Unit|0.00|0.00|0.00", "Sundry Creditors|Unit|5.00|3,750.00|1.00"}, Rows(L))
        L = Run("loadPurchasePartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Sundry Creditors")
        Assert.Equal({"Hari Mills|||||5.00|3,750.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        L = Run("loadOnClickPurchaseAnalysis", 0, "Hari Mills", 1, "Trouser", 2, "N", 4, F, 5, T, 6, "Nett Purchase", 7, "Y", 10, "Y")
        Assert.Equal({"24-06-2024|P/2||5.00|Box|750.00|3,750.00|450.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadPurchasePartyGroupWiseStandardDateRange2", 0, "N", 2, F, 3, T, 5, "Y", 7, "Nett Purchase", 8, "Y", 10, "Cash-in-Hand")))
    End Sub

    <Fact>
    Public Sub FreeQuantityDetailsSplitEachPartysItems()
        Dim L = Run("loadFreeQtyDetailsPartyWise", 0, "ALL", 3, "ALL", 6, F, 7, T, 8, "Name", 9, "Y", 10, "Main", 11, "Y")
        Assert.Equal({"Gita Stores|Shirt|Pcs|||2.00|", "Hari Mills|Trouser|Pcs|5.00|||", "Ram Traders|Shirt|Pcs|1.00||7.00|", "|Trouser|Pcs|||3.00|",
                      "Shyam and Sons|Shirt|Pcs|23.00|||", "|Trouser|Pcs|13.00||1.00|"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.StartsWith("|||42.00||13.00|", Totals(L))
    End Sub

    <Fact>
    Public Sub SalesmanCommissionComesFromThePartysSalesman()
        ' S/2 to Gita Stores, whose salesman Mohan earns 2.5% of its 1400.
        Dim L = Run("loadOnEntersalesmanitemwisedetails", 0, "ONE", 1, "Mohan", 2, F, 3, T, 4, "Y", 5, "Y", 6, "Main", 7, Co.Code("Shirt"), 8, "ALL", 9, "ALL")
        Assert.Equal({"22-06-2024||S/2|Gita Stores|Shirt|35.00|Mohan|Saleman1|0.00|2.00|Pcs|2.50|35.00"}, Rows(L))
        L = Run("LoadSalemanItemWise", 0, "ALL", 3, F, 4, T, 5, "Y", 6, "Y")
        Assert.Equal({"******* Shirt *******||", "Mohan|1,400.00|35.00", "Total||35.00", "||"}, Rows(L))
        L = Run("LoadSalemanVchItemWise", 0, "ALL", 2, F, 3, T)
        Assert.Equal({"******* Mohan *******|", "Shirt|35.00", "Total|35.00", "|"}, Rows(L))
        L = Run("LoadOnEnterSalemanComReport", 0, "Shirt", 3, "Mohan", 4, F, 5, T)
        Assert.Equal({"22-06-2024|S/2||1,400.00|Precentage|2.50|35.00"}, Rows(L))
        ' Sales left out: nothing else carries a salesman.
        Assert.Empty(Rows(Run("LoadSalemanItemWise", 0, "ALL", 3, F, 4, T, 5, "N", 6, "N")))
    End Sub

    <Fact>
    Public Sub TaxReportsReadTheGstSummary()
        Dim L = Run("LoadTaxRateWiseOutputTaxdet", 0, F, 1, T, 2, "12")
        Assert.Equal({"16-06-2024||S/1|Ram Traders|5,000.00|0.00|300.00|300.00", "17-06-2024||SR/1|Ram Traders|-600.00|0.00|-36.00|-36.00", "22-06-2024||S/2|Gita Stores|1,400.00|0.00|84.00|84.00"}, Rows(L))
        L = Run("LoadHSNWiseSummaryDet", 0, "Inward", 1, "ALL", 4, F, 5, T, 6, "Main", 7, Co.Code("Pcs"), 8, "6205", 9, "Y", 10, "Master", 11, "Y", 12, "12", 13, "B2B")
        Assert.Equal({"15-06-2024|P/1|Shirt|20.00|10,080.00|9,000.00|12.00|0.00|540.00|540.00|1,080.00", "15-06-2024|P/1|Trouser|10.00|8,960.00|8,000.00|12.00|0.00|480.00|480.00|960.00",
                      "17-06-2024|PR/1|Trouser|1.00|896.00|800.00|12.00|0.00|48.00|48.00|96.00", "24-06-2024|P/2|Trouser|5.00|4,200.00|3,750.00|12.00|0.00|225.00|225.00|450.00"}, Rows(L))
        Assert.Empty(Rows(Run("LoadTaxRateWiseOutputTaxdet", 0, F, 1, T, 2, "18")))
    End Sub

    <Fact>
    Public Sub CommonMistakesFindFaultsInMasters()
        Dim L = Run("LoadAccountCommonMistake")
        Assert.Contains("1|Hari Mills|GSTIN length is less than 15", Rows(L))
        Assert.Contains("Shiv Traders|State is not Match With GSTIN", Rows(L).Last())
        Assert.Equal({"1|Dozen|UQC is not specified"}, Rows(Run("LoadUnitCommonMistake")))
        Assert.Equal({"1|Goa|State Code is not specified"}, Rows(Run("LoadStateCommonMistake")))
        ' Every item's HSN code is described.
        Assert.Empty(Rows(Run("LoadItemCommonMistake")))
        L = Run("LoadPartyInvalidGstin")
        Assert.Equal({"1|Hari Mills|Delhi|07AAACH1234H1Z|GSTIN must have 15 characters", "2|Shiv Traders|Delhi|27AAACS1234S1Z1|State code 27 does not match the state Delhi"}, Rows(L))
    End Sub

    <Fact>
    Public Sub VoucherListsShowTheirLines()
        Dim L = Run("loadMatIssueListQC", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "N", 9, "N", 10, "N", 11, "N")
        Assert.Equal({"18-06-2024|DN/1|Ram Traders|07AAACR1234A1Z5|Main Store|Shirt|2.00|Pcs|600.00|1,200.00", "||| | |Trouser|1.00|Pcs|1,000.00|1,000.00"}, Rows(L))
        ' The bills to settle: S/1 5000 + GST 600 + packing 100, S/2 1400 + 168.
        L = Run("LoadUpdateSettlement", 0, "Sales", 1, "--All Series--", 2, F, 3, T, 4, "All")
        Assert.Equal({"16-06-2024|S/1|Ram Traders|5,700.00", "22-06-2024|S/2|Gita Stores|1,568.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(4))).ToArray())
        Assert.Empty(Rows(Run("LoadUpdateSettlement", 0, "Purchase Return", 1, "--All Series--", 2, #7/1/2024#, 3, #7/31/2024#, 4, "All")))
    End Sub

    <Fact>
    Public Sub AuditTrailsListEachEntryWithItsLines()
        ' S/2 added (1568) then modified (1680), P/2 added; the inventory one shows the line's
        ' signed quantity and the voucher's amount now.
        Dim L = Run("loadAuditTrailRep", 0, "All", 1, F, 2, T)
        Assert.Equal({"DESK-1|Admin|22-06-2024 10:20|Add||Main|S/2|22-06-2024|Gita Stores|Shirt|2.00|Pcs|700.00|1,400.00||1,568.00",
                      "DESK-1|Admin|23-06-2024 16:40|Modify||Main|S/2|22-06-2024|Gita Stores|Shirt|2.00|Pcs|700.00|1,400.00|1,568.00|1,680.00",
                      "DESK-1|Admin|24-06-2024 11:00|Add||Main|P/2|24-06-2024|Hari Mills|Trouser|5.00|Pcs|750.00|3,750.00||4,200.00"}, Rows(L))
        Assert.Equal({"P/2"}, Rows(Run("loadAuditTrailRep", 0, "Added Entries", 1, #6/24/2024#, 2, T)).Select(Function(R) R.Split("|"c)(6)).ToArray())
        L = Run("loadAuditTrailRepInv", 0, "ALL", 2, "Modified Entries", 3, F, 4, T, 5, "Y", 6, "Sales")
        Assert.Equal({"DESK-1|Admin|23-06-2024 16:40|Modify||Main|S/2|22-06-2024|Gita Stores|Shirt|-2.00|Pcs|-700.00|1,400.00|1,568.00|1,680.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadAuditTrailRepInv", 0, "ALL", 2, "All", 3, F, 4, T, 5, "Y", 6, "Purchase Return")))
        Assert.Empty(Rows(Run("loadAuditTrailRep", 0, "Deleted Entries", 1, F, 2, T)))
    End Sub

    <Fact>
    Public Sub MasterApprovalListsTheMastersWaiting()
        Assert.Equal({"Account|Gita Stores|Local Debtors|0.00|Verified|Admin|21-06-2024 09:30"}, Rows(Run("loadMasterApproval", 1, "To Be Approved")))
        Assert.Equal({"Account|Hari Mills|Sundry Creditors|0.00|UnVerified|Admin|21-06-2024 09:45"}, Rows(Run("loadMasterApproval", 1, "To Be Verified")))
        Assert.Empty(Rows(Run("loadMasterApproval", 1, "Approved")))
        ' Masters whose approval is not required have no approval record: listed without creator and time.
        Dim L = Rows(Run("loadMasterApproval", 1, "Approval Not Required"))
        Assert.Contains("Account|Ram Traders|Local Debtors|1,500.00 Dr|Not Required||", L)
        Assert.Contains("Item|Shirt|Garments|0.00|Not Required||", L)
    End Sub

    <Fact>
    Public Sub RequisitionWorkOrderAndPackingListsShowTheirLines()
        Dim L = Run("loadPurchRequisitionList", 0, "--All Series--", 1, F, 2, T, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y")
        Assert.Equal("Date|Vch No|Party Name|GST No.|Material Centre|Item Name|Qty|Unit|Price|Amount", Columns(L))
        Assert.Equal({"25-06-2024|PRQ/1|Shyam and Sons|07AAACR1234A1Z5|Main Store|Trouser|4.00|Pcs|800.00|3,200.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadPurchRequisitionList", 0, "--All Series--", 1, #7/1/2024#, 2, #7/31/2024#, 3, "Name", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "Y", 9, "Y", 10, "Y", 11, "Y")))
        ' WO/1: Shirt generated, Trouser consumed.
        L = Run("loadWorkOrderListDetail", 0, Co.Code("WO/1"), 2, "WO/1", 3, "Name", 4, "Name", 6, "Y", 7, "Y", 8, "Y", 9, "Y")
        Assert.Equal({"Stitching|In-House|Output Goods|Shirt|Main Store||6.00|Pcs||", "Stitching|In-House|Input Goods|Trouser|Main Store|3.00||Pcs||"}, Rows(L))
        Assert.Equal("|||||3.00|6.00|||", Totals(L))
        ' The packing register: PL/1, not packed yet.
        L = Run("LoadPackingRegister", 0, F, 1, T, 2, "Y", 3, "Y", 4, "Y", 5, "Y", 6, "--All Series--")
        Assert.Equal({"23-06-2024|PL/1|Gita Stores|Shirt|2.00|1,400.00|UnPacked"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.Empty(Rows(Run("LoadPackingRegister", 0, #7/1/2024#, 1, #7/31/2024#, 2, "Y", 3, "Y", 4, "Y", 5, "Y", 6, "--All Series--")))
    End Sub

    <Fact>
    Public Sub PhysicalStockIsSetAgainstTheBooks()
        ' PS/1 counted 25 Shirt in Main Store, which holds 22 (10 + 20 - 5 + 1 - 2 + 3 - 4 + 1 - 2),
        ' and 5 Red Kurta of the 6 opened.
        Dim L = Run("LoadPSTSummaryWithStock", 0, F, 1, T, 2, T, 3, "Item Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "ALL", 11, "Main")
        Assert.Equal("Item Name|Group|Location|PST Stock|Unit|Book Stock (Main)|Difference (Main)", Columns(L))
        Assert.Equal({"Shirt|Garments|Main Store|25.00|Pcs|22.00|3.00"}, Rows(L))
        L = Run("LoadPSTSummaryWithStock", 0, F, 1, T, 2, T, 3, "Parameter Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "ALL", 11, "Main")
        Assert.Equal({"Kurta|Kurtas|Main Store|Red|5.00|Pcs|6.00|-1.00"}, Rows(L))
        ' Missing from the count: Trouser, and Kurta's 4 Blue and the 5 Green PD/7 made.
        Assert.Equal({"Trouser|Garments|Main Store|17.50|Pcs"}, Rows(Run("LoadItemsMissingInPST", 0, F, 1, T, 2, T, 3, "Item Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Main")))
        Assert.Equal({"Kurta|Kurtas|Main Store|Blue|4.00|Pcs", "Kurta|Kurtas|Main Store|Green|5.00|Pcs"}, Rows(Run("LoadItemsMissingInPST", 0, F, 1, T, 2, T, 3, "Parameter Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Main")))
        ' By barcode: PS/1 found Saree U-1, U-2 is missing.
        Assert.Equal({"Saree|Sarees|Main Store|U-1||1.00|Pcs|1.00|0.00"}, Rows(Run("LoadPSTSummaryWithStock", 0, F, 1, T, 2, T, 3, "UBC Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "ALL", 11, "Main")))
        Assert.Equal({"Saree|Sarees|Main Store|U-2||1.00|Pcs"}, Rows(Run("LoadItemsMissingInPST", 0, F, 1, T, 2, T, 3, "UBC Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Main")))
        ' By batch: 6 of Stole's 7 in B-9 counted.
        Assert.Equal({"Stole|Stoles|Main Store|B-9||6.00|Pcs|7.00|-1.00"}, Rows(Run("LoadPSTSummaryWithStock", 0, F, 1, T, 2, T, 3, "Parameter Batch Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "ALL", 11, "Main")))
        ' Nothing counted in May.
        Assert.Empty(Rows(Run("LoadPSTSummaryWithStock", 0, #5/1/2024#, 1, #5/31/2024#, 2, T, 3, "Item Wise", 4, "Name", 5, "Y", 6, "Y", 7, "Y", 8, "ALL", 11, "Main")))
    End Sub

    <Fact>
    Public Sub WorkOrderStatementsShowWhatIsStillToMake()
        ' WO/1's 6 Shirt by Stitching, 2 of them made by SJ/1: 4 pending.
        Dim Lines As String() = {"18-06-2024|WO/1|WO/1||Pcs|6.00|||", "19-06-2024|SJ/1|SJ/1||Pcs|||2.00|4.00"}
        Dim L = Run("loadWorkOrderStatementdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N")
        Assert.Equal("Date|Ref. No.|W.O. No.|Vch. Type|Unit|Generated Qty|Consumed Qty|Adj. Qty|Pending Qty", Columns(L))
        Assert.Equal(Lines, Rows(L))
        Assert.Equal("|||||6.00||2.00|4.00", Totals(L))
        ' By its tracking ID.
        L = Run("loadTrackingnowiseStatementdet", 0, "TR-1", 1, Co.Code("Shirt"), 2, Co.Code("Stitching"), 3, 0, 4, F, 5, T, 7, "Main", 8, "N")
        Assert.Equal({"18-06-2024|WO/1||WO/1|Pcs|6.00|||", "19-06-2024|SJ/1||SJ/1|Pcs|||2.00|4.00"}, Rows(L))
        ' The work order report, and the adjustments of its reference.
        L = Run("loadWorkOrderReportdet", 0, "Shirt", 1, "WO/1", 2, "Date-Wise", 4, F, 6, T, 7, "Name", 8, "Main", 9, "Date", 10, "Output Goods", 11, "N", 12, "N", 13, "Stitching")
        Assert.Equal({"18-06-2024|WO/1|Stitching|Pcs|Output Goods|6.00|2.00|4.00"}, Rows(L))
        L = Run("loadWorkOrderReportAdjdet", 0, "Shirt", 1, 5, 2, "Date-Wise", 4, F, 6, T, 7, "Name", 8, "Main", 9, "Date", 10, "Output Goods", 11, "N", 12, "N", 13, "Stitching")
        Assert.Equal({"18-06-2024|WO/1||Pcs|Output Goods|6.00||", "19-06-2024|SJ/1||Pcs|Output Goods||2.00|4.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadWorkOrderReportdet", 0, "Shirt", 1, "WO/1", 2, "Date-Wise", 4, F, 6, T, 7, "Name", 8, "Main", 9, "Date", 10, "Input Goods", 11, "N", 12, "N", 13, "Stitching")))
        ' The history of WO/1's first line.
        L = Run("loadWorkOrderNoWiseStatementDetail", 0, Co.Code("WO/1"), 1, 1, 2, 0, 3, 1)
        Assert.Equal({"WO/1|18-06-2024|WO/1||Shirt||6.00", "SJ/1|19-06-2024|SJ/1||Shirt||-2.00"}, Rows(L))
        ' ST/1's 4 Shirt sent for Stitching, 1 back by S/2: 3 pending.
        L = Run("loadPendingStockTransferReportdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "ST/1", 8, 0, 9, "N")
        Assert.Equal({"19-06-2024|ST/1|ST/1||Pcs|4.00|||", "22-06-2024|S/2|S/2||Pcs|||1.00|3.00"}, Rows(L))
        Assert.Empty(Rows(Run("loadPendingStockTransferReportdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N")))
    End Sub

    <Fact>
    Public Sub JobWorkPendencyFollowsTheWorkOrdersProcess()
        ' WO/1 makes 6 Shirt by bill of material Shirt Kit; its Stitching carries tracking ID TR-1.
        Dim L = Run("loadTrackingNoJobCardJobWorkPedency", 0, "ALL", 3, "ALL", 6, F, 7, T)
        Assert.Equal({"18-06-2024|WO/1|Shirt Kit|Shirt|Pcs|6.00"}, Rows(L))
        ' Its Kurta line carries no tracking ID.
        Assert.Equal({"Stitching|", "Stitching|TR-1"}, Rows(Run("loadTrackingNoJobCardJobWorkPedencyProcess", 0, Co.Code("WO/1"))))
        L = Run("loadTrackingNoJobCardJobWorkPedencyProcessDetails", 0, Co.Code("WO/1"), 1, Co.Code("Stitching"), 2, "TR-1")
        Assert.Equal({"18-06-2024||WO/1|WO/1|Shirt|Pcs|6.00||2.00|4.00", "19-06-2024||SJ/1|SJ/1|Shirt|Pcs|||2.00|"}, Rows(L).Take(2).ToArray())
        Assert.Empty(Rows(Run("loadTrackingNoJobCardJobWorkPedency", 0, "ALL", 3, "ALL", 6, #7/1/2024#, 7, #7/31/2024#)))
        Assert.Empty(Rows(Run("loadWorkOrderStatementdet", 0, "Trouser", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N")))
    End Sub

    <Fact>
    Public Sub ParameterStatementsShowEachReferencesColour()
        ' ST/1's 3 Red Kurta, 1 back by S/2; WO/1's 2 Blue Kurta, 1 made by SJ/1. The adjustment
        ' details show the adjusted quantity as the reference holds it (out of it, negative).
        Dim L = Run("loadPendingStockTransferReportParadet", 0, "Kurta", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "ST/1", 8, 0, 9, "N")
        Assert.Equal("Date|Ref. No.|W.O. No.|Vch. Type|P1(Colour)|Unit|Generated Qty|Consumed Qty|Adj. Qty|Pending Qty", Columns(L))
        Assert.Equal({"19-06-2024|ST/1|ST/1||Red|Pcs|3.00|||", "22-06-2024|S/2|S/2||Red|Pcs|||1.00|2.00"}, Rows(L))
        L = Run("loadPendingOneStockTransferReportParadet", 0, "Kurta", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "ST/1", 8, 0, 9, "N")
        Assert.Equal({"19-06-2024|ST/1|ST/1||Red|Pcs|3.00||0.00|0.00", "22-06-2024|S/2|S/2||Red|Pcs|||1.00|2.00"}, Rows(L))
        L = Run("loadPendingStockTransferReportParaAdjdet", 0, "Kurta", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "ST/1", 8, 0, 9, "N", 10, 7)
        Assert.Equal({"19-06-2024|ST/1|ST/1||Red|Pcs|3.00", "22-06-2024|S/2|S/2||Red|Pcs|||-1.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(If(R.StartsWith("19"), 7, 9)))).ToArray())
        L = Run("loadWorkOrderStatementParaAdjdet", 0, "Kurta", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N", 10, 8)
        Assert.Equal({"18-06-2024|WO/1|WO/1||Blue|Pcs|2.00", "19-06-2024|SJ/1|SJ/1||Blue|Pcs|||-1.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(If(R.StartsWith("18"), 7, 9)))).ToArray())
        ' WO/1 holds no transfer reference.
        Assert.Empty(Rows(Run("loadPendingStockTransferReportParadet", 0, "Kurta", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N")))
        Assert.Equal({"19-06-2024|ST/1|ST/1||Pcs|4.00", "22-06-2024|S/2|S/2||Pcs|||-1.00"}, Rows(Run("loadPendingStockTransferReportAdjdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "ST/1", 8, 0, 9, "N", 10, 6)).Select(Function(R) String.Join("|", R.Split("|"c).Take(If(R.StartsWith("19"), 6, 8)))).ToArray())
        Assert.Equal({"18-06-2024|WO/1|WO/1||Pcs|6.00", "19-06-2024|SJ/1|SJ/1||Pcs|||-2.00"}, Rows(Run("loadWorkOrderStatementAdjdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, F, 3, T, 4, "Name", 5, "Main", 6, "Date", 7, "WO/1", 8, 0, 9, "N", 10, 5)).Select(Function(R) String.Join("|", R.Split("|"c).Take(If(R.StartsWith("18"), 6, 8)))).ToArray())
    End Sub

    <Fact>
    Public Sub OpenJobCardsListTheOpeningCardsAndWhatTheyHold()
        Dim L = Run("LoadOJCOpeningVch", 0, "ALL", 3, T, 4, "Main", 5, "N", 6, "Y")
        Assert.Equal({"01-04-2024|OJC/1|Shirt|Ram Traders|5|Pcs"}, Rows(L))
        L = Run("LoadOJCOpeningRef", 0, "ALL", 3, "ALL", 6, #4/1/2024#, 7, T, 8, "Main", 9, "N")
        Assert.Equal("Dated|DueDate|Job Card Number|Refcode|RefNo.|Party Name|Item Name|Bin|Process|BCN|LotNO.|TrackingID|Main Qty.|Main Unit|Amount", Columns(L))
        Assert.Equal({"01-04-2024|30-06-2024|OJC/1|9|OJC/1|Ram Traders|Trouser|Rack A|Stitching||L-1||4|Pcs|3200"}, Rows(L))
        Assert.Empty(Rows(Run("LoadOJCOpeningRef", 0, "ONE", 2, "Gita Stores", 3, "ALL", 6, #4/1/2024#, 7, T, 8, "Main", 9, "N")))
        Assert.Empty(Rows(Run("LoadOJCOpeningVch", 0, "ALL", 3, #3/31/2024#, 4, "Main", 5, "N", 6, "Y")))
        ' The job card status lays out its columns; the first commit lists no rows in it.
        Assert.Equal("Date|Vch No.|Item Name|Qty.|Unit", Columns(Run("loadOpenJobCardSatusReportDet", 0, 9001, 2, "Main")))
    End Sub

    <Fact>
    Public Sub StagewiseProductionFollowsEachLot()
        ' PD/7 made lot L-7, 5 Kurta, out of 4 Trouser; nothing has moved it on yet.
        Dim L = Run("Custom_forStagewiseProduction2", 0, "Y", 1, "L-7", 2, F, 3, T)
        Assert.Equal({"L-7|24-06-2024|Trouser|4.00|Kurta|Pcs|5.00"}, Rows(L).Select(Function(R) String.Join("|", R.Split("|"c).Take(7))).ToArray())
        Assert.Empty(Rows(Run("Custom_forStagewiseProduction2", 0, "Y", 1, "L-8", 2, F, 3, T)))
    End Sub

    ''' <summary>The footer's cells up to the list's last column, joined by "|".</summary>
    Private Function Totals(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", Footer.Take(List.Columns.Count))
    End Function
End Class

''' <summary>
''' SalesmanReports' ParameterRepModule on the library example's company (CompanyFixture.MakeWorking)
''' with items kept by parameter (colour, size) and barcode, opened (type 0), bought and sold through SaveInvVoucher's
''' parameter lines; the settings screen's rows (two parameters, MRP and one sale price) by SQL.
''' </summary>
Public Class ParameterRepModuleTests
    Implements IDisposable
    Private ReadOnly Fx As New CompanyFixture

    Public Sub Dispose() Implements IDisposable.Dispose
        Fx.Dispose()
    End Sub

    <Fact>
    Public Sub BarcodeStockGoesIntoPSTByType()
        Dim Co As New MastersFixture.MastersCompany With {.Config = Fx.Config, .Code = Fx.MakeWorking()}
        Dim C As MasterConfig = Co.Config
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET V25 = 2, V26 = 1 WHERE MasterCode = 6 AND MasterType = 6")
        DatabaseHandles.Connection2.Execute("UPDATE Configuration2 SET B62 = -1, B63 = -1 WHERE MasterCode = 6 AND MasterType = 5")
        C.DeActivateAddOn() : Fx.Activate()
        ' The working file the fixture's TmpDatabase made, open again after the company's reopening.
        If ReportConnection.State = 0 Then ReportConnection.Open()
        Dim Unit As New MasterConfig.udtMasterUnit With {.Name = "Pcs", .PrintName = "Pcs"}
        Assert.Equal("Saved", C.SetUnitMaster(Unit, "Admin")) : Co.Code("Pcs") = C.AfterSaveMasterCode
        Dim Grp As New MasterConfig.udtMasterItemGrp With {.Name = "Garments", .PrimaryGrp = True}
        Assert.Equal("Saved", C.SetItemGrpMaster(Grp, "Admin")) : Co.Code("Garments") = C.AfterSaveMasterCode
        For Each Name As String In {"Shirt", "Jeans", "Cap"}
            Dim Itm As New MasterConfig.udtMasterItem With {.Name = Name, .PrintName = Name, .UnderGrp = Co.Code("Garments"), .MainUnit = Co.Code("Pcs"),
                                                         .TaxCategory = Co.Code("GST 12%"), .MaintainStk = True, .ParameterDet = True}
            Assert.Equal("Saved", C.SetItemMaster(Itm, "Admin")) : Co.Code(Name) = C.AfterSaveMasterCode
        Next
        Dim Party As New MasterConfig.udtMasterAcc With {.Name = "Ravi Traders", .PrintName = "Ravi Traders", .UnderGrp = 117}
        Assert.Equal("Saved", C.SetAccountMaster(Party, "Admin")) : Co.Code("Ravi Traders") = C.AfterSaveMasterCode
        Dim Shop As New MasterConfig.udtMasterMC With {.Name = "Shop", .PrintName = "Shop", .Group = Co.Code("General")}
        Assert.Equal("Saved", C.SetMCMaster(Shop, "Admin")) : Co.Code("Shop") = C.AfterSaveMasterCode
        ' Each line's parameter lines: colour, size, barcode, quantity, MRP, sale price 1. P/1 (10-Jun)
        ' buys 3 Red M and 2 Blue L Shirts and 4 Black 32 Jeans; P/2 (12-Jun) 5 Grey Free Caps into
        ' Shop; S/1 (15-Jun) sells 3 Red M and 4 Blue L Shirts and 1 Jeans; S/2 (25-Jun, after the
        ' report date) 2 Jeans. O/1, an opening (type 0) on the books' first day, 4 Green S Shirts.
        Dim P As Func(Of String, String, String, Double, Double, Double, NewMasterService.udtItmParameterDetails) =
            Function(Colour, Size, BCN, Qty, MRP, SP) New NewMasterService.udtItmParameterDetails With {.Para1 = Colour, .Para2 = Size, .BCN = BCN, .MainQty = Qty, .MRP = MRP, .SalePrice1 = SP}
        For Each V As Object() In {New Object() {PURCHASE, "P/1", #6/10/2024#, New Object() {"Shirt", 5.0, 500.0, P("Red", "M", "SH-RM", 3, 799, 699), P("Blue", "L", "SH-BL", 2, 849, 749)},
                                                 New Object() {"Jeans", 4.0, 900.0, P("Black", "32", "JN-B32", 4, 1499, 1299)}},
                                   New Object() {PURCHASE, "P/2", #6/12/2024#, New Object() {"Cap", 5.0, 200.0, P("Grey", "Free", "CP-GF", 5, 399, 349)}},
                                   New Object() {SALE, "S/1", #6/15/2024#, New Object() {"Shirt", 7.0, 700.0, P("Red", "M", "SH-RM", -3, 0, 0), P("Blue", "L", "SH-BL", -4, 0, 0)},
                                                 New Object() {"Jeans", 1.0, 1300.0, P("Black", "32", "JN-B32", -1, 0, 0)}},
                                   New Object() {SALE, "S/2", #6/25/2024#, New Object() {"Jeans", 2.0, 1300.0, P("Black", "32", "JN-B32", -2, 0, 0)}},
                                   New Object() {0, "O/1", #4/1/2024#, New Object() {"Shirt", 4.0, 500.0, P("Green", "S", "SH-GS", 4, 899, 799)}}}
            Dim Items As Object()() = V.Skip(3).Cast(Of Object()).ToArray()
            Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, V(0), V(1), V(2), If(V(0) = 0, 0, Co.Code("Ravi Traders")), If(V(0) = 0, 0, Co.Code(If(V(0) = SALE, "Local Sale", "Local Purchase"))),
                                                                                                Items.Select(Function(L) New Object() {Co.Code(L(0)), L(1), L(2)}).ToArray(), Nothing)
            For I As Integer = 0 To Items.Length - 1
                H.GridInfo(I).udtVchItemMCBinRef(0).udtItmParameterRef = Items(I).Skip(3).Cast(Of NewMasterService.udtItmParameterDetails).ToArray()
            Next
            If V(1) = "P/2" Then H.MatCent = Co.Code("Shop") : H.GridInfo(0).MatCentCode = H.MatCent : H.GridInfo(0).udtVchItemMCBinRef(0).MCCode = H.MatCent
            Call New InventryVoucherUDT().SaveInvVoucher(H, V(0), Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Next
        Dim Runner As New ReportRunner
        ' Type, then any filters that differ from all items, all stores, closing balance to 20-Jun.
        Dim PST As Func(Of Integer, Object(), String()) = Function(Type As Integer, Filters As Object())
                                                     Runner.Run("ParameterRepModule", "barCode_onEnterPST", New Object() {0, "ALL", 3, "ALL", 6, "ALL", 9, #6/20/2024#, 10, "Name", 11, "Main", 20, "Closing Bal.", "type", Type}.Concat(Filters).ToArray())
                                                     Dim Rs As ADODB.Recordset = ReportConnection.Execute("SELECT ItemCode, ItemGrp, MCCode, MainUnit, Para1, Para2, BCN, MainQty, MRP, SP1, SP2 FROM PST ORDER BY BCN")
                                                     Dim Rows As New List(Of String)
                                                     While Not Rs.EOF
                                                         Rows.Add(String.Join("|", Enumerable.Range(0, 11).Select(Function(F) CStr(Rs.Fields(F).Value))))
                                                         Rs.MoveNext()
                                                     End While
                                                     Return Rows.ToArray()
                                                 End Function
        ' To 20-Jun: Red M 3 - 3 = 0 (never written), Blue L 2 - 4 = -2, Jeans 4 - 1 = 3 (S/2 comes
        ' later), Caps 5, Green S 4 (O/1); each at its purchase's or opening's MRP and sale price; the centre the filter names (ALL: 201).
        Dim Line As Func(Of String, Long, String, String) = Function(Item, MC, Rest) Co.Code(Item) & "|" & Co.Code("Garments") & "|" & MC & "|" & Co.Code("Pcs") & "|" & Rest
        Dim Cap As String = Line("Cap", 201, "Grey|Free|CP-GF|5|399|349|0"), Jeans As String = Line("Jeans", 201, "Black|32|JN-B32|3|1499|1299|0")
        Dim Green As String = Line("Shirt", 201, "Green|S|SH-GS|4|899|799|0")
        Assert.Equal({Cap, Jeans, Green}, PST(1, {}))
        Assert.Equal({Cap, Jeans, Line("Shirt", 201, "Blue|L|SH-BL|-2|849|749|0"), Green}, PST(3, {}))
        ' The opening as on its own day: its 4 Shirts at its MRP and sale price.
        Assert.Equal({Green}, PST(3, {0, "ONE", 2, "Shirt", 9, #4/1/2024#, 20, "Opening Bal."}))
        ' The opening before 20-Jun (any choice but closing) is the same stock, and keeps to the
        ' item and the store asked for: Jeans alone; in Shop, the Caps alone, under Shop.
        Assert.Equal({Jeans}, PST(3, {0, "ONE", 2, "Jeans", 20, "Opening Bal."}))
        Assert.Equal({Line("Cap", Co.Code("Shop"), "Grey|Free|CP-GF|5|399|349|0")}, PST(3, {3, "ONE", 5, "Shop", 20, "Opening Bal."}))
    End Sub
End Class

''' <summary>Sale analyses of an item group's parties, on MixReportCompany.</summary>
Public Class ItemGroupPartySalesTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub EachPartyOfTheItemGroupHasItsOwnNetAmount()
        ' GSTSummary's amounts with tax: Gita Stores 1400 + 168; Ram Traders 5000 - 600 + 600 - 72.
        Dim L As Windows.Forms.ListView = R.Run("MixReport", "loadSalesOneItemGroupGroupParties", 0, "Local Debtors", 1, "Garments", 2, "N", 4, #6/1/2024#, 5, #6/30/2024#, 6, "Net Sale", 7, "Name", 8, "N", 9, "N", 10, "Y", 15, "Y")
        Assert.Equal({"Gita Stores|2.00|1,568.00|784.00", "Ram Traders|6.00|4,928.00|821.33"}, Rows(L))
    End Sub
End Class

''' <summary>The grouped stock detail from a from-date inside the month, on MixReportCompany.</summary>
Public Class StockDetailPeriodTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub AmountsInAndOutCountOnlyThePeriod()
        ' From 20-Jun: in P/2's 5 Trouser (3750), out S/2's 2 Shirt (1400); what came and went before stays out.
        Dim L = R.Run("MixReport", "loadClosingStockGroupedDetail_Old", 0, "ALL", 2, "ALL", 5, #6/20/2024#, 6, #6/30/2024#, 7, "Y")
        Assert.StartsWith("Garments|15.50|8,900.00|5.00|3,750.00|2.00|1,400.00|", Row(L, 0))
        L = R.Run("MixReport", "loadClosingStockGroupedDetail1", 0, "ALL", 2, "ALL", 5, #6/20/2024#, 6, #6/30/2024#, 7, "Y", 8, Co.Code("Garments"))
        Assert.Equal({"Shirt|10.00|4,500.00|0.00|0.00|2.00|1,400.00", "Trouser|5.50|4,400.00|5.00|3,750.00|0.00|0.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(7))).ToArray())
    End Sub
End Class

''' <summary>
''' The work order report with adjustment details, on MixReportCompany: WO/1 asks for 6 Shirt
''' (18-Jun), SJ/1 makes 2 of them (19-Jun).
''' </summary>
Public Class WorkOrderAdjustmentReportTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner()
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub AdjustmentsWithoutTheOrderInTheRange()
        ' The parameter layout for no item group, which the configuration screen outside this project writes.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter) VALUES (-1, 0)")
        Try
            ' From 19-Jun only SJ/1's 2 are in the range: no ordered quantity, 2 adjusted, -2 pending.
            Dim L = R.Run("MixReport", "loadWorkOrderReportAdjdet", 0, "Shirt", 1, 5, 2, "Date-Wise", 4, #6/19/2024#, 6, #6/30/2024#, 7, "Name", 8, "Main", 9, "Date", 10, "Output Goods", 11, "Y", 12, "N", 13, "Stitching")
            Assert.Equal({"19-06-2024|SJ/1||Pcs|Output Goods|||2.00|-2.00"}, Rows(L))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE ItemGrpCode = -1")
        End Try
    End Sub

    <Fact>
    Public Sub EachAdjustmentShowsItsOwnQuantity()
        ' SJ/2 (20-Jun, voucher 9103, as the job work screen writes its reference) makes 1 more of
        ' WO/1's 6 Shirt: SJ/1 adjusts 2 and SJ/2 1, 3 in all; 3 still pending.
        DatabaseHandles.Connection2.Execute("INSERT INTO ParameterConfig (ItemGrpCode, NumberOfParameter) VALUES (-1, 0)")
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus, V4, V5, V6, T1, T3) VALUES (5, 41, 2, 9103, 'SJ/2', ?, ?, ?, ?, 1, 1, ?, ?, 'SJ/2', -1, -500, 1, ?, 0, 1, 'TR-1', '')",
            New Object() {STOCK_JOURNAL, Co.Code("Ram Traders"), Co.Code("Shirt"), Co.Code("Main Store"), #6/20/2024#, #6/30/2024#, Co.Code("Stitching")})
        Try
            Dim L = R.Run("MixReport", "loadWorkOrderReportAdjdet", 0, "Shirt", 1, 5, 2, "Date-Wise", 4, #6/1/2024#, 6, #6/30/2024#, 7, "Name", 8, "Main", 9, "Date", 10, "Output Goods", 11, "Y", 12, "N", 13, "Stitching")
            Assert.Equal({"2.00", "1.00"}, Rows(L).Select(Function(Row) Row.Split("|"c)(7)).ToArray())
            Assert.Equal("3.00", R.Footer(7))
            L = R.Run("MixReport", "loadWorkOrderReportAdjdet", 0, "Shirt", 1, 5, 2, "Date-Wise", 4, #6/1/2024#, 6, #6/30/2024#, 7, "Name", 8, "Main", 9, "Date", 10, "Output Goods", 11, "N", 12, "N", 13, "Stitching")
            Assert.Equal({"18-06-2024|WO/1||Pcs|Output Goods|6.00||", "19-06-2024|SJ/1||Pcs|Output Goods||2.00|3.00", "20-06-2024|SJ/2||Pcs|Output Goods||1.00|3.00"}, Rows(L))
            Assert.Equal("3.00", R.Footer(6))
        Finally
            DatabaseHandles.Connection2.Execute("DELETE FROM ParameterConfig WHERE ItemGrpCode = -1")
            DatabaseHandles.Connection2.Execute("DELETE FROM VchItemRef WHERE VchCode = 9103")
        End Try
    End Sub
End Class

''' <summary>The stock transfer pendency by parameter in both units, on MixReportCompany, with the alternate and sub units on.</summary>
Public Class PendingStockTransferBothUnitsTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub BothUnitsListTheTransferAndItsReturn()
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim L As Windows.Forms.ListView
        Try
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = True
            L = R.Run("MixReport", "loadPendingOneStockTransferReportParadet", 0, "Kurta", 1, Co.Code("Stitching"), 2, #6/1/2024#, 3, #6/30/2024#, 4, "Name", 5, "Both", 6, "Date", 7, "ST/1", 8, 0, 9, "N")
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
        ' ST/1 sent 3 Red Kurta, S/2 brought 1 back: 2 pending, in the main unit blocks; Kurta has no
        ' alternate or sub quantity.
        Assert.Equal({"19-06-2024|ST/1|ST/1||Red|Pcs|3.00||0.00|0.00|Pcs|0.00||0.00|0.00|Pcs|3.00||0.00|0.00|Pcs|0.00||0.00|0.00",
                      "22-06-2024|S/2|S/2||Red|Pcs|0.00||1.00|2.00|Pcs|0.00||0.00|0.00|Pcs|0.00||1.00|2.00|Pcs|0.00||0.00|0.00"}, Rows(L))
        Assert.Equal("||||||3.00||1.00|2.00", String.Join("|", R.Footer.Take(10)))
    End Sub
End Class

''' <summary>The packing register, on MixReportCompany, with a packing list of no party (PL/2, July), as the packing screen outside this project writes it.</summary>
Public Class PackingRegisterWithoutPartyTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub AListWithoutAPartyShowsItsLineWithTheNameBlank()
        ' PL/2 (3-Jul): 3 Shirt worth 2100, the packed goods line (TranType 8) carrying the amount.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran1 (VchCode, VchType, Dated, VchNo, V1, ExternalVchCode, V40) VALUES (9201, 35, ?, 'PL/2', 0, 0, -1)", New Object() {#7/3/2024#})
        For Each Line As Object() In {New Object() {1, 3.0, 0.0}, New Object() {8, 0.0, 2100.0}}
            AccountingVoucherUDT.RunParamQuery("INSERT INTO Tran2 (VchCode, VchType, Dated, VchNo, TranType, SrNo, MasterCode1, MasterCode2, V1, V4, V19) VALUES (9201, 35, ?, 'PL/2', ?, 1, ?, ?, ?, ?, ?)",
                New Object() {#7/3/2024#, Line(0), Co.Code("Shirt"), Co.Code("Main Store"), Line(1), Co.Code("Pcs"), Line(2)})
        Next
        Dim L = R.Run("MixReport", "LoadPackingRegister", 0, #7/1/2024#, 1, #7/31/2024#, 2, "Y", 3, "Y", 4, "N", 5, "Y", 6, "--All Series--")
        Assert.Equal({"03-07-2024|PL/2||Shirt|3.00|2,100.00|UnPacked"}, Rows(L))
    End Sub
End Class

''' <summary>Voucher-number ranges, a reference used up in steps and the units a company keeps, on MixReportCompany.</summary>
Public Class RangesAndBalancesTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub VoucherNumberRangesListTheirVouchers()
        ' From S/1 to SR/1: Ram Traders' S/1 and SR/1, as by date; from P/1 to PR/1: Shyam and Sons' P/1 and PR/1.
        Dim L = R.Run("MixReport", "loadParty_Transaction_Date_VchNo_Wise", 0, "Ram Traders", 1, "ALL", 4, "ALL", 7, "Vch-No", 8, "S/1", 10, "SR/1", 13, "Y", 14, "Y")
        Assert.Equal({"16-06-2024|S/1|Unit|7.00|714.29|5,000.00", "17-06-2024|SR/1|Unit|-1.00|600.00|-600.00"}, Rows(L))
        Assert.Equal("Vch No. From : S/1 To : SR/1", R.Labels("Lbl_Header5").Text)
        L = R.Run("MixReport", "loadDateVchPartyTransPurc", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, "Vch-No", 8, "P/1", 10, "PR/1", 13, "Main", 14, "Y")
        Assert.Equal({"15-06-2024|P/1|Shirt||Pcs|20.00|450.00|9,000.00", "15-06-2024|P/1|Trouser||Pcs|10.00|800.00|8,000.00", "17-06-2024|PR/1|Trouser||Pcs|-1.00|-800.00|800.00"}, Rows(L))
        Assert.Equal("Vch No. From : P/1 To : PR/1", R.Labels("Lbl_Header5").Text)
    End Sub

    <Fact>
    Public Sub PendingRunsDownOverEachConsumingRow()
        ' TR-1's 6 Shirt: 2 made by SJ/1 (4 pending), then 1 more by S/2, written as the job work
        ' screen writes it: 3 pending.
        AccountingVoucherUDT.RunParamQuery("INSERT INTO VchItemRef (RefCode, RecType, Method, VchCode, VchNo, VchType, PartyCode, ItemCode, MCCode, ItemSrNo, SrNo, Dated, DueDate, RefNo, MainQty, Amount, PostApprovalStatus, V4, V5, V6, T1, T3) VALUES (5, 41, 2, ?, 'S/2', ?, ?, ?, ?, 1, 2, ?, ?, 'S/2', -1, -500, 1, ?, 0, 1, 'TR-1', '')",
            New Object() {Co.Code("S/2"), SALE, Co.Code("Ram Traders"), Co.Code("Shirt"), Co.Code("Main Store"), #6/22/2024#, #6/30/2024#, Co.Code("Stitching")})
        Dim L = R.Run("MixReport", "loadTrackingnowiseStatementdet", 0, "TR-1", 1, Co.Code("Shirt"), 2, Co.Code("Stitching"), 3, 0, 4, #6/1/2024#, 5, #6/30/2024#, 7, "Main", 8, "N")
        Assert.Equal({"18-06-2024|WO/1||WO/1|Pcs|6.00|||", "19-06-2024|SJ/1||SJ/1|Pcs|||2.00|4.00", "22-06-2024|S/2||S/2|Pcs|||1.00|3.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub BothUnitsWithOnlyTheAlternateUnitKept()
        ' ST/1's 4 Shirt sent for Stitching, 1 back by S/2: 3 pending, in Pcs and (no quantity kept) in Box.
        Dim Inv As ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Try
            AppGlobals.InventorySettings.AltUnit = True : AppGlobals.InventorySettings.SubUnit = False
            Dim L = R.Run("MixReport", "loadPendingStockTransferReportdet", 0, "Shirt", 1, Co.Code("Stitching"), 2, #6/1/2024#, 3, #6/30/2024#, 4, "Name", 5, "Both", 6, "Date", 7, "ST/1", 8, 0, 9, "N")
            Assert.Equal({"19-06-2024|ST/1|ST/1||Pcs|4.00|||", "22-06-2024|S/2|S/2||Pcs|||1.00|3.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(9))).ToArray())
        Finally
            AppGlobals.InventorySettings = Inv
        End Try
    End Sub
End Class

''' <summary>MixReport reports run with the filters and the refresh box a report window passes, on MixReportCompany.</summary>
Public Class ReportFilterTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub StockCountReportsLoadWithTheRefreshBoxTicked()
        ' As PhysicalStockIsSetAgainstTheBooks, but the first load of the window with its refresh box ticked.
        Dim Lb As New Windows.Forms.Label, L As New Windows.Forms.ListView
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 40).ToArray())
        RF(0) = #6/1/2024# : RF(1) = #6/30/2024# : RF(2) = #6/30/2024# : RF(3) = "Item Wise" : RF(4) = "Name" : RF(5) = "Y" : RF(6) = "Y" : RF(7) = "Main"
        AppGlobals.reportAbort = False
        Call New MixReport().LoadItemsMissingInPST(Lb, New Windows.Forms.ProgressBar, L, RF, New String(49) {}, Lb, Lb, Lb, Lb, Lb, Lb, Lb, Lb, New String() {}, New Windows.Forms.CheckBox With {.Checked = True}, False)
        Assert.Equal({"Trouser|Garments|Main Store|17.50|Pcs"}, Rows(L))
        RF(7) = "Y" : RF(8) = "ALL" : RF(11) = "Main"
        AppGlobals.reportAbort = False
        Call New MixReport().LoadPSTSummaryWithStock(Lb, New Windows.Forms.ProgressBar, L, RF, New String(49) {}, Lb, Lb, Lb, Lb, Lb, Lb, Lb, Lb, New String() {}, New Windows.Forms.CheckBox With {.Checked = True}, False)
        Assert.Equal({"Shirt|Garments|Main Store|25.00|Pcs|22.00|3.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub FreeQuantitiesCountOnlyThePeriod()
        ' From 16-Jun Shyam and Sons' P/1 (15-Jun) stays out: MR/1's 3 Shirt and 3 Trouser in, PR/1's 1 Trouser out.
        Dim L = R.Run("MixReport", "loadFreeQtyDetailsPartyWise", 0, "ALL", 3, "ALL", 6, #6/16/2024#, 7, #6/30/2024#, 8, "Name", 9, "Y", 10, "Main", 11, "Y")
        Assert.Equal({"Gita Stores|Shirt|Pcs|||2.00|", "Hari Mills|Trouser|Pcs|5.00|||", "Ram Traders|Shirt|Pcs|1.00||7.00|", "|Trouser|Pcs|||3.00|",
                      "Shyam and Sons|Shirt|Pcs|3.00|||", "|Trouser|Pcs|3.00||1.00|"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(7))).ToArray())
    End Sub

    <Fact>
    Public Sub OpenJobCardReferencesOfOneItem()
        ' Item mode ONE with the item in slot 5 (slot 4 holds the group): OJC/1 holds 4 Trouser.
        Dim L = R.Run("MixReport", "LoadOJCOpeningRef", 0, "ALL", 3, "ONE", 4, "Garments", 5, "Trouser", 6, #4/1/2024#, 7, #6/30/2024#, 8, "Main", 9, "N")
        Assert.Equal({"01-04-2024|30-06-2024|OJC/1|9|OJC/1|Ram Traders|Trouser|Rack A|Stitching||L-1||4|Pcs|3200"}, Rows(L))
        Assert.Empty(Rows(R.Run("MixReport", "LoadOJCOpeningRef", 0, "ALL", 3, "ONE", 4, "Garments", 5, "Shirt", 6, #4/1/2024#, 7, #6/30/2024#, 8, "Main", 9, "N")))
    End Sub
End Class

''' <summary>Sale and purchase analyses on MixReportCompany's plain lines: bills with no settlement row yet, lines with no unit of their own (V7), totals of several items, months without amounts.</summary>
Public Class SaleAnalysisPlainLinesTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private Shared ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#

    Public Sub New(ByVal Fixture As MixReportCompany)
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub UnsettledBillsAreListed()
        Dim L = R.Run("MixReport", "LoadUpdateSettlement", 0, "Sales", 1, "--All Series--", 2, F, 3, T, 4, "Un Settled")
        Assert.Equal({"16-06-2024|S/1|Ram Traders|5,700.00", "22-06-2024|S/2|Gita Stores|1,568.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(4))).ToArray())
    End Sub

    <Fact>
    Public Sub LinesWithNoUnitOfTheirOwnAreListed()
        Dim L = R.Run("MixReport", "loadOnClickPurchaseAnalysis", 0, "Shyam and Sons", 1, "Trouser", 2, "N", 4, F, 5, T, 6, "Nett Purchase", 7, "Y", 10, "Y")
        Assert.Equal({"15-06-2024|P/1||10.00||800.00|8,000.00|960.00", "17-06-2024|PR/1||-1.00||-800.00|800.00|-96.00"}, Rows(L))
        L = R.Run("MixReport", "loadOnClickSalesAnalysis", 0, "Ram Traders", 1, "Shirt", 2, "N", 4, F, 5, T, 6, "Nett Sale", 7, "Y", 10, "Y", 11, "Item Basic Amount")
        Assert.Equal({"16-06-2024|S/1||5.00||600.00|3,000.00|360.00", "17-06-2024|SR/1||-1.00||600.00|600.00|-72.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub AveragePriceTotalIsTheAmountOverTheQuantity()
        ' Ram Traders: 4 Shirt for 3600 and 2 Trouser for 2000, 5600 / 6.
        R.Run("MixReport", "loadOneParty_AllItems", 0, "Ram Traders", 1, "N", 3, F, 4, T, 5, "Nett Sale", 6, "Name", 7, "Y", 8, "Y")
        Assert.Equal("933.33", R.Footer(4))
    End Sub

    <Fact>
    Public Sub MonthlyQuantitiesWithoutAmountsStayUnderTheirMonth()
        Dim L = R.Run("MixReport", "loadSalesItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "N")
        Assert.Equal({"Shirt|||6.00||||||||||6.00", "Trouser|||2.00||||||||||2.00"}, Rows(L))
        Assert.Equal("|||8.00||||||||||8.00", String.Join("|", R.Footer.Take(14)))
    End Sub
End Class

''' <summary>
''' A party of Local Debtors, Ravi, that buys a Shirt in May and one in June and sends 5 back in June,
''' and a sale and a purchase of the next year's June, on MixReportCompany.
''' </summary>
Public Class PartyReturningMoreTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub ReturnsNetOffAgainstSalesOfTheGroupAndQuarter()
        Dim Acc As New NewMasterService.udtMasterAcc With {.Name = "Ravi", .PrintName = "Ravi", .UnderGrp = Co.Code("Local Debtors")}
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        For Each V As Object() In {New Object() {SALE, "S/8", #5/10/2024#, 1.0}, New Object() {SALE, "S/9", #6/10/2024#, 1.0}, New Object() {SALE_RETURN, "SR/9", #6/12/2024#, 5.0}}
            VoucherFixture.SaveInv(Co, V(0), V(1), V(2), Co.Config.AfterSaveMasterCode, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), V(3), 500.0}}, Nothing)
        Next
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
        ' June's Shirt: Gita Stores 2 and Ram Traders 4 sold, Ravi 4 back: 2 net.
        Dim L = R.Run("MixReport", "loadSalesOneItemAllPartyGroups", 0, "Shirt", 1, "N", 3, #6/1/2024#, 4, #6/30/2024#, 5, "Nett Sale", 6, "Name", 7, "Y", 12, "Y")
        Assert.StartsWith("Local Debtors|2.00|", Row(L, 0))
        ' One row for Ravi in the first quarter: 1 sold in May, 4 back in June.
        L = R.Run("MixReport", "loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal({"Ram Traders|6.00|5,600.00|||||||6.00|5,600.00", "Gita Stores|2.00|1,400.00|||||||2.00|1,400.00", "Ravi|-3.00|3,500.00|||||||-3.00|3,500.00"}, Rows(L))
    End Sub

    <Fact>
    Public Sub AMonthHoldsOnlyTheBooksYearsSalesAndPurchases()
        ' On 20-Jun-2025, a June of the next year, Gita Stores buys 1 more Shirt at 700 (S/26) and
        ' Hari Mills sells 1 more Trouser at 750 (P/26): June of the books year from April 2024
        ' keeps only S/2's 2 Shirt for 1400 and P/2's 5 Trouser for 3750.
        VoucherFixture.SaveInv(Co, SALE, "S/26", #6/20/2025#, Co.Code("Gita Stores"), Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 1.0, 700.0}}, Nothing)
        VoucherFixture.SaveInv(Co, PURCHASE, "P/26", #6/20/2025#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 1.0, 750.0}}, Nothing)
        DatabaseHandles.Connection2.Execute("UPDATE Tran2 SET V150 = V80 WHERE TranType = 1")
        ' A row: the name, twelve quantity and amount pairs from April (June the third), the totals.
        Dim June As String = "|||||{0}|{1}" & New String("|"c, 19) & "{0}|{1}"
        Dim L = R.Run("MixReport", "loadSalesPartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal("Gita Stores" & String.Format(June, "2.00", "1,400.00"), RowOf(L, "Gita Stores"))
        L = R.Run("MixReport", "loadSalesPartyGroupWiseStandardQuarterly2", 0, "N", 3, "Y", 4, "Local Debtors")
        Assert.Equal("Gita Stores|2.00|1,400.00|||||||2.00|1,400.00", RowOf(L, "Gita Stores"))
        ' The quantity layout shows a sale's amount negated.
        L = R.Run("MixReport", "LoadonclickPartywiseGrpMonthSaleAnalysis", 0, "Local Debtors", 1, "N", 3, "Y", 4, "Y")
        Assert.Equal("Gita Stores" & String.Format(June, "2.00", "-1,400.00"), RowOf(L, "Gita Stores"))
        L = R.Run("MixReport", "loadPurchasePartyGroupWiseStandardMonthly2", 0, "N", 3, "Y", 4, "Sundry Creditors")
        Assert.Equal("Hari Mills" & String.Format(June, "5.00", "3,750.00"), RowOf(L, "Hari Mills"))
    End Sub
End Class

''' <summary>A purchase in another unit from a party of an account category, and a sale to a party with two salesmen, on MixReportCompany.</summary>
Public Class OtherUnitCategoryAndSecondSalesmanTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub PurchasesInAnotherUnitAndOfACategory()
        ' On 20-Jun P/3 of 2 Trouser in Dozen at 800 from Hari Mills, of account category Mills.
        Dim H As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/3", #6/20/2024#, Co.Code("Hari Mills"), Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 2.0, 800.0}}, Nothing)
        H.GridInfo(0).MainUnit = Co.Code("Dozen")
        Call New InventryVoucherUDT().SaveInvVoucher(H, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(New MasterConfig.udtMasterGeneral With {.Name = "Mills", .PrintName = "Mills", .MasterType = MasterConfig.eMasterType.AccountCategory}, "Admin"))
        DatabaseHandles.Connection2.Execute("INSERT INTO MasterCategory (MasterCode, SNo, CateCode) VALUES (" & Co.Code("Hari Mills") & ", 1, " & Co.Config.AfterSaveMasterCode & ")")
        ' June's Trouser in one row: P/1 10 for 8000, P/2 5 for 3750, P/3 2 for 1600.
        Dim L = R.Run("MixReport", "loadPurchaseItemGroupWiseStandardMonthly2", 0, "N", 2, "GROUP", 3, "Garments", 5, "Y")
        Assert.Equal({"Shirt|||||20.00|9,000.00", "Trouser|||||17.00|13,350.00"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(7))).ToArray())
        ' Hari Mills' purchases of Trouser: P/3, then P/2.
        L = R.Run("MixReport", "loadDateVchItemTransPurc", 0, "Trouser", 1, "CATEGORY", 3, "Mills", 4, "ALL", 7, "Date-Wise", 9, #6/1/2024#, 11, #6/30/2024#, 12, "Name", 13, "Main", 14, "Y", 15, "Y")
        Assert.Equal({"20-06-2024|Hari Mills|P/3|Dozen|2.00|800.00|1,600.00", "24-06-2024|Hari Mills|P/2|Pcs|5.00|750.00|3,750.00"}, Rows(L).Select(Function(X) X.Substring(0, X.LastIndexOf("|"c))).ToArray())
    End Sub

    <Fact>
    Public Sub ASecondSalesmanOfAVoucherStaysUnderHisColumns()
        ' Veena Stores' salesmen: Mohan at 2.5% and Sohan at 1%; on 26-Jun S/4 of 2 Shirt at 700 to it.
        Assert.Equal("Saved", Co.Config.SetSaleManMaster(New MasterConfig.udtMasterSalesMan With {.Name = "Sohan", .PrintName = "Sohan", .Commision = 1}, "Admin"))
        Dim Acc As New NewMasterService.udtMasterAcc With {.Name = "Veena Stores", .PrintName = "Veena Stores", .UnderGrp = Co.Code("Local Debtors")}
        Acc.udtSalemanDetails.SalesmanName1 = Co.Code("Mohan") : Acc.udtSalemanDetails.Commission1 = 2.5
        Acc.udtSalemanDetails.SalesmanName2 = Co.Config.AfterSaveMasterCode : Acc.udtSalemanDetails.Commission2 = 1
        Assert.Equal("Saved", Co.Config.SetAccountMaster(Acc, "Admin"))
        VoucherFixture.SaveInv(Co, SALE, "S/4", #6/26/2024#, Co.Config.AfterSaveMasterCode, Co.Code("GST Sale"), {New Object() {Co.Code("Shirt"), 2.0, 700.0}}, Nothing)
        Dim L = R.Run("MixReport", "loadOnEntersalesmanitemwisedetails", 0, "ALL", 2, #6/26/2024#, 3, #6/26/2024#, 4, "Y", 5, "Y", 6, "Main", 7, Co.Code("Shirt"), 8, "ALL", 9, "ALL")
        Assert.Equal({"26-06-2024||S/4|Veena Stores|Shirt", "||||"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Take(5))).ToArray())
        Assert.Equal({"Mohan|Saleman1", "Sohan|Saleman2"}, Rows(L).Select(Function(X) String.Join("|", X.Split("|"c).Skip(6).Take(2))).ToArray())
    End Sub
End Class

''' <summary>A party's purchase analysis without item details and its sale analysis in the alternate unit, on MixReportCompany.</summary>
Public Class PartyAnalysisLayoutTests
    Implements IClassFixture(Of MixReportCompany)
    Private ReadOnly R As New ReportRunner(Count:=40, LabelsOnly:=True)
    Private ReadOnly Co As MastersFixture.MastersCompany

    Public Sub New(ByVal Fixture As MixReportCompany)
        Co = Fixture.Co
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-IN")
    End Sub

    <Fact>
    Public Sub OneRowAVoucherAndTheAmountUnderItsColumn()
        ' Without item details P/1 (Shirt 9000, Trouser 8000) is one row of 17000.
        Dim L = R.Run("MixReport", "loadPartyPurchaseTrans", 0, "Shyam and Sons", 1, "ALL", 4, "ALL", 7, #6/1/2024#, 8, #6/30/2024#, 10, "Main", 12, "N")
        Assert.Equal({"15-06-2024|P/1|17,000.00", "17-06-2024|PR/1|800.00"}, Rows(L))
        ' No Unit column in the alternate unit: S/1's 5000 and SR/1's -600 stand under Amount.
        L = R.Run("MixReport", "loadParty_GroupTransaction_Sales", 0, #6/1/2024#, 1, #6/30/2024#, 2, "Alternate", 3, "Y", 4, Co.Code("Ram Traders"))
        Assert.Equal({"16-06-2024|S/1|7.00|5,000.00", "17-06-2024|SR/1|-1.00|-600.00"}, Rows(L))
        Assert.Equal("4,400.00", R.Footer(3))
    End Sub
End Class
