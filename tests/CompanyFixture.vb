Imports System.IO
Imports GALRAZO

''' <summary>
''' One company made the way the program makes it, for the tests of every report and screen: a new data folder
''' named in the registry (HKCU\DollarERP\SetDataDir, model Acc_Model), a company created there by
''' the library example's WorkingCompany.Create (CreateCompDB.ACCDatabase with the default rows of
''' its InsertDefault… procedures, its working file made by TmpDatabase), and the company opened by
''' MasterConfig.ActivateAddOn. Use it as IClassFixture(Of CompanyFixture), or New CompanyFixture
''' where each test needs its own company; MakeWorking gives it what a user's company has.
''' </summary>
Public Class CompanyFixture
    Implements IDisposable

    Public Const StartFYear As String = "2024"
    Public ReadOnly DataDir As String = CompanyFile.NewFolder()
    Public ReadOnly CompanyCode As String
    Public ReadOnly CompanyConn As String
    Public ReadOnly YearConn As String
    Public ReadOnly TmpName As String = "Tmp" & Guid.NewGuid().ToString("N").Substring(0, 8)
    Public ReadOnly Config As New MasterConfig

    Public Sub New()
        SetDataDir(DataDir)
        Dim Creator As CreateCompDB = LibraryExample.WorkingCompany.Create(StartFYear, TmpName)
        If Creator Is Nothing Then Throw New InvalidOperationException("ACCDatabase made no company in " & DataDir)
        CompanyCode = Creator.CompanyCode
        CompanyConn = CompanyFile.JetString(DataDir & "\" & CompanyCode & "\db.dds")
        YearConn = CompanyFile.JetString(DataDir & "\" & CompanyCode & "\db" & StartFYear & ".dds")
        Activate()
    End Sub

    ''' <summary>
    ''' Gives this company what the library example gives a user's company (WorkingCompany: its
    ''' record, then, opened again so the library reads the record, its masters) and returns each
    ''' master's code by name.
    ''' </summary>
    Public Function MakeWorking() As Dictionary(Of String, Long)
        LibraryExample.WorkingCompany.AddCompanyInfo(CompanyConn, StartFYear)
        Config.DeActivateAddOn()
        Activate()
        Return LibraryExample.WorkingCompany.AddMasters(Config, YearConn)
    End Function

    ''' <summary>Opens this company again as the program's company (after a test opened another).</summary>
    Public Sub Activate()
        SetDataDir(DataDir)
        Dim Ack As String = Config.ActivateAddOn(YearConn, CompanyConn, "Acc_Model")
        If Ack <> "Sucess" Then Throw New InvalidOperationException(Ack)
    End Sub

    ''' <summary>Names Folder as the program's data folder, for the file model.</summary>
    Public Shared Sub SetDataDir(ByVal Folder As String)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "SetDataDir", Folder)
        Microsoft.Win32.Registry.SetValue("HKEY_CURRENT_USER\DollarERP", "StringModel", "Acc_Model")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Config.DeActivateAddOn()
        If ReportConnection.State = 1 Then ReportConnection.Close()
        If AuditConnection.State = 1 Then AuditConnection.Close()
        File.Delete(Path.Combine(Path.GetDirectoryName(GetType(CreateCompDB).Assembly.Location), TmpName & ".dds"))
    End Sub
End Class
