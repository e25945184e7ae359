''' <summary>
''' The library as a caller uses it: create a company a user can work in (WorkingCompany), open it,
''' save a few accounts and run one master list, printing its rows. The data folder is the first
''' argument (a temporary folder when none is given); TallyToDollar imports into the company made.
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        Dim DataDir As String = If(Args.Length > 0, Args(0), IO.Path.Combine(IO.Path.GetTempPath(), "galrazo-example"))
        IO.Directory.CreateDirectory(DataDir)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", DataDir)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", "Acc_Model")

        ' A new company: COMPnnnn with its company file and its year file, and its record.
        Dim TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim Creator As CreateCompDB = WorkingCompany.Create("2024", TmpName)
        If Creator Is Nothing Then Console.WriteLine("No company made in " & DataDir) : Return
        Dim Folder As String = DataDir & "\" & Creator.CompanyCode
        WorkingCompany.AddCompanyInfo(Jet(Folder & "\db.dds"), "2024")
        Console.WriteLine("Company " & Creator.CompanyCode & " in " & DataDir)

        Dim Masters As New MasterConfig
        Dim Ack As String = Masters.ActivateAddOn(Jet(Folder & "\db2024.dds"), Jet(Folder & "\db.dds"), "Acc_Model")
        If Ack <> "Sucess" Then Console.WriteLine("Can't open the company: " & Ack) : Return
        Dim Info As CompanyInfo.udtCompanyInfo = New CompanyInfo().LoadCompanyInfo("")
        Console.WriteLine(Info.Name & ", " & Info.Add1 & ", " & Info.State & ", year from " & Format(Info.FYBegin, "dd-MM-yyyy") & If(Info.EnableGST, ", GST", ""))
        Console.WriteLine()
        Dim Code As Dictionary(Of String, Long) = WorkingCompany.AddMasters(Masters, Jet(Folder & "\db2024.dds"), Console.Out)

        Console.WriteLine()
        For Each Party As Object() In {New Object() {"Ram Traders", 1500.0, 1, "Sundry Debtors"}, New Object() {"Shyam and Sons", 700.0, 2, "Sundry Creditors"}}
            Dim Account As New MasterConfig.udtMasterAcc
            Account.Name = Party(0) : Account.PrintName = Party(0) : Account.UnderGrp = Code(Party(3))
            Account.OpnBal = Party(1) : Account.OpnBalDRCR = Party(2)
            Console.WriteLine("Account " & Account.Name & ": " & Masters.SetAccountMaster(Account, "Admin"))
        Next

        ' The list of accounts, as a report window runs it.
        Dim Heading As New Label, Bar As New ProgressBar, List As New ListView
        Dim Filters As New ArrayList From {"", "ALL", "", "", "N"}
        Dim Totals(10) As String, Selected() As String = {}
        Dim H2 As New Label, H3 As New Label, H4 As New Label, H5 As New Label
        Dim F1 As New Label, F2 As New Label, F3 As New Label, F4 As New Label
        Dim Refresh As New CheckBox, Reload As Boolean
        Call New MasterListModule().LoadAccountListMaster(Heading, Bar, List, Filters, Totals, H2, H3, H4, H5, F1, F2, F3, F4, Selected, Refresh, Reload)

        Console.WriteLine()
        Console.WriteLine(Heading.Text)
        Console.WriteLine(String.Join(" | ", List.Columns.Cast(Of ColumnHeader).Select(Function(C) C.Text)))
        For Each Row As ListViewItem In List.Items
            Console.WriteLine(String.Join(" | ", Row.SubItems.Cast(Of ListViewItem.ListViewSubItem).Take(List.Columns.Count).Select(Function(S) S.Text)))
        Next
        Console.WriteLine("Total | | | " & Totals(3) & " | " & Totals(4))
        Masters.DeActivateAddOn()
        IO.File.Delete(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub

    Private Function Jet(ByVal File As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File
    End Function
End Module
