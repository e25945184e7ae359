Imports GALRAZO

''' <summary>
''' The tax and analysis reports of part H (VATReportModule, GSTRepModule, TDSTCSRepModule,
''' SaleAnalysRepModule, PurAnalysRepModule), run as a report window runs them, on VoucherFixture's
''' company with its June 2024 vouchers (P/1 purchase of 20 Shirt at 450 and 10 Trouser at 800 from
''' Shyam and Sons, S/1 sale of 5 Shirt at 600 and 2 Trouser at 1000 to Ram Traders, SR/1 return of
''' 1 Shirt, PR/1 return of 1 Trouser, all at GST 6% + 6%), plus: the company record (financial
''' year and books from 1-Apr-2024, English dates), the report working file and the Nepali dates
''' (CreateCompDB.TmpDatabase), TDS category Contractors with a deduction of 100 from Shyam and
''' Sons' payment PY/1 of 5000 and its deposit, TCS of 40 collected on Ram Traders' receipt R/1 and
''' Shyam and Sons' GSTR-2A invoice P/1. Nothing in the program writes TDS, TCS or GST2ASummary (a
''' voucher screen and the GST portal import outside this project do), so those rows are inserted.
''' Dates show in the form the reports build their Jet date literals from (dd-MMM-yyyy).
''' </summary>
Public Class HReportsCompany
    Implements IDisposable
    Public ReadOnly Co As MastersFixture.MastersCompany = VoucherFixture.NewCompanyWithVouchers()
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)

    Public Sub New()
        DatabaseHandles.CompanyConnection.Execute("INSERT INTO CompanyInfo (Name, Country, State, FYBegin, BooksFrom, CurrSymbol, CurrFormat, DateType) VALUES ('Asha Traders', 'India', 'Delhi', #01-Apr-2024#, #01-Apr-2024#, 'Rs.', '##,##,##0.00', '')")
        AppGlobals.LoadCompanySettings()
        Dim Category As New MasterConfig.udtMasterGeneral
        Category.Name = "Contractors" : Category.PrintName = Category.Name : Category.MasterType = 201
        Assert.Equal("Saved", Co.Config.SetGeneralMaster(Category, "Admin"))
        Co.Code("Contractors") = Co.Config.AfterSaveMasterCode
        For Each T As Object() In {New Object() {1, Co.Code("PY/1"), PAYMENT, "21-Jun-2024", 5000, 100, ""}, New Object() {2, Co.Code("C/1"), CONTRA, "07-Jul-2024", 0, 100, "CH-7"}}
            DatabaseHandles.Connection2.Execute("INSERT INTO TDS (Method, RefNo, RefCode, SrNo, VchCode, VchType, MasterCode1, MasterCode2, EntryDate, DateOfCr, VchAmt, TDSRate, TDSAmt, ChalanNo, Quater) VALUES (" &
                T(0) & ", 'T/1', 1, 1, " & T(1) & ", " & T(2) & ", " & Co.Code("Shyam and Sons") & ", " & Co.Code("Contractors") & ", #" & T(3) & "#, #" & T(3) & "#, " & T(4) & ", 2, " & T(5) & ", '" & T(6) & "', 1)")
        Next
        DatabaseHandles.Connection2.Execute("INSERT INTO TCS (Method, RefNo, VchCode, VchType, MasterCode1, MasterCode2, EntryDate, DateOfCredit, VchAmt, TCSRate, TCSAmt, OtherAmt, CategoryCode, SubCategoryCode) VALUES (1, 'C/1', " &
            Co.Code("R/1") & ", " & RECEIPT & ", " & Co.Code("Ram Traders") & ", " & Co.Code("Ram Traders") & ", #21-Jun-2024#, #21-Jun-2024#, 4000, 1, 40, 4040, '206C', 'A')")
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, InvType, TotalAmt) VALUES (1, '07AAACR1234A1Z5', #15-Jun-2024#, 'P/1', 'R', 0)")
        DatabaseHandles.Connection2.Execute("INSERT INTO GST2ASummary (RecType, GSTIN, Dated, VchNo, TotalAmt, TaxableAmt, TaxRate, CGST, SGST) VALUES (2, '07AAACR1234A1Z5', #15-Jun-2024#, 'P/1', 19040, 17000, 12, 1020, 1020)")
        Call New CreateCompDB().TmpDatabase(TmpName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        If AuditConnection.State = 1 Then AuditConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class

Public Class PartHTests
    Implements IClassFixture(Of HReportsCompany), IDisposable

    Private ReadOnly Co As MastersFixture.MastersCompany
    Private ReadOnly Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly F As Date = #6/1/2024#, T As Date = #6/30/2024#
    Private Labels As Dictionary(Of String, Windows.Forms.Label)
    Private Footer() As String

    Public Sub New(ByVal Fixture As HReportsCompany)
        Co = Fixture.Co
        Dim C As New Globalization.CultureInfo("en-IN")
        C.DateTimeFormat.ShortDatePattern = "dd-MMM-yyyy"
        Threading.Thread.CurrentThread.CurrentCulture = C
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Threading.Thread.CurrentThread.CurrentCulture = Culture
    End Sub

    ''' <summary>
    ''' Runs report Proc of class Module as a report window does: fresh labels, list, progress bar
    ''' and footer, the filters given by index (the others "N"), the stop flag cleared. Returns the
    ''' filled list.
    ''' </summary>
    Private Function Run(ByVal [Module] As String, ByVal Proc As String, ByVal ParamArray Filters() As Object) As Windows.Forms.ListView
        ' Named rather than typed, so this file builds while part H's files are still out of the build.
        Dim Reports As Type = GetType(AppGlobals).Assembly.GetType("GALRAZO." & [Module], True)
        Dim M As Reflection.MethodInfo = Reports.GetMethod(Proc)
        Dim RF As New ArrayList(Enumerable.Repeat(Of Object)("N", 30).ToArray())
        For i As Integer = 0 To Filters.Length - 1 Step 2
            RF(Filters(i)) = Filters(i + 1)
        Next
        Dim List As New Windows.Forms.ListView
        Dim Ps() As Reflection.ParameterInfo = M.GetParameters()
        Dim Args(Ps.Length - 1) As Object
        Labels = New Dictionary(Of String, Windows.Forms.Label)
        For i As Integer = 0 To Ps.Length - 1
            Select Case Ps(i).Name
                Case "MastList" : Args(i) = List
                Case "PrgressBar" : Args(i) = New Windows.Forms.ProgressBar
                Case "ReportFilters" : Args(i) = RF
                Case "Throw_Total_Footer" : Args(i) = New String(49) {}
                Case "SelectedMaster" : Args(i) = New String() {}
                Case "RefreshReport" : Args(i) = New Windows.Forms.CheckBox
                Case "ReportReload" : Args(i) = False
                Case Else
                    Labels(Ps(i).Name) = New Windows.Forms.Label With {.Text = "old"}
                    Args(i) = Labels(Ps(i).Name)
            End Select
        Next
        AppGlobals.reportAbort = False
        M.Invoke(Activator.CreateInstance(Reports), Args)
        Dim FI As Integer = Array.FindIndex(Ps, Function(P) P.Name = "Throw_Total_Footer")
        If FI >= 0 Then Footer = Args(FI)
        Return List
    End Function

    ''' <summary>A row's cells up to the list's last column, joined by "|".</summary>
    Private Shared Function Row(ByVal List As Windows.Forms.ListView, ByVal Index As Integer) As String
        Return String.Join("|", List.Items(Index).SubItems.Cast(Of Windows.Forms.ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text))
    End Function

    ''' <summary>The first row whose first cell is Text.</summary>
    Private Shared Function RowOf(ByVal List As Windows.Forms.ListView, ByVal Text As String) As String
        For i As Integer = 0 To List.Items.Count - 1
            If List.Items(i).Text = Text Then Return Row(List, i)
        Next
        Return Nothing
    End Function

    ''' <summary>The column headings joined by "|".</summary>
    Private Shared Function Heads(ByVal List As Windows.Forms.ListView) As String
        Return String.Join("|", List.Columns.Cast(Of Windows.Forms.ColumnHeader).Select(Function(C) C.Text))
    End Function

    ''' <summary>The footer totals from Index on, joined by "|".</summary>
    Private Function Foot(ByVal Index As Integer, ByVal Count As Integer) As String
        Return String.Join("|", Footer.Skip(Index).Take(Count))
    End Function
End Class
