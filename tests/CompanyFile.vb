Imports System.IO

''' <summary>A fresh, empty company file for a test, made through the ADOX stand-in.</summary>
Public Module CompanyFile
    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "galrazo-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function JetString(ByVal file As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file
    End Function
End Module
