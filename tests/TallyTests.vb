Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GALRAZO
Imports TallyToDollar

''' <summary>
''' TallyToDollar's jobs, run in-process the way its start runs them (StartModule), on the company
''' the library example makes and the Tally exports in tests/data. The dialogs a job opens are answered
''' by an Answerer; each test reads back the rows the job wrote.
''' </summary>
Public Class TallyTests
    Implements IDisposable

    Private ReadOnly Fx As New CompanyFixture
    Private ReadOnly Year As New ADODB.Connection

    ''' <summary>
    ''' The company a user works in, as the library example makes it (its record, the account
    ''' groups under the codes the program knows them by, the store group and store, tax categories,
    ''' sale/purchase types, bill sundries and voucher series the import maps Tally's onto), opened
    ''' by the program's start.
    ''' </summary>
    Public Sub New()
        Year.Open(Fx.YearConn)
        Fx.MakeWorking()
        Fx.Config.DeActivateAddOn()
        CompanyFixture.SetDataDir(Fx.DataDir)
        Assert.True(StartModule.OpenDollarCompany(Fx.CompanyCode))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Year.Close()
        Fx.Dispose()
    End Sub

    Private Shared Function Data(ByVal Name As String, <CallerFilePath> Optional ByVal Source As String = "") As String
        Return IO.Path.Combine(IO.Path.GetDirectoryName(Source), "data", Name)
    End Function

    Private Shared Function Run(ByVal Conn As ADODB.Connection, ByVal Sql As String, ByVal ParamArray Values() As Object) As ADODB.Recordset
        Dim Cmd As New ADODB.Command
        Cmd.ActiveConnection = Conn
        Cmd.CommandText = Sql
        For Each V As Object In Values
            Cmd.Parameters.Append(Cmd.CreateParameter("", 0, 1, 0, V))
        Next
        Return Cmd.Execute()
    End Function

    ''' <summary>Master1's row of a master, by type and name (Nothing when there is none).</summary>
    Private Function Master(ByVal MasterType As Integer, ByVal Name As String) As ADODB.Recordset
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT * FROM Master1 WHERE MasterType = ? AND Name = ?", MasterType, Name)
        Return If(Rs.EOF, Nothing, Rs)
    End Function


    <Fact>
    Public Sub TheWorkingCompanyAnswersWhatTheImportsAndReportsLookUp()
        ' The import screen's company: its name, first date and tax kind.
        Assert.Equal("Asha Traders", DollarCompanyName)
        Assert.Equal(#4/1/2024#, DollarCompanyStartDate)
        Assert.Equal("GST", DollarGSTVat)
        ' Groups by the codes the library walks: a party group keeps bills, cash and bank are cash
        ' and bank, a party group is not.
        Dim MS As New MasterService
        Assert.True(MS.getBillByBillAccountGrp(116))
        Assert.True(MS.getCashBankAccountGrp(111))
        Assert.False(MS.getCashBankAccountGrp(117))
        ' The voucher type's names the ledgers print, and the one series of the type the import takes.
        Assert.Equal("Sale", MS.Vchtype2ShortName(9))
        Assert.Equal("Receipt", MS.Vchtype2LongName(14))
        Assert.Equal(4009, MS.MasterSeriesName2Code("Main", 9))
        ' The store group godowns go under, and the store a voucher falls back on with its bin.
        Assert.NotEqual("0", DollarMasterName2Code("General", 10))
        Assert.Equal("201", DollarMasterName2Code("Main Store", 11))
        Assert.True(MS.MasterMC2BinDefCode(201) > 0)
        ' The inter-state sale type posts goods to Sales, its tax to IGST at the item's rate.
        Dim Central As NewMasterService.udtMasterSalePurchaseType = New InventryVchRegenrate().LoadSaleTypeMaster(CLng(DollarMasterName2Code("Central Sale", 13)))
        Assert.Equal(1, Central.Region)
        Assert.Equal(CLng(DollarMasterName2Code("Sales", 2)), Central.GoodsAcc)
        Assert.Equal(CLng(DollarMasterName2Code("IGST", 2)), Central.TaxAccIGST)
        Dim Gst18 As MasterConfig.udtMasterTaxCategory = Fx.Config.LoadTaxCategory(CLng(DollarMasterName2Code("GST 18%", 25)), #4/1/2024#)
        Assert.Equal({18.0, 9.0, 9.0}, {Gst18.TaxIGST, Gst18.TaxCGST, Gst18.TaxSGST})
    End Sub

    ''' <summary>The tax category screen saved as it opens: each GST rate on the category named after it.</summary>
    Private Sub SaveTaxCategories(Optional ByVal Row As Integer = 0, Optional ByVal Category As String = "")
        Using F As New FrmConfigTaxCat
            F.Show()
            If Row > 0 Then CType(F.Controls("txtTax" & Row), KPListDefault).TextControl = Category
            F.CmdSave.PerformClick()
        End Using
    End Sub

    Private Function ImportMasters() As Answerer
        Dim A As New Answerer
        Using A
            Assert.True(StartModule.ImportMasters(Data("TallyMasters.xml")))
        End Using
        Return A
    End Function

    <Fact>
    Public Sub ImportMastersCreatesEachKindUnderItsParentOnce()
        SaveTaxCategories(6, "Luxury 28%")
        Dim A As Answerer = ImportMasters()

        Dim LocalDebtors As ADODB.Recordset = Master(1, "Local Debtors")
        Assert.Equal(116.0, CDbl(LocalDebtors.Fields("ParentGrp").Value))
        Dim Ramesh As ADODB.Recordset = Master(2, "Ramesh Traders")
        Assert.Equal(CDbl(LocalDebtors.Fields("Code").Value), CDbl(Ramesh.Fields("ParentGrp").Value))
        Assert.Equal(1500.0, CDbl(Ramesh.Fields("V1").Value))
        Assert.Equal(1.0, CDbl(Ramesh.Fields("V6").Value))
        Assert.Equal("12 Market Road", Ramesh.Fields("T2").Value)
        Assert.Equal(2500.0, CDbl(Master(2, "Sharma Suppliers").Fields("V1").Value))
        Assert.Equal(2.0, CDbl(Master(2, "Sharma Suppliers").Fields("V6").Value))
        ' Ramesh's group leads up to Sundry Debtors, so his opening bill is kept.
        Dim Bill As ADODB.Recordset = Run(Year, "SELECT RefNo, DebitAmt FROM MasterOpening WHERE MasterCode = ?", Ramesh.Fields("Code").Value)
        Assert.Equal("INV-7", Bill.Fields("RefNo").Value)
        Assert.Equal(1500.0, CDbl(Bill.Fields("DebitAmt").Value))

        Dim Bulb As ADODB.Recordset = Master(6, "LED Bulb")
        Assert.Equal(Master(5, "Lighting").Fields("Code").Value, Bulb.Fields("ParentGrp").Value)
        Assert.Equal(Master(8, "Nos").Fields("Code").Value, Bulb.Fields("V1").Value)
        Assert.Equal(Master(25, "GST 18%").Fields("Code").Value, Bulb.Fields("V40").Value)
        ' Its opening 10 Nos is the quantity the item list shows (V2), its value 800 (V3; Tally's debit -800).
        Assert.Equal({10.0, 800.0}, {CDbl(Bulb.Fields("V2").Value), CDbl(Bulb.Fields("V3").Value)})
        ' The godown's stock goes to the default bin saved with it.
        Dim Bin As ADODB.Recordset = Master(130, "Warehouse")
        Assert.Equal(Master(11, "Warehouse").Fields("Code").Value, Bin.Fields("V1").Value)
        Assert.Equal(CLng(Bin.Fields("Code").Value), New MasterService().MasterMC2BinDefCode(Bin.Fields("V1").Value))
        Assert.Equal(16, CInt(Run(MyAtConn, "SELECT COUNT(*) AS N FROM DollarTbSeriesMast").Fields("N").Value))

        ' A ledger under a group Dollar lacks, and an item whose rate the screen ties to a category
        ' the company lacks, are logged, not saved.
        Assert.Null(Master(2, "Petty Cash"))
        Assert.Null(Master(6, "Ceiling Fan"))
        Dim Log As String() = IO.File.ReadAllLines(IO.Path.Combine(My.Application.Info.DirectoryPath, "MasterLog.txt"))
        Assert.Contains(Log, Function(L) L.StartsWith("Account") AndAlso L.Contains("Petty Cash") AndAlso L.EndsWith("Account Group Not Found"))
        Assert.Contains(Log, Function(L) L.Contains("Ceiling Fan") AndAlso L.Contains("Item Tax Category Not Found  ( Name : Luxury 28% )"))
        Assert.Contains(Log, Function(L) L.Contains("Ramesh Traders") AndAlso L.EndsWith("Saved"))
        Assert.Equal(Log.Length, A.ErrorList.Count)

        ' A second import finds every name already there and adds nothing.
        Dim Count As Object = Run(Year, "SELECT COUNT(*) AS N FROM Master1").Fields("N").Value
        ImportMasters()
        Assert.Equal(Count, Run(Year, "SELECT COUNT(*) AS N FROM Master1").Fields("N").Value)
    End Sub

    <Fact>
    Public Sub TaxCategoryScreenSavesEachRateAndTheImportedItemsTakeIt()
        SaveTaxCategories(6, "GST 12%")
        Dim Row As ADODB.Recordset = Run(MyAtConn, "SELECT C1, C2 FROM DollarTBConfig WHERE RecType = 1 AND SrNo = 6")
        Assert.Equal("28", Row.Fields("C1").Value)
        Assert.Equal("GST 12%", Row.Fields("C2").Value)
        ImportMasters()
        Assert.Equal(Master(25, "GST 12%").Fields("Code").Value, Master(6, "Ceiling Fan").Fields("V40").Value)
    End Sub

    ''' <summary>The sale/purchase type screen with its four choices made and saved (and Regenerate Item Tax Category Wise chosen).</summary>
    Private Sub SaveSalePurchaseTypes(Optional ByVal Regenerate As Boolean = False)
        Using F As New FrmSTPT
            F.Show()
            F.RadioButton2.Checked = Regenerate
            F.txtST.TextControl = "Local Sale" : F.txtSTC.TextControl = "Central Sale"
            F.txtPT.TextControl = "Local Purchase" : F.txtPTC.TextControl = "Central Purchase"
            F.CmdSave.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub DownInATypeBoxWithItsListClosedLeavesTheType()
        SaveSalePurchaseTypes()
        Using F As New FrmSTPT
            F.Show()
            ' Down in the inter-state sale box, its list closed on Central Sale with Local Sale
            ' below it, goes on to the next box; then Save.
            Dim Box As TextBox = F.txtSTC.TextBox1
            Box.Focus()
            For Each Name As String In {"OnKeyDown", "OnKeyUp"}
                Box.GetType().GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Box, {New KeyEventArgs(Keys.Down)})
            Next
            Assert.Equal("Central Sale", F.txtSTC.TextControl)
            F.CmdSave.Focus()
            F.CmdSave.PerformClick()
        End Using
        Assert.Equal("Central Sale", Run(MyAtConn, "SELECT C2 FROM DollarTBConfig WHERE RecType = 3").Fields("C2").Value)
    End Sub

    ''' <summary>The import screen on a file, the kinds Tick ticks, run over April 2024.</summary>
    Private Function ImportVouchers(ByVal A As Answerer, ByVal File As String, ByVal Tick As Action(Of FrmImportVouchers)) As FrmImportVouchers
        Dim F As New FrmImportVouchers
        F.TallyXMlFile = File
        F.Show()
        F.txtStartDate.Text = "01-04-2024" : F.txtEndDate.Text = "30-04-2024"
        Tick(F)
        Using A
            F.CmdSave.PerformClick()
        End Using
        Return F
    End Function

    ''' <summary>The masters of TallyMasters.xml imported.</summary>
    Private Sub ImportMastersWithBin()
        SaveTaxCategories()
        ImportMasters()
    End Sub

    <Fact>
    Public Sub ImportVouchersSavesTheTickedKindsInsideTheDates()
        ImportMastersWithBin()
        SaveSalePurchaseTypes()
        Dim STPT As ADODB.Recordset = Run(MyAtConn, "SELECT C1, C3 FROM DollarTBConfig WHERE RecType = 3")
        Assert.Equal("Local Sale", STPT.Fields("C1").Value)
        Assert.Equal("Local Purchase", STPT.Fields("C3").Value)

        Dim A As New Answerer
        Dim Series As New List(Of String)
        ' The Delivery Note series Tally names is unknown here: the series screen maps it to Delivery Challan.
        A.OnDialog = Function(D)
                         If Not TypeOf D Is FrmSeriesConfigure Then Return False
                         Series.Add(D.Controls("lblSeries1").Text)
                         CType(D.Controls("txtVchType1"), KPListDefault).TextControl = "Delivery Challan"
                         CType(D, FrmSeriesConfigure).CmdSave.PerformClick()
                         Return True
                     End Function
        Dim F As FrmImportVouchers = ImportVouchers(A, Data("TallyVouchers.xml"), Sub(V)
                                                                                       V.CheckBoxInv1.Checked = True : V.CheckBoxInv5.Checked = True
                                                                                       V.CheckBoxAcc1.Checked = True : V.CheckBoxAcc2.Checked = True
                                                                                   End Sub)
        Assert.Contains(F.ListBox1.Items.Cast(Of String), Function(L) L.Contains("S/1") AndAlso L.EndsWith("Voucher Save Successfully !"))
        Assert.Equal({"Delivery Note"}, Series)
        Assert.Equal("Delivery Challan", Run(MyAtConn, "SELECT SeriesParent FROM DollarTbSeriesMast WHERE SeriesName = 'Delivery Note'").Fields(0).Value)

        ' Only the ticked kinds; S-0 lies before the dates; S-2 names an item that is not there.
        Assert.Equal({"D-1:11:D/1", "P-1:19:P/1", "R-1:14:R/1", "S-1:9:S/1"}, SavedVouchers())
        Assert.Contains(A.ErrorList, Function(L) L.Contains("S/2") AndAlso L.Contains("Item Master Not Found At SrNo 1 (Name : Table Lamp)"))
        Assert.Contains(A.ErrorList, Function(L) L.Contains("S/1") AndAlso L.Contains("Voucher Save Successfully !"))
        Assert.DoesNotContain(A.ErrorList, Function(L) L.Contains("S/0"))
        ' The sale posts through the company's sale type and bill sundries: the party owes 1180, 1000
        ' goes to Sales and 90 each to the CGST and SGST ledgers.
        Dim Posts As ADODB.Recordset = Run(Year, "SELECT M.Name, T.V8 FROM Tran2 T INNER JOIN Master1 M ON M.Code = T.MasterCode1 WHERE T.TranType = 0 AND T.VchCode = (SELECT VchCode FROM Tran1 WHERE ExternalVchId = 'S-1') ORDER BY T.SrNo")
        Dim Lines As New List(Of String)
        Do While Not Posts.EOF
            Lines.Add(Posts.Fields(0).Value & ":" & CDbl(Posts.Fields(1).Value))
            Posts.MoveNext()
        Loop
        Assert.Equal({"Ramesh Traders:-1180", "Sales:1000", "CGST:90", "SGST:90"}, Lines)
        Dim Csv As String = IO.File.ReadAllText(IO.Path.Combine(My.Application.Info.DirectoryPath, "CSV.txt"))
        Assert.Contains("S/1,2,CGST, 9,90.00", Csv)
        ' The sale took the local sale type the sale/purchase type screen saved.
        Assert.Equal(Master(13, "Local Sale").Fields("Code").Value, Run(Year, "SELECT V3 FROM Tran1 WHERE ExternalVchId = 'S-1'").Fields(0).Value)
        ' It carries the company's currency, whose name and fraction its amount in words prints.
        Fx.Activate()
        Assert.Equal("Rupees One Thousand One Hundred Eighty Only", New PrintFuntions().Amount_In_Words(Run(Year, "SELECT VchCode FROM Tran1 WHERE ExternalVchId = 'S-1'").Fields(0).Value, 1))

        ' Imported again, vouchers already there (by Tally's VCHKEY) are skipped.
        F = ImportVouchers(New Answerer, Data("TallyVouchers.xml"), Sub(V) V.CheckBoxInv1.Checked = True)
        Assert.DoesNotContain(F.ListBox1.Items.Cast(Of String), Function(L) L.Contains("S/1"))
        Assert.Contains(F.ListBox1.Items.Cast(Of String), Function(L) L.Contains("S/2"))
        Assert.Equal(4, Run(Year, "SELECT VchCode FROM Tran1").RecordCount)
    End Sub

    <Fact>
    Public Sub RegeneratedTaxPostsToTheAccountOfTheVouchersSideAndTheListCountsTheVouchers()
        ImportMastersWithBin()
        ' CGST's bill sundry posts a purchase's tax to a ledger of its own, Input CGST.
        Fx.Activate()
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Input CGST" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 118 : Acc.TaxType = 1
        Assert.Equal("Saved", Fx.Config.SetAccountMaster(Acc, "Admin"))
        Dim BS As New MasterConfig.udtMasterBillSundry
        BS.PurAccHeadPost = Fx.Config.AfterSaveMasterCode : BS.SaleAccHeadPost = Master(2, "CGST").Fields("Code").Value
        BS.MasterCode = Master(9, "CGST").Fields("Code").Value : BS.Name = "CGST" : BS.PrintName = "CGST" : BS.Nature = 4 : BS.SubTotalHeading = "Total" : BS.ConsolidateBSAmt = True : BS.PrvBSNo = 1
        BS.SaleAffectAccounting = True : BS.SaleSpcAccHere = True : BS.SaleAdjustPartyAmt = True
        BS.PurAffectAccounting = True : BS.PurSpcAccHere = True : BS.PurAdjustPartyAmt = True
        Assert.Equal("Saved", Fx.Config.SetBillSundryMaster(BS, "Admin"))
        Fx.Config.DeActivateAddOn()
        SaveSalePurchaseTypes(True)
        Dim A As New Answerer
        A.OnDialog = Function(D)
                         If Not TypeOf D Is FrmSeriesConfigure Then Return False
                         CType(D.Controls("txtVchType1"), KPListDefault).TextControl = "Delivery Challan"
                         CType(D, FrmSeriesConfigure).CmdSave.PerformClick()
                         Return True
                     End Function
        ImportVouchers(A, Data("TallyVouchers.xml"), Sub(V)
                                                           V.CheckBoxInv1.Checked = True : V.CheckBoxInv2.Checked = True : V.CheckBoxInv4.Checked = True
                                                       End Sub)
        ' The tax regenerated from the items' GST 18%: S/1's 90 CGST to CGST, PU/1's 1600 at 9%, 144,
        ' to Input CGST, and the debit note DN/1's 160 at 9%, 14.40, back out of Input CGST.
        Dim Lines As New List(Of String)
        Dim Posts As ADODB.Recordset = Run(Year, "SELECT T.VchNo, M.Name, T.V8 FROM Tran2 T INNER JOIN Master1 M ON M.Code = T.MasterCode1 WHERE T.TranType = 0 ORDER BY T.VchNo DESC, T.SrNo")
        Do While Not Posts.EOF
            Lines.Add(Posts.Fields(0).Value & " " & Posts.Fields(1).Value & ":" & CDbl(Posts.Fields(2).Value))
            Posts.MoveNext()
        Loop
        Assert.Equal({"S/1 Ramesh Traders:-1180", "S/1 Sales:1000", "S/1 CGST:90", "S/1 SGST:90",
                      "PU/1 Sharma Suppliers:1888", "PU/1 Purchases:-1600", "PU/1 Input CGST:-144", "PU/1 SGST:-144",
                      "DN/1 Sharma Suppliers:-188.8", "DN/1 Purchases:160", "DN/1 Input CGST:14.4", "DN/1 SGST:14.4"}, Lines)
        ' The result window: the four vouchers met (S/0 lies before the dates), under its column headings.
        Assert.Equal(4, A.ErrorList.Count)
        Assert.DoesNotContain(A.ErrorList, Function(L) L.EndsWith("| Status"))
        Using L As New FrmErrorList
            L.P_Type = 2
            L.Show()
            Assert.Equal("Vouchers Imported  (4)", L.lblTitle.Text)
        End Using
        ' The program run again, importing from the XML's tax lines: a debit note's CGST 7.20 (on 80)
        ' also goes to Input CGST.
        Assert.True(StartModule.OpenDollarCompany(Fx.CompanyCode))
        SaveSalePurchaseTypes()
        ImportVouchers(New Answerer, Data("TallyDebitNote.xml"), Sub(V) V.CheckBoxInv4.Checked = True)
        Lines.Clear()
        Posts = Run(Year, "SELECT M.Name, T.V8 FROM Tran2 T INNER JOIN Master1 M ON M.Code = T.MasterCode1 WHERE T.TranType = 0 AND T.VchNo = 'DN/2' ORDER BY T.SrNo")
        Do While Not Posts.EOF
            Lines.Add(Posts.Fields(0).Value & ":" & CDbl(Posts.Fields(1).Value))
            Posts.MoveNext()
        Loop
        Assert.Equal({"Sharma Suppliers:-94.4", "Purchases:80", "Input CGST:7.2", "SGST:7.2"}, Lines)
    End Sub

    <Fact>
    Public Sub AReceiptAgainstAnOpeningBillLeavesTheRestOfTheBillOutstanding()
        ImportMastersWithBin()
        Dim A As New Answerer
        A.OnDialog = Function(D)
                         If Not TypeOf D Is FrmSeriesConfigure Then Return False
                         CType(D, FrmSeriesConfigure).CmdSave.PerformClick()
                         Return True
                     End Function
        ImportVouchers(A, Data("TallyVouchers.xml"), Sub(V) V.CheckBoxAcc1.Checked = True)

        ' The company opened in the program, its bill-wise statement as on 30-Apr: of Ramesh Traders'
        ' opening bill INV-7 (1500, 20-Mar-2024), R/1 received 1000 on 20-Apr, 500 is left, 41 days
        ' old, the ledger's 500.00 Dr.
        Fx.Activate()
        AppGlobals.LoadCompanySettings()
        Dim Runner As New ReportRunner
        Dim List As ListView = Runner.Run("OutStandRepModule", "loadBillWiseStatement", 0, "ONE", 2, "Ramesh Traders", 3, #1/1/2024#, 4, #4/30/2024#, 5, #4/30/2024#, 6, "Y", 7, "N", 8, "Y", 9, "N", 10, "N")
        Assert.Equal({"INV-7|Opng|20-03-2024|1,500.00|500.00||20-03-2024|41"}, Rows(List))
        Assert.Equal("(Ledger Balance : 500.00 Dr)", Runner.Labels("Lbl_Footer3").Text)
    End Sub

    ''' <summary>Each voucher in Tran1, as its Tally key, Dollar voucher type and number.</summary>
    Private Function SavedVouchers() As List(Of String)
        Dim Saved As New List(Of String)
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT VchType, VchNo, ExternalVchId FROM Tran1 ORDER BY ExternalVchId")
        Do While Not Rs.EOF
            Saved.Add(Rs.Fields("ExternalVchId").Value & ":" & CInt(Rs.Fields("VchType").Value) & ":" & Trim(Rs.Fields("VchNo").Value))
            Rs.MoveNext()
        Loop
        Return Saved
    End Function

    <Fact>
    Public Sub ImportVouchersSavesEachKindOnTheScreen()
        ImportMastersWithBin()
        SaveSalePurchaseTypes()
        Dim A As New Answerer
        A.OnDialog = Function(D)
                         If Not TypeOf D Is FrmSeriesConfigure Then Return False
                         CType(D.Controls("txtVchType1"), KPListDefault).TextControl = "Delivery Challan"
                         CType(D, FrmSeriesConfigure).CmdSave.PerformClick()
                         Return True
                     End Function
        ' Nothing is printed (the item and series loaders report a failed read there).
        Dim Printed As New IO.StringWriter, Shown As IO.TextWriter = Console.Out
        Console.SetOut(Printed)
        Try
            ImportVouchers(A, Data("TallyVouchers.xml"), Sub(V) V.CmdSelectAll.Checked = True)
        Finally
            Console.SetOut(Shown)
        End Try
        Assert.Equal("", Printed.ToString())
        ' Every kind but the stock journal and stock transfer, which the import reads and has no save for.
        Assert.Equal({"C-1:15:C/1", "CA-1:18:CA/1", "CN-1:3:CN/1", "D-1:11:D/1", "DA-1:17:DA/1", "DN-1:10:DN/1", "J-1:16:J/1", "P-1:19:P/1",
                      "PO-1:13:PO/1", "PQ-1:27:PQ/1", "PU-1:2:PU/1", "R-1:14:R/1", "RN-1:4:RN/1", "S-1:9:S/1", "SO-1:12:SO/1", "SQ-1:26:SQ/1"}, SavedVouchers())
        ' Orders and quotations take the rec type of their kind in Fixed Mode; the challans are NRGP.
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT ExternalVchId, RecType, AdjRecType, MatIssRecType FROM Tran1 WHERE RecType <> 0 OR MatIssRecType <> 0 ORDER BY ExternalVchId")
        Dim Kinds As New List(Of String)
        Do While Not Rs.EOF
            Kinds.Add(Rs.Fields(0).Value & ":" & CInt(Rs.Fields(1).Value) & ":" & CInt(Rs.Fields(2).Value) & ":" & CInt(Rs.Fields(3).Value))
            Rs.MoveNext()
        Loop
        Assert.Equal({"D-1:0:0:5", "PO-1:18:0:0", "PQ-1:16:0:0", "RN-1:0:0:5", "SO-1:3:0:0", "SQ-1:1:0:0"}, Kinds)
        ' The sales order takes the sale type the sale/purchase type screen saved, the purchase order the purchase type.
        Assert.Equal(Master(13, "Local Sale").Fields("Code").Value, Run(Year, "SELECT V3 FROM Tran1 WHERE ExternalVchId = 'SO-1'").Fields(0).Value)
        Assert.Equal(Master(14, "Local Purchase").Fields("Code").Value, Run(Year, "SELECT V3 FROM Tran1 WHERE ExternalVchId = 'PO-1'").Fields(0).Value)
        ' The purchase brings 20 bulbs into the godown's default bin, the sale takes 10 out.
        Dim Stock As ADODB.Recordset = Run(Year, "SELECT V1 FROM MasterBinItem WHERE VchNo = ? AND MasterCode2 = ?", "PU/1", Master(130, "Warehouse").Fields("Code").Value)
        Assert.Equal(20.0, CDbl(Stock.Fields(0).Value))
        Assert.Equal(-10.0, CDbl(Run(Year, "SELECT V1 FROM MasterBinItem WHERE VchNo = ?", "S/1").Fields(0).Value))
        ' Regenerated, the purchase line keeps its 1600 as the import gave it (Tally's sign) and no
        ' tax of its own, its tax being in the bill sundries.
        Dim Line As ADODB.Recordset = Run(Year, "SELECT V3, V16 FROM Tran2 WHERE TranType = 1 AND VchNo = ?", "PU/1")
        Assert.Equal({-1600.0, 0.0}, {CDbl(Line.Fields(0).Value), CDbl(Line.Fields(1).Value)})
    End Sub

    <Fact>
    Public Sub EscapeStopsARunningImportAfterAsking()
        ImportMastersWithBin()
        Dim A As New Answerer
        Dim Asked As New List(Of String)
        Dim F As New FrmImportVouchers
        ' Escape as the payments start, after the receipt is saved; the quit question is answered Yes.
        AddHandler F.lblVchDetails.TextChanged, Sub()
                                                    If F.lblVchDetails.Text.StartsWith("Checking Voucher  Payment") Then
                                                        F.GetType().GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(F, {New KeyEventArgs(Keys.Escape)})
                                                    End If
                                                End Sub
        A.OnDialog = Function(D)
                         If TypeOf D Is FrmSeriesConfigure Then CType(D, FrmSeriesConfigure).CmdSave.PerformClick() : Return True
                         If Not TypeOf D Is FrmAskYesNo Then Return False
                         Asked.Add(CType(D, FrmAskYesNo).MSG)
                         CType(D.Controls("cmdOk"), Button).PerformClick()
                         Return True
                     End Function
        F.TallyXMlFile = Data("TallyVouchers.xml")
        F.Show()
        F.txtStartDate.Text = "01-04-2024" : F.txtEndDate.Text = "30-04-2024"
        F.CheckBoxAcc1.Checked = True : F.CheckBoxAcc2.Checked = True
        Using A
            F.CmdSave.PerformClick()
        End Using
        Assert.Equal({"Do you want to quit ?"}, Asked)
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT VchType FROM Tran1")
        Assert.Equal(1, Rs.RecordCount)
        Assert.Equal(14.0, CDbl(Rs.Fields(0).Value))
    End Sub

    <Fact>
    Public Sub NoKindTickedAndAFileThatIsNoExportGetTheProgramsMessages()
        Dim A As New Answerer
        ImportVouchers(A, Data("TallyVouchers.xml"), Sub(V) Return)
        Assert.Equal({"Please Select Any Voucher To Import !"}, A.Messages)

        Dim NotXml As String = IO.Path.Combine(Fx.DataDir, "export.txt")
        IO.File.WriteAllText(NotXml, "Date,VchNo,Amount")
        A = New Answerer
        ImportVouchers(A, NotXml, Sub(V) V.CheckBoxAcc1.Checked = True)
        Assert.Single(A.Messages)
        Assert.StartsWith("LoadXmlFile failed: " & NotXml, A.Messages(0))
        Assert.Empty(A.ErrorList)

        A = New Answerer
        Using A
            Assert.False(StartModule.ImportMasters(NotXml))
        End Using
        Assert.Equal({"Can't Read Tally XML File " & NotXml}, A.Messages)
    End Sub

    <Fact>
    Public Sub EachSaleTakesItsConsigneesStateAndTheGSTDetailsNameThePlaceOfSupply()
        ImportMastersWithBin()
        SaveSalePurchaseTypes()
        ' TallyStates.xml: Patel Agencies, a ledger in Gujarat (24), and April's sales S/11 to it
        ' (consignee in Gujarat), S/12 to Ramesh Traders (Delhi, 7) and S/13 to Patel Agencies with
        ' the consignee's state misspelt "Gujrat", which the company lacks: it takes Delhi. The
        ' billing details keep the state master's code; their Aadhaar number, which the export
        ' does not give, stays blank.
        Using New Answerer
            Assert.True(StartModule.ImportMasters(Data("TallyStates.xml")))
        End Using
        ImportVouchers(New Answerer, Data("TallyStates.xml"), Sub(V) V.CheckBoxInv1.Checked = True)
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT T.VchNo, M.Name, M.V2, B.AadharNo FROM (BillSettlement B INNER JOIN Tran1 T ON T.VchCode = B.VchCode) INNER JOIN Master1 M ON M.Code = B.StateName WHERE M.MasterType = 56 ORDER BY T.VchNo")
        Dim Lines As New List(Of String)
        Do While Not Rs.EOF
            Lines.Add(Trim(Rs.Fields(0).Value) & " " & Rs.Fields(1).Value & " " & CDbl(Rs.Fields(2).Value) & " [" & Rs.Fields(3).Value & "]")
            Rs.MoveNext()
        Loop
        Assert.Equal({"S/11 Gujarat 24 []", "S/12 Delhi 7 []", "S/13 Delhi 7 []"}, Lines)

        ' The GSTR-1 details: the import leaves the place of supply to the party's ledger (GST
        ' report basis 1), named with its state code.
        Fx.Activate()
        AppGlobals.LoadCompanySettings()
        If ReportConnection.State = 0 Then ReportConnection.Open()
        Call New ReportRunner().Run("GSTRepModule", "loadReconcileGSTR1_Details", 0, #4/1/2024#, 1, #4/30/2024#, 5, "N")
        Rs = AppGlobals.QueryExecutor.RunTmpSqlQueryReturn("SELECT T1, T3, T4, V9 FROM ReportLoadData ORDER BY T1", 1)
        Lines.Clear()
        Do While Not Rs.EOF
            Lines.Add(Rs.Fields(0).Value & " " & Rs.Fields(1).Value & " " & Rs.Fields(2).Value & " " & CDbl(Rs.Fields(3).Value))
            Rs.MoveNext()
        Loop
        Assert.Equal({"S/11 Patel Agencies Gujarat 24", "S/12 Ramesh Traders Delhi 7", "S/13 Patel Agencies Gujarat 24"}, Lines)
        ' The sale register lists the inter-state sales to Patel Agencies, whose ledger names no country
        ' the company holds: 500 and 100 zero rated (Central Sale), the country blank.
        Dim L As ListView = New ReportRunner().Run("VATReportModule", "LoadVATRegister_SaleBillWise", 0, #4/1/2024#, 1, #4/30/2024#)
        Assert.Equal({"12-04-2024|S/11|Patel Agencies||500.00|0.00|0.00|0.00|500.00|||", "14-04-2024|S/13|Patel Agencies||100.00|0.00|0.00|0.00|100.00|||"}, {Row(L, 0), Row(L, 2)})
    End Sub
End Class

''' <summary>
''' The tax category screen (TaxCat) on the working company: a key that types nothing leaves a rate
''' alone.
''' </summary>
Public Class TaxCategoryScreenTests
    Implements IDisposable

    Private ReadOnly Fx As New CompanyFixture

    Public Sub New()
        Fx.MakeWorking()
        Fx.Config.DeActivateAddOn()
        CompanyFixture.SetDataDir(Fx.DataDir)
        Assert.True(StartModule.OpenDollarCompany(Fx.CompanyCode))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Fx.Dispose()
    End Sub

    <Fact>
    Public Sub EndCtrlDeleteAndBackspaceAtTheStartOfARateKeepIt()
        Using F As New FrmConfigTaxCat
            F.Show()
            Dim Rate As TextBox = F.Controls("txtRate4")
            Dim OnKeyDown = GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            For Each K As Keys In {Keys.End, Keys.ControlKey Or Keys.Control, Keys.C Or Keys.Control, Keys.Delete, Keys.Back}
                Rate.SelectionStart = 0
                OnKeyDown.Invoke(Rate, {New KeyEventArgs(K)})
                Assert.Equal("12", Rate.Text)
            Next
            ' A digit typed there replaces the rate.
            OnKeyDown.Invoke(Rate, {New KeyEventArgs(Keys.D7)})
            Assert.Equal("", Rate.Text)
        End Using
    End Sub
End Class
