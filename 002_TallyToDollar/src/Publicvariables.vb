' Shared state and helpers for moving data between two databases reached over ADO, named Busy and
' Dollar. Forms read and set the module's connections, connection strings, company details and key
' flags. The helpers build SQL date literals, map master names and codes, and append lines to an
' error log. Set g_Provider before the date helpers run, open DollarConn or BusyConn before the
' lookups, and set ErrorLogFileName before logging.
Imports Chilkat_v9_5_0
Imports System
Module Publicvariables
    Public g_Provider As Integer
    ''' <summary>
    ''' The date helpers compare g_Provider with this to choose between '#' and quote delimiters.
    ''' </summary>
    Public Const DB_JET = 1

    Public SoftwareID As Integer
    Public SoftwarePassword As String
    Public SoftwareDbExt As String
    Public SoftwareCompanyInfo As String
    Public SoftwareAppPath As String


    Public Const Busy = 1
    Public Const Dollar = 2
    Public MyAtConn As ADODB.Connection
    Public DollarConn As ADODB.Connection
    Public DollarDBConn As ADODB.Connection
    Public BusyConn As ADODB.Connection
    Public XML_Public As New Chilkat_v9_5_0.ChilkatXml
    Public MyAtConn_ConnectionString As String
    Public DollarDBConn_ConnectionString As String
    Public DollarConn_ConnectionString As String
    Public BusyConn_ConnectionString As String
    Public DollarCompanyStartDate As Date
    Public BusyUserName As String
    Public DollarUserName As String


    Public BusyCompanyName As String
    Public BusyCompanyCode As String
    Public DierectTranssfer As Boolean
    Public DollarCompanyName As String
    Public DollarCompanyCode As String
    Public TallyLastMasterFilePath As String
    Public TallyLastDayBookFilePath As String
    ''' <summary>
    ''' Busy_Comp_Dets and Dollar_Comp_Dets each hold one side's login details; being a Structure,
    ''' assigning one copies it rather than sharing it.
    ''' </summary>
    Public Structure TmpCompDets
        Dim IsLogin As Boolean
        Dim MainConnectionString As String
        Dim DbConnectionString As String
        Dim FinYr As String
        Dim DbType As Integer
        Dim LoginCompanyName As String
        Dim LoginCompanyCode As String
        Dim LoginUserName As String
        Dim FinYrStartDate As Date
    End Structure
    Public Busy_Comp_Dets As TmpCompDets
    Public Dollar_Comp_Dets As TmpCompDets
    Public YesNoID As Integer
    Public SelectedMasterCodes As String
    Public GSTMasterType As Integer

    Public FormID As String = ""
    Public FirsTimeVoucherTypeImport As Boolean
    Public RunningVchType As Integer
    Public ErrorLogFileName As String = ""
    Public DollarCountryName As String = ""
    Public DollarGSTVat As String = ""
    ' KPListDefault's Enter and Tab handling; a form's handlers may set them for the next key.
    Public EnterKey_NotValid As Boolean
    Public EnterKey_GridList As Boolean
    Public EnterKey_ValidateSendKey As Boolean
    Public tmptestEnter_ProcessComplete As Boolean

    ''' <summary>
    ''' Formats as two-digit day, abbreviated month name and four-digit year, wrapped in '#' for JET
    ''' and in single quotes otherwise; month abbreviations follow the current culture.
    ''' </summary>
    Public Function GetDateQrySTr(P_Date) As String
        On Error Resume Next
        If g_Provider = DB_JET Then
            GetDateQrySTr = "#" & Format(P_Date, "dd-MMM-yyyy") & "#"
        Else
            GetDateQrySTr = "'" & Format(P_Date, "dd-MMM-yyyy") & "'"
        End If
    End Function
    ''' <summary>
    ''' Same logic as GetDateQrySTr, also keyed on the shared g_Provider.
    ''' </summary>
    Public Function GetDateQrySTrDollar(P_Date) As String
        On Error Resume Next
        If g_Provider = DB_JET Then
            GetDateQrySTrDollar = "#" & Format(P_Date, "dd-MMM-yyyy") & "#"
        Else
            GetDateQrySTrDollar = "'" & Format(P_Date, "dd-MMM-yyyy") & "'"
        End If
    End Function

    ''' <summary>
    ''' Expects year, numeric month, day separated by '/' or '-', and turns the month number into
    ''' its three-letter name; the day keeps its original digits, and input with fewer than three
    ''' parts raises an error.
    ''' </summary>
    Public Function GetDateString(P_Date)
        P_Date = Replace(P_Date, "/", "-")
        Dim d_arr = Split(P_Date, "-")
        Dim Year = d_arr(0)
        Dim Month = Left(MonthName(d_arr(1)), 3)
        Dim Date_Part = d_arr(2)
        GetDateString = Year & "-" & Month & "-" & Date_Part
    End Function

    Public Function DollarMasterName2Code(P_Name, MasterType) As String
        On Error Resume Next
        ' Truncation comes before quote doubling, so an escaped name can exceed 50 characters.
        P_Name = Left(P_Name, 50)
        P_Name = P_Name.ToString().Replace("'", "''")
        Dim rs As New ADODB.Recordset

        ' A client cursor makes RecordCount an actual count, so the zero test below is reliable.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        rs.Open("Select Code From Master1  Where MasterType=" & Val(MasterType) & " and Name='" & P_Name & "'", DollarConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' Returns "0" when no master of that type has the name.
        If rs.RecordCount = 0 Then
            DollarMasterName2Code = "0"
            rs.Close()
            Exit Function
        End If
        DollarMasterName2Code = rs.Fields("Code").Value
        rs.Close()
    End Function
    Public Function BusyMasterCode2Name(P_Code) As String
        On Error Resume Next
        Dim rs As New ADODB.Recordset
        ' There is no zero-row check, so an unknown code errors on the field read and the error is
        ' suppressed; Val turns non-numeric input into 0.
        rs.Open("Select Name From Master1  Where Code=" & Val(P_Code), BusyConn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        BusyMasterCode2Name = rs.Fields("Name").Value
        rs.Close()
    End Function

    Public Sub SaveErrorToErrorLogFile(P_Error1 As String, Optional P_Error2 As String = "", Optional P_Error3 As String = "", Optional P_Error4 As String = "", Optional P_Error5 As String = "")
        On Error Resume Next
        Dim sw As System.IO.StreamWriter
        sw = My.Computer.FileSystem.OpenTextFileWriter(Publicvariables.ErrorLogFileName, True)
        ' Writes the current time and five tab-separated columns, leaving omitted optional ones
        ' empty; any failure to open or write is swallowed.
        sw.WriteLine(Now & vbTab & P_Error1 & vbTab & P_Error2 & vbTab & P_Error3 & vbTab & P_Error4 & vbTab & P_Error5)
        sw.Close()
    End Sub


End Module
