''' <summary>
''' The library as a caller uses it: create a company, open it, save a few masters and run one
''' master list, printing its rows. The data folder is the first argument (a temporary folder
''' when none is given).
''' </summary>
Module Program
    Sub Main(ByVal Args() As String)
        Dim DataDir As String = If(Args.Length > 0, Args(0), IO.Path.Combine(IO.Path.GetTempPath(), "galrazo-example"))
        IO.Directory.CreateDirectory(DataDir)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", DataDir)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", "Acc_Model")

        ' A new company: COMPnnnn with its company file and its year file.
        Dim Creator As New CreateCompDB
        Creator.ACCDatabase("2024")
        Dim Folder As String = DataDir & "\" & Creator.CompanyCode
        Console.WriteLine("Company " & Creator.CompanyCode & " in " & DataDir)

        Dim Masters As New MasterConfig
        Dim Ack As String = Masters.ActivateAddOn(Jet(Folder & "\db2024.dds"), Jet(Folder & "\db.dds"), "Acc_Model")
        If Ack <> "Sucess" Then Console.WriteLine("Can't open the company: " & Ack) : Return

        Dim Group As New MasterConfig.udtMasterAccGrp
        Group.Name = "Sundry Debtors" : Group.PrimaryGrp = True
        Console.WriteLine("Account group " & Group.Name & ": " & Masters.SetAccountGrpMaster(Group, "Admin"))
        Dim GroupCode As Long = Masters.AfterSaveMasterCode
        For Each Party As Object() In {New Object() {"Ram Traders", 1500.0, 1}, New Object() {"Shyam and Sons", 700.0, 2}}
            Dim Account As New MasterConfig.udtMasterAcc
            Account.Name = Party(0) : Account.PrintName = Party(0) : Account.UnderGrp = GroupCode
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
    End Sub

    Private Function Jet(ByVal File As String) As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & File
    End Function
End Module
