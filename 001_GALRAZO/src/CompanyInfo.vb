' Connects the program to an open company and serves its data to the rest of the program through
' the shared DatabaseHandles and AppGlobals state. ActiveDatase replaces and opens two ADO
' connections, one to the company file and one to the financial-year file. It then opens an
' ADO.NET connection picked by a registry value, works out the financial-year label, sets
' client-side cursors on the shared recordsets and has AppGlobals load the settings.
' LoadCompanyInfo reads through the company connection, so ActiveDatase or ActiveMasterSYSDatabase
' must open it first. The DeActive functions close connections again, the print and page functions
' only write counters into DatabaseHandles, and the shared properties hand on what AppGlobals
' holds.
Imports GALRAZO
Imports ADODB
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Management
Imports System.Runtime.InteropServices

Imports Microsoft
Imports Microsoft.Win32

Partial Public Class CompanyInfo
    ''' <summary>
    ''' The company record as LoadCompanyInfo returns it. Most fields share a name with their
    ''' CompanyInfo column, but CompanyDateType comes from DateType, PayCategry from PayCategory,
    ''' EnableTDSTCS from EnableTTDSTCS, EnableSheCess from EnableSHE and FYSrNo from SrNo.
    ''' </summary>
    Public Structure udtCompanyInfo
        Dim Name As String
        Dim PrintName As String
        Dim ShortName As String
        Dim Country As String
        Dim State As String
        ''' <summary>
        ''' StateCode and CountryCode are not set by LoadCompanyInfo, so they stay 0 after a load.
        ''' </summary>
        Dim StateCode As Long
        Dim CountryCode As Long
        Dim FYBegin As Date
        Dim BooksFrom As Date
        Dim FirstFYDate As Date
        ''' <summary>
        ''' LoadCompanyInfo fills FirstFYDate, FirstFYDate_Roman and FYBegin_Roman with the same
        ''' FYBegin value, and BooksFrom_Roman with BooksFrom.
        ''' </summary>
        Dim FirstFYDate_Roman As Date
        Dim FYBegin_Roman As Date
        Dim BooksFrom_Roman As Date
        Dim NepaliCompany As Boolean
        Dim CompanyDateType As String
        Dim CurrSymbol As String
        Dim CurrString As String
        Dim CurrSubString As String
        Dim CurrFont As String
        Dim CurrChar As String
        Dim Add1 As String
        Dim Add2 As String
        Dim Add3 As String
        Dim Add4 As String
        Dim CIN As String
        Dim PAN As String
        Dim TelNo As String
        Dim Email As String
        Dim Fax As String
        Dim EnableGST As Boolean
        Dim EnableCess As Boolean
        Dim EnableACess As Boolean
        Dim GSTIN As String
        Dim TIN As String
        Dim GSTType As String
        Dim CessCaption As String
        Dim ACessCaption As String
        Dim TypeDealer As String
        Dim TaxRate1 As Double
        Dim TaxRate2 As Double
        Dim EnableTDS As Boolean
        Dim EnableTCS As Boolean
        Dim EnableTANNo As Boolean
        Dim EnableTDSTCS As Boolean
        Dim EnableSheCess As Boolean
        Dim PayCategry As String
        Dim CurrFormat As String
        Dim TANNo As String
        Dim TDSCircle As String
        Dim UTState As Boolean
        Dim FYSrNo As Integer
        ''' <summary>
        ''' Nothing in this class assigns the BranchComp_ fields, and LoadCompanyInfo does not read
        ''' its Branch argument.
        ''' </summary>
        Dim BranchComp_Name As String
        Dim BranchComp_PrintName As String
        Dim BranchComp_ShortName As String
        Dim BranchComp_Country As String
        Dim BranchComp_State As String
        Dim BranchComp_StateCode As Long
        Dim BranchComp_CountryCode As Long
        Dim BranchComp_Add1 As String
        Dim BranchComp_Add2 As String
        Dim BranchComp_Add3 As String
        Dim BranchComp_Add4 As String
        Dim BranchComp_CIN As String
        Dim BranchComp_PAN As String
        Dim BranchComp_TelNo As String
        Dim BranchComp_Email As String
        Dim BranchComp_Fax As String
        Dim BranchComp_EnableGST As Boolean
        Dim BranchComp_EnableCess As Boolean
        Dim BranchComp_EnableACess As Boolean
        Dim BranchComp_GSTIN As String
        Dim BranchComp_TIN As String
        Dim BranchComp_GSTType As String
        Dim BranchComp_CessCaption As String
        Dim BranchComp_ACessCaption As String
        Dim BranchComp_TypeDealer As String
        Dim BranchComp_TANNo As String
    End Structure

    ''' <summary>
    ''' Stores both codes in DatabaseHandles. CurrentPrintCopyNumber writes the same
    ''' glPrintCopyNoCode, so whichever of the two runs last decides the copy code.
    ''' </summary>
    Public Function SetPrintFormatCode(ByRef mastercode As Long, ByRef srno As Long)
        On Error Resume Next
        DatabaseHandles.glPrintCopyNoCode = srno
        DatabaseHandles.glPrintMasterCode = mastercode
    End Function

    ''' <summary>
    ''' State 1 is ADO's open state. The connection is closed first because ADO only accepts a new
    ''' ConnectionString while the connection is closed. On failure it returns False and the
    ''' connection stays closed.
    ''' </summary>
    Public Function ActiveMasterSYSDatabase(ByRef CurrentDBPath As String) As Boolean
        On Error GoTo Err_Active
        ActiveMasterSYSDatabase = False

        If DatabaseHandles.CompanyConnection.State = 1 Then DatabaseHandles.CompanyConnection.Close()
        DatabaseHandles.CompanyConnection.ConnectionString = CurrentDBPath
        DatabaseHandles.CompanyConnection.Open()
        ActiveMasterSYSDatabase = True
        Exit Function
Err_Active:
        ActiveMasterSYSDatabase = False
    End Function

    ''' <summary>
    ''' Echoes the copy number back and stores it. Omitting the argument resets the stored code to
    ''' 0.
    ''' </summary>
    Public Function CurrentPrintCopyNumber(Optional ByRef CopyNumber As Integer = 0) As Integer
        CurrentPrintCopyNumber = CopyNumber
        DatabaseHandles.glPrintCopyNoCode = CopyNumber
    End Function

    Public Function CurrentPageNumber(Optional ByRef PageNumber As Integer = 0) As Integer
        CurrentPageNumber = PageNumber
        DatabaseHandles.giclassPageNo = PageNumber
    End Function

    ''' <summary>
    ''' The string is converted implicitly to Integer for the return value, so a non-numeric page
    ''' text raises an error before CurrentPage is set. There is no handler here, so the error
    ''' reaches the caller.
    ''' </summary>
    Public Function CurrentPrintPageNumber(ByRef PageNumber As String) As Integer
        CurrentPrintPageNumber = PageNumber
        DatabaseHandles.CurrentPage = PageNumber
    End Function
    ''' <summary>
    ''' Behaves like CurrentPrintPageNumber: converts the text to Integer for the return and raises
    ''' an error on non-numeric text.
    ''' </summary>
    Public Function PrintTotalPagestoPrint(ByRef PageNumber As String) As Integer
        PrintTotalPagestoPrint = PageNumber
        'Total No. Pages To Print
        DatabaseHandles.TotalPages = PageNumber
    End Function

    ''' <summary>
    ''' Returns True only after both ADO connections and the recordset setup succeed and the
    ''' company's record and settings are loaded (AppGlobals.LoadCompanySettings). Any error shows a
    ''' message and returns False, and connections opened before the error stay as they are.
    ''' </summary>
    Public Function ActiveDatase(ByRef CurrentDBPath As String, ByRef CurrentDBFYPath As String, Optional ByRef KPModel As String = "Acc_Model", Optional ByRef IDMSql As String = "") As Boolean
        On Error GoTo ConnectErr

        Dim myRegModel As String
        Dim ConX As OleDb.OleDbConnection
        Dim ConXA As SqlConnection
        Dim myRegKey As Guid

        ActiveDatase = False
        'server connection
        myRegKey = New Guid("00000514-0000-0010-8000-00AA006D2EA4")
        ' Each call replaces both connection objects with new ones, so the State checks below test
        ' the new objects.
        DatabaseHandles.CompanyConnection = New ADODB.Connection
        myRegKey = New Guid("00000514-0000-0010-8000-00AA006D2EA4")
        DatabaseHandles.Connection2 = New ADODB.Connection

        If DatabaseHandles.CompanyConnection.State = 1 Then DatabaseHandles.CompanyConnection.Close()
        If DatabaseHandles.Connection2.State = 1 Then DatabaseHandles.Connection2.Close()

        ' Only stored. The OleDb or SqlClient choice below depends on the registry value, not on
        ' KPModel.
        DatabaseHandles.ActiveModel = KPModel

        ' If the key or value is missing, the result converts to an empty string. That selects the
        ' SqlClient branch.
        myRegModel = CStr(Registry.GetValue("HKEY_CURRENT_USER\DollarERP\", "StringModel", vbNullString))

        Call FormatDatabaseOpenString(CurrentDBPath)
        DatabaseHandles.CompanyConnection.ConnectionString = CurrentDBPath
        Call FormatDatabaseOpenString(DatabaseHandles.CompanyConnection.ConnectionString)
        ' ADO reads ConnectionTimeout in seconds and only accepts it before Open, so it is set
        ' between assigning the string and opening.
        DatabaseHandles.CompanyConnection.ConnectionTimeout = 100000
        DatabaseHandles.CompanyConnection.Open()

        Call FormatDatabaseOpenString(CurrentDBFYPath)
        DatabaseHandles.Connection2.ConnectionString = CurrentDBFYPath
        Call FormatDatabaseOpenString(DatabaseHandles.Connection2.ConnectionString)
        DatabaseHandles.Connection2.ConnectionTimeout = 100000
        DatabaseHandles.Connection2.Open()

        ' In the Acc_Model case the ADO.NET connection reuses the financial-year connection
        ' string. Otherwise it opens on IDMSql, and when IDMSql is empty cnxx is left as it was.
        If myRegModel = "Acc_Model" Then
            ConX = New OleDb.OleDbConnection
            DatabaseHandles.cnxx = ConX
            If DatabaseHandles.cnxx.State = ConnectionState.Open Then DatabaseHandles.cnxx.Close()
            DatabaseHandles.cnxx.ConnectionString = DatabaseHandles.Connection2.ConnectionString
            DatabaseHandles.cnxx.Open()
        Else
            If IDMSql <> "" Then
                ConXA = New System.Data.SqlClient.SqlConnection
                DatabaseHandles.cnxx = ConXA
                If DatabaseHandles.cnxx.State = ConnectionState.Open Then DatabaseHandles.cnxx.Close()
                DatabaseHandles.cnxx.ConnectionString = IDMSql
                DatabaseHandles.cnxx.Open()
            End If
        End If

        ' Because & binds looser than +, the year part is incremented before joining. For example,
        ' a value ending in "2023.mdb" gives "2023" and "23"+1 = 24, so "2023-24". In the other
        ' branch, a value ending in "2023" gives "2023-24" the same way.
        If myRegModel = "Acc_Model" Then
            DatabaseHandles.gstrFYEAR = Left(Right(CurrentDBFYPath, 8), 4) & "-" & CStr(Right(Left(Right(CurrentDBFYPath, 8), 4), 2) + 1)
        Else
            DatabaseHandles.gstrFYEAR = Right(CurrentDBFYPath, 4) & "-" & Val(Right(CurrentDBFYPath, 2)) + 1
        End If

        Call FormatDatabaseOpenString(DatabaseHandles.gstrFYEAR)
        ' The cursor location must be set before these recordsets are opened. Client-side cursors
        ' give an exact RecordCount, and LoadCompanyInfo tests that before reading.
        DatabaseHandles.Recordset2.CursorLocation = CursorLocationEnum.adUseClient
        DatabaseHandles.rsCompInfo.CursorLocation = CursorLocationEnum.adUseClient
        DatabaseHandles.rsSysRptHeading.CursorLocation = CursorLocationEnum.adUseClient
        DatabaseHandles.rsSysFYCompInfo.CursorLocation = CursorLocationEnum.adUseClient
        Call FormatDatabaseOpenString("Done")
        ' Runs only after every step above succeeded. An error raised inside it also jumps to
        ' ConnectErr, so the function returns False.
        AppGlobals.LoadCompanySettings()
        ActiveDatase = True
        Exit Function
ConnectErr:
        ActiveDatase = False
        MsgBox(Err.Description, MsgBoxStyle.OkOnly, 445)
    End Function

    ''' <summary>
    ''' Only records the two paths in DatabaseHandles and opens nothing. Its result is never
    ''' assigned, so it returns False, and KPModel is not read.
    ''' </summary>
    Public Function Sql_ConnectionString(ByRef CurrentDBPath As String, ByRef CurrentDBFYPath As String, Optional ByRef KPModel As String = "Acc_Model") As Boolean
        DatabaseHandles.gstrCurrentDBPath = CurrentDBPath
        DatabaseHandles.gstrCurrentDBFYPath = CurrentDBFYPath
    End Function

    ''' <summary>
    ''' Reads the open company's record from the CompanyInfo table of the company file. Callers
    ''' pass "" for Branch, so the BranchComp_ fields stay empty. The stored dates are the Roman
    ''' ones; a DateType of "Nepali Date" marks a Nepali company. With no record every field keeps
    ''' its default.
    ''' </summary>
    Public Function LoadCompanyInfo(ByVal Branch As String) As udtCompanyInfo
        Dim rs As ADODB.Recordset = DatabaseHandles.rsCompInfo
        ' ADO refuses to Open a recordset that is already open, so a leftover open state from an
        ' earlier call is cleared first.
        If rs.State = 1 Then rs.Close()
        ' Only the current row after opening, the first one, is read, even if the table holds
        ' several.
        rs.Open("SELECT * FROM CompanyInfo", DatabaseHandles.CompanyConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            With LoadCompanyInfo
                ' Appending "" turns a Null text field into an empty string instead of failing.
                .Name = rs.Fields("Name").Value & ""
                .PrintName = rs.Fields("PrintName").Value & ""
                .ShortName = rs.Fields("ShortName").Value & ""
                .Country = rs.Fields("Country").Value & ""
                .State = rs.Fields("State").Value & ""
                ' Null dates are skipped, leaving the Date default, and the copies below take that
                ' default too.
                If Not IsDBNull(rs.Fields("FYBegin").Value) Then .FYBegin = rs.Fields("FYBegin").Value
                If Not IsDBNull(rs.Fields("BooksFrom").Value) Then .BooksFrom = rs.Fields("BooksFrom").Value
                .FYBegin_Roman = .FYBegin
                .BooksFrom_Roman = .BooksFrom
                .FirstFYDate = .FYBegin
                .FirstFYDate_Roman = .FYBegin
                .CompanyDateType = rs.Fields("DateType").Value & ""
                .NepaliCompany = (.CompanyDateType = "Nepali Date")
                .CurrSymbol = rs.Fields("CurrSymbol").Value & ""
                .CurrString = rs.Fields("CurrString").Value & ""
                .CurrSubString = rs.Fields("CurrSubString").Value & ""
                .CurrFont = rs.Fields("CurrFont").Value & ""
                .CurrChar = rs.Fields("CurrChar").Value & ""
                .Add1 = rs.Fields("Add1").Value & ""
                .Add2 = rs.Fields("Add2").Value & ""
                .Add3 = rs.Fields("Add3").Value & ""
                .Add4 = rs.Fields("Add4").Value & ""
                .CIN = rs.Fields("CIN").Value & ""
                .PAN = rs.Fields("PAN").Value & ""
                .TelNo = rs.Fields("TelNo").Value & ""
                .Email = rs.Fields("Email").Value & ""
                .Fax = rs.Fields("Fax").Value & ""
                ' The CBool and CDbl fields have no Null guard. A Null in any of them raises an
                ' error out of this function, which has no handler, and leaves rs open until the
                ' next call closes it.
                .EnableGST = CBool(rs.Fields("EnableGST").Value)
                .EnableCess = CBool(rs.Fields("EnableCess").Value)
                .EnableACess = CBool(rs.Fields("EnableACess").Value)
                .GSTIN = rs.Fields("GSTIN").Value & ""
                .TIN = rs.Fields("TIN").Value & ""
                .GSTType = rs.Fields("GSTType").Value & ""
                .CessCaption = rs.Fields("CessCaption").Value & ""
                .ACessCaption = rs.Fields("ACessCaption").Value & ""
                .TypeDealer = rs.Fields("TypeDealer").Value & ""
                .TaxRate1 = CDbl(rs.Fields("TaxRate1").Value)
                .TaxRate2 = CDbl(rs.Fields("TaxRate2").Value)
                .EnableTDS = CBool(rs.Fields("EnableTDS").Value)
                .EnableTCS = CBool(rs.Fields("EnableTCS").Value)
                .EnableTANNo = CBool(rs.Fields("EnableTANNo").Value)
                .EnableTDSTCS = CBool(rs.Fields("EnableTTDSTCS").Value)
                .EnableSheCess = CBool(rs.Fields("EnableSHE").Value)
                .PayCategry = rs.Fields("PayCategory").Value & ""
                .CurrFormat = rs.Fields("CurrFormat").Value & ""
                .TANNo = rs.Fields("TANNo").Value & ""
                .TDSCircle = rs.Fields("TDSCircle").Value & ""
                .UTState = CBool(rs.Fields("UTState").Value)
                ' FYSrNo is an Integer, so the Double is rounded to even on assignment, for
                ' example 2.5 becomes 2.
                .FYSrNo = CDbl(rs.Fields("SrNo").Value)
            End With
        End If
        ' Closed so that the shared rsCompInfo is free for its next use.
        rs.Close()
    End Function

    ''' <summary>
    ''' Closes in this order. If any Close raises, the ones after it stay open and the result is
    ''' False. cnxx is an ADO.NET connection, so it is tested against ConnectionState.Open rather
    ''' than ADO's 1.
    ''' </summary>
    Public Function DeActiveDatase() As Boolean
        On Error GoTo Err_Active
        DeActiveDatase = False

        If DatabaseHandles.CompanyConnection.State = 1 Then DatabaseHandles.CompanyConnection.Close()
        If DatabaseHandles.Connection2.State = 1 Then DatabaseHandles.Connection2.Close()
        If DatabaseHandles.cnSysSqlFYMasterV21.State = 1 Then DatabaseHandles.cnSysSqlFYMasterV21.Close()
        If DatabaseHandles.cnSysSql_GenSysMasterV21.State = 1 Then DatabaseHandles.cnSysSql_GenSysMasterV21.Close()
        If DatabaseHandles.cnxx.State = ConnectionState.Open Then DatabaseHandles.cnxx.Close()

        DeActiveDatase = True
        Exit Function
Err_Active:
        DeActiveDatase = False
    End Function

    ''' <summary>
    ''' Closes only the GenSys connection and leaves the company and financial-year connections
    ''' open.
    ''' </summary>
    Public Function DeActiveTempDatase() As Boolean
        On Error GoTo Err_Active
        DeActiveTempDatase = False

        If DatabaseHandles.cnSysSql_GenSysMasterV21.State = 1 Then DatabaseHandles.cnSysSql_GenSysMasterV21.Close()

        DeActiveTempDatase = True
        Exit Function
Err_Active:
        DeActiveTempDatase = False
    End Function

    ''' <summary>
    ''' Closes only the licence connection, and returns False if Close raises.
    ''' </summary>
    Public Function DeActiveTemLicence() As Boolean
        On Error GoTo Err_Active
        DeActiveTemLicence = False

        If DatabaseHandles.cnSysGenLic_SqlMasterV21.State = 1 Then DatabaseHandles.cnSysGenLic_SqlMasterV21.Close()

        DeActiveTemLicence = True
        Exit Function
Err_Active:
        DeActiveTemLicence = False
    End Function

    ''' <summary>
    ''' The open company's state as the reports read it through CompanyInfo (or AppGlobals.Company):
    ''' each hands on to the global or the loaded setting of that name.
    ''' </summary>
    Public Shared Property reportAbort As Boolean
        Get
            Return AppGlobals.reportAbort
        End Get
        Set(ByVal value As Boolean)
            AppGlobals.reportAbort = value
        End Set
    End Property
    ''' <summary>
    ''' reportAbort and tmpentercnt are the only ones here that can also be set. Each write goes
    ''' straight to AppGlobals.
    ''' </summary>
    Public Shared Property tmpentercnt As Boolean
        Get
            Return AppGlobals.tmpentercnt
        End Get
        Set(ByVal value As Boolean)
            AppGlobals.tmpentercnt = value
        End Set
    End Property
    Public Shared ReadOnly Property Comp_CompanyDateType As String
        Get
            Return AppGlobals.Comp_CompanyDateType
        End Get
    End Property
    Public Shared ReadOnly Property Comp_Country As String
        Get
            Return AppGlobals.Comp_Country
        End Get
    End Property
    ''' <summary>
    ''' The currency values come from DefaultInfoSettings, while the quantity and unit values below
    ''' come from InventorySettings.
    ''' </summary>
    Public Shared ReadOnly Property CurrencyDecimalPlace As Integer
        Get
            Return AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        End Get
    End Property
    Public Shared ReadOnly Property CurrencySymbol As String
        Get
            Return AppGlobals.DefaultInfoSettings.CurrencySymbol
        End Get
    End Property
    Public Shared ReadOnly Property QtyDecimal As Integer
        Get
            Return AppGlobals.InventorySettings.QtyDecimal
        End Get
    End Property
    Public Shared ReadOnly Property AltQtyDecimal As Integer
        Get
            Return AppGlobals.InventorySettings.AltQtyDecimal
        End Get
    End Property
    Public Shared ReadOnly Property SubUnitDecimal As Integer
        Get
            Return AppGlobals.InventorySettings.SubUnitDecimal
        End Get
    End Property
    Public Shared ReadOnly Property AltUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.AltUnit
        End Get
    End Property
    Public Shared ReadOnly Property SubUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.SubUnit
        End Get
    End Property

    ''' <summary>
    ''' The services and the inventory settings as the reports reach them through the open company
    ''' (Company.MasterService, Company.ExecuteQuery, Company.MasterConfig, Company.ConfigSettings).
    ''' </summary>
    Public Shared ReadOnly Property MasterService As GALRAZO.MasterService
        Get
            ' MasterService, ExecuteQuery and MasterConfig each return an AppGlobals member under
            ' another name: MasterData, QueryExecutor and MasterSettings.
            Return AppGlobals.MasterData
        End Get
    End Property
    Public Shared ReadOnly Property ExecuteQuery As GALRAZO.ExecuteQuery
        Get
            Return AppGlobals.QueryExecutor
        End Get
    End Property
    Public Shared ReadOnly Property MasterConfig As GALRAZO.MasterConfig
        Get
            Return AppGlobals.MasterSettings
        End Get
    End Property
    ''' <summary>
    ''' The whole inventory configuration that QtyDecimal, AltQtyDecimal, SubUnitDecimal, AltUnit
    ''' and SubUnit each read one field of.
    ''' </summary>
    Public Shared ReadOnly Property ConfigSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
End Class

