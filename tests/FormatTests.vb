' Tests the shared formatters by changing the global settings they read and putting the settings
' back afterwards. Each test instance records the database model, currency format and Nepali flag
' in its fields when it is built. Dispose restores those three values and closes the audit
' connection if a test left it open. OpenNewFile creates an Access file under the folder from
' CompanyFile.NewFolder and opens the given connection on it, so date literals can be checked with
' a real query.
Imports GALRAZO

''' <summary>The formatters every report shares: an amount in words, FormatAmount's two groupings,
''' the date literal of each database model and a date as the company shows it.</summary>
Public Class FormatTests
    Implements IDisposable

    ''' <summary>
    ''' One folder per test instance; every file OpenNewFile creates goes under it.
    ''' </summary>
    Private ReadOnly Folder As String = CompanyFile.NewFolder()
    ''' <summary>
    ''' These values are read when the instance is built, before any test changes them, so Dispose
    ''' can put back what the earlier code had set.
    ''' </summary>
    Private ReadOnly SavedModel As String = DatabaseHandles.TextValue9
    Private ReadOnly SavedFormat As Integer = AppGlobals.DefaultInfoSettings.FormatCurrency
    Private ReadOnly SavedNepali As Boolean = AppGlobals.Comp_NepaliCompany

    Public Sub Dispose() Implements IDisposable.Dispose
        DatabaseHandles.TextValue9 = SavedModel
        AppGlobals.DefaultInfoSettings.FormatCurrency = SavedFormat
        AppGlobals.Comp_NepaliCompany = SavedNepali
        ' The Nepali test leaves AuditConnection open on a file in Folder. An ADO connection that
        ' is still open cannot be opened again.
        If DatabaseHandles.AuditConnection.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.AuditConnection.Close()
    End Sub

    ''' <summary>A new file under the test's folder, opened on cn.</summary>
    Private Function OpenNewFile(ByVal cn As ADODB.Connection, ByVal name As String) As ADODB.Connection
        Dim catalog As New ADOX.Catalog
        catalog.Create(CompanyFile.JetString(IO.Path.Combine(Folder, name)))
        ' The catalog's own connection is closed first, so only cn holds the new file.
        catalog.ActiveConnection.Close()
        cn.Open(CompanyFile.JetString(IO.Path.Combine(Folder, name)))
        Return cn
    End Function

    ''' <summary>The word builders join their parts with spaces of their own; one space is compared.</summary>
    Private Shared Function Words(ByVal value As String) As String
        ' Runs of spaces become one, for example "Rupees  Two" becomes "Rupees Two", so the test
        ' does not depend on how the builder spaces its parts.
        Return System.Text.RegularExpressions.Regex.Replace(value, " +", " ")
    End Function

    <Fact>
    Public Sub AnAmountIsWordedInLakhsAndCroresWithItsPaise()
        ' 1234506.5 splits into 12 lakh (1200000), 34 thousand, 506 and 50 paise.
        Assert.Equal("Rupees Twelve Lakh Thirty Four Thousand Five Hundred Six and Paise Fifty Only", Words(NumberToWords.ToCurrencyWords(1234506.5D, "Rupees", "Paise")))
        ' No fraction: zero groups add nothing.
        Assert.Equal("Rupees Two Crore Five Only", Words(NumberToWords.ToCurrencyWords(20000005D, "Rupees", "Paise")))
    End Sub

    <Fact>
    Public Sub FormatAmountGroupsAsTheCompanysCurrencyFormatSays()
        AppGlobals.DefaultInfoSettings.FormatCurrency = NumberToWords.CurrencyFormatIndian
        ' The Indian format groups the last three digits, then pairs: 1234567 becomes 12,34,567.
        Assert.Equal("12,34,567.50", NumberToWords.FormatAmount(1234567.5, 2))
        Assert.Equal("-1,00,00,000.000", NumberToWords.FormatAmount(-10000000, 3))
        ' NaN is shown as zero to the requested number of decimals.
        Assert.Equal("0.00", NumberToWords.FormatAmount(Double.NaN, 2))

        AppGlobals.DefaultInfoSettings.FormatCurrency = NumberToWords.CurrencyFormatBritish
        Assert.Equal("1,234,567.50", NumberToWords.FormatAmount(1234567.5, 2))
        ' With no decimals, 1234.5 comes out as 1,235.
        Assert.Equal("1,235", NumberToWords.FormatAmount(1234.5, 0))

        ' Any other setting keeps the plain number.
        AppGlobals.DefaultInfoSettings.FormatCurrency = 2
        Assert.Equal("1234567.5", NumberToWords.FormatAmount(1234567.5, 2))
    End Sub

    <Fact>
    Public Sub FormatDateLiteralGivesEachModelItsDateLiteral()
        Dim cn As ADODB.Connection = OpenNewFile(New ADODB.Connection, "db2024.dds")
        cn.Execute("CREATE TABLE Dates (VchNo varchar(10), Dated DateTime)")
        cn.Execute("INSERT INTO Dates VALUES ('S1', #31-Mar-2024#)")
        cn.Execute("INSERT INTO Dates VALUES ('S2', #01-Apr-2024#)")
        cn.Execute("INSERT INTO Dates VALUES ('S3', #02-May-2024#)")

        DatabaseHandles.TextValue9 = "Acc_Model"
        ' Under Acc_Model the literal uses # delimiters and is padded with a space on each side,
        ' so it can be joined straight into SQL.
        Assert.Equal(" #01-Apr-2024# ", SqlFormatter.FormatDateLiteral(#4/1/2024#))
        Dim rs As New ADODB.Recordset
        ' The range is half-open: S1 (31-Mar) is before it and S3 (2-May) fails the < test, which
        ' leaves only S2.
        rs.Open("SELECT VchNo FROM Dates WHERE Dated >= " & SqlFormatter.FormatDateLiteral(#4/1/2024#, 0, False) & " AND Dated < " & SqlFormatter.FormatDateLiteral(#5/2/2024#, 0, False) & " ORDER BY Dated", cn)
        Assert.Equal(1, rs.RecordCount)
        Assert.Equal("S2", rs.Fields("VchNo").Value)
        rs.Close()
        cn.Close()

        DatabaseHandles.TextValue9 = "SQL_Model"
        Assert.Equal(" '01-Apr-2024' ", SqlFormatter.FormatDateLiteral(#4/1/2024#))

        ' An unset date stands for 1 April 1900, in the caller's variable too.
        Dim unset As Date
        Assert.Equal(" '01-Apr-1900' ", SqlFormatter.FormatDateLiteral(unset))
        ' The date is passed by reference, and an unset Date comes back set to 1 April 1900.
        Assert.Equal(#4/1/1900#, unset)
    End Sub

    <Fact>
    Public Sub ANepaliCompanyShowsTheNepaliDateOfNepaliDateDds()
        OpenNewFile(DatabaseHandles.AuditConnection, "NepaliDate.dds")
        DatabaseHandles.AuditConnection.Execute("CREATE TABLE Nepalidate (RomanDate DateTime, NepaliDate varchar(10), NepaliDay float, NepaliMonth float, NepaliYear float)")
        DatabaseHandles.AuditConnection.Execute("INSERT INTO Nepalidate VALUES (#13-Apr-2024#, '2081-01-01', 1, 1, 2081)")
        DatabaseHandles.AuditConnection.Execute("INSERT INTO Nepalidate VALUES (#14-Apr-2024#, '2081-01-02', 2, 1, 2081)")

        AppGlobals.Comp_NepaliCompany = True
        Assert.Equal("2081-01-02", SqlFormatter.FormatCompanyDate(#4/14/2024#))
        ' A day the table does not hold is shown as the Roman date.
        Assert.Equal("15-04-2024", SqlFormatter.FormatCompanyDate(#4/15/2024#))

        AppGlobals.Comp_NepaliCompany = False
        Assert.Equal("14-04-2024", SqlFormatter.FormatCompanyDate(#4/14/2024#))
    End Sub
End Class
