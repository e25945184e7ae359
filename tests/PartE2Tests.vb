Imports GALRAZO

''' <summary>
''' The account reports of AccRepModule part E2, run as a report window runs them, on
''' VoucherFixture's company with June 2024 vouchers, plus what the reports read and screens
''' outside this project write (inserted, as ConfigurationTests and PartE1Tests do): the company
''' record (financial year and books from 1-Apr-2024, two decimals, English dates) and each
''' account's Master2 row (V16 0: an account of its own, not a sub-account). The report working
''' file is made by CreateCompDB.TmpDatabase, as the program makes it. Dates show as the
''' program's users see them (en-IN, dd-MM-yyyy).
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
        DatabaseHandles.Connection2.Execute("INSERT INTO Master2 (Code, MasterType, V16, V17) SELECT Code, 2, 0, 0 FROM Master1 WHERE MasterType = 2")
        Dim Creator As New CreateCompDB
        Creator.TmpDatabase(TmpName)
        Return Co
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Co.Config.DeActivateAddOn()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        If AuditConnection.State = 1 Then AuditConnection.Close()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class
