Imports GALRAZO

''' <summary>
''' The company the outstanding, gate pass, audit and approval reports (part I) run on:
''' VoucherFixture's company with June 2024 vouchers, plus the company record (financial year
''' and books from 1-Apr-2024, currency Rs. with two decimals, English dates), which screens
''' outside this project write and so is inserted, as PartE1Tests does; the outstanding reports'
''' own party groups under their fixed codes, Debtors (116, holding Local Debtors) and
''' Creditors (117); and under Creditors, Gopal Suppliers with purchase P/2 of 10-Jun-2024 (1120) and payment PY/2 of 25-Jun-2024 settling 400 of it.
''' </summary>
Public Module PartIFixture
    Public Function NewCompany() As MastersFixture.MastersCompany
        Dim Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        For Each G As Object() In {New Object() {116L, "Debtors"}, New Object() {117L, "Creditors"}}
            Dim Grp As New MasterConfig.udtMasterAccGrp
            Grp.MasterCode = G(0) : Grp.Name = G(1) : Grp.PrimaryGrp = True
            Save(Co, Grp.Name, Co.Config.SetAccountGrpMaster(Grp, "Admin"))
        Next
        Dim Local As New MasterConfig.udtMasterAccGrp
        Local.MasterCode = Co.Code("Local Debtors") : Local.Name = "Local Debtors" : Local.AliasName = "LD" : Local.UnderGrp = 116
        Save(Co, Local.Name, Co.Config.SetAccountGrpMaster(Local, "Admin"))
        Dim Acc As New MasterConfig.udtMasterAcc
        Acc.Name = "Gopal Suppliers" : Acc.PrintName = Acc.Name : Acc.UnderGrp = 117
        Save(Co, Acc.Name, Co.Config.SetAccountMaster(Acc, "Admin"))
        Dim Gopal As Long = Co.Code("Gopal Suppliers")

        Dim P2 As InventryVoucherUDT.TranSaleVchHeaderDetails = VoucherFixture.NewInvVoucher(Co, PURCHASE, "P/2", #6/10/2024#, Gopal, Co.Code("GST Purchase"), {New Object() {Co.Code("Trouser"), 2.0, 500.0}}, Nothing)
        Co.Code("P/2") = New InventryVoucherUDT().SaveInvVoucher(P2, PURCHASE, Nothing, 0, "", #4/1/2024#, False, False, #4/1/2024#, True)
        Dim Bill As AccountingVoucherUDT.udtMasterOpn = VoucherFixture.NewBill(Gopal, "Adj. Ref.", "P/2", 1, 400.0)
        Bill.DebitAmt = 400 : Bill.CreditAmt = 0 : Bill.Amount = 400 : Bill.DC_Nature = 1 : Bill.Dated = #6/25/2024# : Bill.DueDate = #6/25/2024#
        Co.Code("PY/2") = VoucherFixture.SaveAcc(Co, PAYMENT, "PY/2", #6/25/2024#, {New Object() {Gopal, -400.0}, New Object() {Co.Code("Bank"), 400.0}}, {Bill})
        Return Co
    End Function

    Private Sub Save(ByVal Co As MastersFixture.MastersCompany, ByVal Name As String, ByVal Ack As String)
        Assert.Equal("Saved", Ack)
        Co.Code(Name) = Co.Config.AfterSaveMasterCode
    End Sub
End Module

''' <summary>One report run as a report window runs it, and what it filled.</summary>
Public Class PartIRun
    Public List As New Windows.Forms.ListView
    Public Labels As New Dictionary(Of String, Windows.Forms.Label)
    Public Footer() As String

    ''' <summary>
    ''' Runs report Proc of class Cls (OutStandRepModule, AdvInvRepModule, ...) with fresh labels,
    ''' list, progress bar and footer, the filters given by index (the others "N"), the stop flag
    ''' cleared.
    ''' </summary>
    Public Shared Function Run(ByVal Cls As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As PartIRun
        ' Named rather than typed, so this file builds while part I's files are still out of the build.
        Dim Reports As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO." & Cls, True)
        Dim M As Reflection.MethodInfo = Reports.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 30).ToArray())
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim R As New PartIRun
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        For i As Integer = 0 To Ps.Length - 1
            Select Case Ps(i).Name
                Case "MastList" : Args(i) = R.List
                Case "PrgressBar" : Args(i) = New Windows.Forms.ProgressBar
                Case "ReportFilters" : Args(i) = RF
                Case "Throw_Total_Footer" : Args(i) = New String(49) {}
                Case "SelectedMaster" : Args(i) = New String() {}
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox
                Case "ReportReload" : Args(i) = False
                Case Else
                    R.Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = R.Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Reports), Args)
        R.Footer = Args(Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer"))
        Return R
    End Function
End Class
