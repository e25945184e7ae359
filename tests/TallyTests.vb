Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports GALRAZO
Imports TallyToDollar

''' <summary>
''' TallyToDollar's jobs, run in-process the way its start runs them (StartModule), on a company
''' made by CreateCompDB and the Tally exports in tests/data. The dialogs a job opens are answered
''' by an Answerer; each test reads back the rows the job wrote.
''' </summary>
Public Class TallyTests
    Implements IDisposable

    Private ReadOnly Fx As New CompanyFixture
    Private ReadOnly Year As New ADODB.Connection

    ''' <summary>
    ''' The groups, store group, tax categories, sale/purchase types and voucher series a company
    ''' starts with, which the import maps Tally's onto (Sundry Debtors and Creditors under the codes
    ''' the program knows them by), the company record, and the company opened by the program's start.
    ''' </summary>
    Public Sub New()
        Year.Open(Fx.YearConn)
        For Each G As Object() In {New Object() {"Sundry Debtors", 116}, New Object() {"Sundry Creditors", 117}, New Object() {"Cash-in-Hand", 0}, New Object() {"Duties & Taxes", 0}}
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.Name = G(0) : Grp.MasterCode = G(1) : Grp.PrimaryGrp = True
            Assert.Equal("Saved", Fx.Config.SetAccountGrpMaster(Grp, "Admin"))
        Next
        Dim Stores As New MasterConfig.udtMasterMCGrp
        Stores.Name = "Stores" : Stores.PrimaryGrp = True
        Assert.Equal("Saved", Fx.Config.SetMCGrpMaster(Stores, "Admin"))
        For Each Rate As Integer In {18, 12}
            Dim Tax As New MasterConfig.udtMasterTaxCategory
            Tax.Name = "GST " & Rate & "%" : Tax.TaxIGST = Rate : Tax.TaxCGST = Rate / 2 : Tax.TaxSGST = Rate / 2
            Assert.Equal("Saved", Fx.Config.SetTaxCategoryMaster(Tax, "Admin"))
        Next
        For Each T As String In {"Local Sale", "Central Sale"}
            Dim ST As New MasterConfig.udtMasterSalePurchaseType
            ST.Name = T
            Assert.Equal("Saved", Fx.Config.SetSaleTypeMaster(ST, "Admin"))
            ST.Name = T.Replace("Sale", "Purchase")
            Assert.Equal("Saved", Fx.Config.SetPurchaseTypeMaster(ST, "Admin"))
        Next
        ' Nothing in the code writes voucher series: one for each kind imported.
        For Each S As Object() In {New Object() {"Main Sales", 9}, New Object() {"Main Challan", 11}, New Object() {"Main Receipt", 14}, New Object() {"Main Payment", 19}}
            Run(Year, "INSERT INTO Master1 (Code, MasterType, Name, V1) VALUES (?, 21, ?, ?)", 100 + S(1), S(0), S(1))
        Next
        Dim Company As New ADODB.Connection
        Company.Open(Fx.CompanyConn)
        Run(Company, "INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, EnableGST) VALUES (?, ?, ?, ?, ?, ?)", "Tally Test Co", "India", "Delhi", #4/1/2024#, #4/1/2024#, True)
        Company.Close()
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
        SaveTaxCategories()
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
        Assert.NotNull(Master(11, "Warehouse"))
        Assert.Equal(4, CInt(Run(MyAtConn, "SELECT COUNT(*) AS N FROM DollarTbSeriesMast").Fields("N").Value))

        ' A ledger under a group Dollar lacks, and an item whose rate has no category, are logged, not saved.
        Assert.Null(Master(2, "Petty Cash"))
        Assert.Null(Master(6, "Ceiling Fan"))
        Dim Log As String() = IO.File.ReadAllLines(IO.Path.Combine(My.Application.Info.DirectoryPath, "MasterLog.txt"))
        Assert.Contains(Log, Function(L) L.StartsWith("Account") AndAlso L.Contains("Petty Cash") AndAlso L.EndsWith("Account Group Not Found"))
        Assert.Contains(Log, Function(L) L.Contains("Ceiling Fan") AndAlso L.Contains("Item Tax Category Not Found  ( Name : GST 28% )"))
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

    ''' <summary>The sale/purchase type screen with its four choices made and saved.</summary>
    Private Sub SaveSalePurchaseTypes()
        Using F As New FrmSTPT
            F.Show()
            F.txtST.TextControl = "Local Sale" : F.txtSTC.TextControl = "Central Sale"
            F.txtPT.TextControl = "Local Purchase" : F.txtPTC.TextControl = "Central Purchase"
            F.CmdSave.PerformClick()
        End Using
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

    ''' <summary>The masters of TallyMasters.xml imported, and the default bin of their godown (nothing in the code writes bins).</summary>
    Private Sub ImportMastersWithBin()
        SaveTaxCategories()
        ImportMasters()
        Run(Year, "INSERT INTO Master1 (Code, MasterType, Name, V1, B2) VALUES (9001, 130, 'Rack 1', ?, -1)", Master(11, "Warehouse").Fields("Code").Value)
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

        Dim Saved As New List(Of String)
        Dim Rs As ADODB.Recordset = Run(Year, "SELECT VchType, VchNo, ExternalVchId FROM Tran1 ORDER BY ExternalVchId")
        Do While Not Rs.EOF
            Saved.Add(Rs.Fields("ExternalVchId").Value & ":" & CInt(Rs.Fields("VchType").Value) & ":" & Trim(Rs.Fields("VchNo").Value))
            Rs.MoveNext()
        Loop
        ' S-0 lies before the dates; S-2 names an item that is not there.
        Assert.Equal({"D-1:11:D/1", "P-1:19:P/1", "R-1:14:R/1", "S-1:9:S/1"}, Saved)
        Assert.Contains(A.ErrorList, Function(L) L.Contains("S/2") AndAlso L.Contains("Item Master Not Found At SrNo 1 (Name : Table Lamp)"))
        Assert.Contains(A.ErrorList, Function(L) L.Contains("S/1") AndAlso L.Contains("Voucher Save Successfully !"))
        Assert.DoesNotContain(A.ErrorList, Function(L) L.Contains("S/0"))
        ' The sale's tax ledgers became bill sundries.
        Assert.NotNull(Master(9, "CGST"))
        Assert.NotNull(Master(9, "SGST"))
        Dim Csv As String = IO.File.ReadAllText(IO.Path.Combine(My.Application.Info.DirectoryPath, "CSV.txt"))
        Assert.Contains("S/1,2,CGST, 9,90.00", Csv)
        ' The sale took the local sale type the sale/purchase type screen saved.
        Assert.Equal(Master(13, "Local Sale").Fields("Code").Value, Run(Year, "SELECT V3 FROM Tran1 WHERE ExternalVchId = 'S-1'").Fields(0).Value)

        ' Imported again, vouchers already there (by Tally's VCHKEY) are skipped.
        F = ImportVouchers(New Answerer, Data("TallyVouchers.xml"), Sub(V) V.CheckBoxInv1.Checked = True)
        Assert.DoesNotContain(F.ListBox1.Items.Cast(Of String), Function(L) L.Contains("S/1"))
        Assert.Contains(F.ListBox1.Items.Cast(Of String), Function(L) L.Contains("S/2"))
        Assert.Equal(4, Run(Year, "SELECT VchCode FROM Tran1").RecordCount)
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
End Class
