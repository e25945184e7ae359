' Checks that dates written by SqlFormatter.FormatDateLiteral into a Jet year file through the
' shared DatabaseHandles.CacheConnection compare and read back as dates. The two rows fall on
' either side of the filter date, so exactly one row must pass the >= comparison.
Imports GALRAZO

Public Class DatabaseTests
    <Fact>
    Public Sub DateLiteralWrittenAndReadBackThroughCacheConnection()
        Dim file As String = IO.Path.Combine(CompanyFile.NewFolder(), "db2024.dds")
        Dim catalog As New ADOX.Catalog
        catalog.Create(CompanyFile.JetString(file))
        catalog.ActiveConnection.Close()
        DatabaseHandles.TextValue9 = "Acc_Model"
        ' The shared connection is closed first if open (state 1), because ADO will not change the
        ' connection string of an open connection.
        If DatabaseHandles.CacheConnection.State = 1 Then DatabaseHandles.CacheConnection.Close()
        DatabaseHandles.CacheConnection.ConnectionString = CompanyFile.JetString(file)
        DatabaseHandles.CacheConnection.Open()
        DatabaseHandles.CacheConnection.Execute("CREATE TABLE Tran1 ([VchCode] Long, [Date] DateTime, [VchAmount] Double)")
        DatabaseHandles.CacheConnection.Execute("INSERT INTO Tran1 VALUES (1," & SqlFormatter.FormatDateLiteral(CDate("01-Apr-2024")) & ", 150.5)")
        DatabaseHandles.CacheConnection.Execute("INSERT INTO Tran1 VALUES (2," & SqlFormatter.FormatDateLiteral(CDate("15-May-2024")) & ", 20)")
        Dim rs As New ADODB.Recordset
        rs.Open("SELECT VchCode, [Date], VchAmount FROM Tran1 WHERE [Date] >= " & SqlFormatter.FormatDateLiteral(CDate("02-Apr-2024")) & " ORDER BY VchCode", DatabaseHandles.CacheConnection)
        ' Only the later row meets the filter. Its date and amount must read back unchanged.
        Assert.Equal(1, rs.RecordCount)
        Assert.Equal(CDate("15-May-2024"), CDate(rs.Fields("Date").Value))
        Assert.Equal(20.0, CDbl(rs("VchAmount").Value))
        rs.Close()
        DatabaseHandles.CacheConnection.Close()
    End Sub
End Class
