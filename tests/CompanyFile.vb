Imports System.IO
Imports Microsoft.Win32

''' <summary>A fresh, empty company file for a test, made through the ADOX stand-in.</summary>
Public Module CompanyFile
    ' This run's folders, and the data folder and model the registry named before the run: when the
    ' tests' domain unloads (the run's end under dotnet test; the process's end without a domain of
    ' their own) the folders go, galrazo-tests with them when empty, and the registry names those again.
    Private ReadOnly Run As String = Path.Combine(Path.GetTempPath(), "galrazo-tests", Guid.NewGuid().ToString("N"))
    Private ReadOnly Saved As Object() = {Registry.GetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", Nothing), Registry.GetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", Nothing)}

    Sub New()
        AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf Restore
        AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf Restore
    End Sub

    Private Sub Restore(ByVal sender As Object, ByVal e As EventArgs)
        For I As Integer = 0 To 1
            Dim Name As String = {"SetDataDir", "StringModel"}(I)
            If Saved(I) Is Nothing Then Registry.CurrentUser.CreateSubKey("DollarERP").DeleteValue(Name, False) Else Registry.SetValue("HKEY_CURRENT_USER\DollarERP", Name, Saved(I))
        Next
        If Directory.Exists(Run) Then Directory.Delete(Run, True)
        Try
            Directory.Delete(Path.GetDirectoryName(Run))
        Catch ex As IOException
        End Try
    End Sub

    Public Function NewFolder() As String
        Dim dir As String = Path.Combine(Run, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    Public Function JetString(ByVal file As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file
    End Function
End Module
