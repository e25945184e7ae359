''' <summary>
''' Copies a snapshot of report and company settings between a udtReportUDT value and the shared
''' AppGlobals state. LoadReportUDt pushes the structure's fields outward, and LoadReportUDt2 builds
''' a structure back from the current state. The two methods share that state, so a value written by
''' the first is what the second reads. LoadReportUDt2 fills only tmpentercnt, reportAbort and
''' LastReportsColumns; every other member keeps its default.
''' </summary>
Public Class ReportUDT


    ''' <summary>
    ''' This is a value type, so passing it ByVal hands the method its own copy. Changes made inside
    ''' a call never reach the caller's variable.
    ''' </summary>
    Structure udtReportUDT
        Dim tmpentercnt As Boolean
        Dim reportAbort As Boolean
        Dim TempSelectedAccount As String
        Dim TempSelectedItem As String
        Dim TempSelectedMC As String
        Dim Comp_BooksFrom As Date
        Dim Comp_FirstFYDate As Date
        Dim Comp_FYBegin As Date
        Dim Comp_FYBegin_Roman As Date
        Dim Comp_BooksFrom_Roman As Date
        Dim Comp_CompanyDateType As String
        Dim Comp_Country As String
        Dim Comp_GSTType As String
        Dim Comp_EnableCess As Boolean
        Dim Comp_EnableACess As Boolean
        Dim Comp_UTState As Boolean
        Dim Comp_NepaliCompany As Boolean
        Dim CurrentCompOpen As Boolean
        Dim LastCheckDate As String
        Dim Comp_EnableGST As Boolean
        Dim CurrentEdition As Integer
        Dim Comp_GSTIN As String
        Dim Comp_Name As String
        Dim Comp_State As String
        Dim Comp_Add1 As String
        Dim Comp_Add2 As String
        Dim Comp_Add3 As String
        Dim Comp_Add4 As String
        Dim Comp_StateCode As String
        Dim EwayEinvDet_Vchcode As String
        Dim LastReportsColumns As Integer
        Dim LastOpenReportFormatName As String
        Dim LastOpenReportID As String
        Dim Comp_PAN As String

        ''' <summary>
        ''' Long is 64-bit in VB.NET, unlike the 32-bit Integer used for CurrentEdition.
        ''' </summary>
        Dim UdtGenerateEwayCount As Long
        Dim DateSettingRomanout As Boolean
        Dim ReportBranchName As String
        Dim ReportBranchGroup As String

    End Structure
    ''' <summary>
    ''' There is no As clause, so the return type is Object. Nothing is assigned to the result, so
    ''' callers get Nothing back.
    ''' </summary>
    Public Function LoadReportUDt(ByVal Rep As udtReportUDT)

        ' These assignments overwrite shared state, and any code reading AppGlobals sees the new
        ' values straight away.
        AppGlobals.tmpentercnt = Rep.tmpentercnt
        AppGlobals.reportAbort = Rep.reportAbort

        AppGlobals.TempSelectedAccount = Rep.TempSelectedAccount
        AppGlobals.TempSelectedItem = Rep.TempSelectedItem
        AppGlobals.TempSelectedMC = Rep.TempSelectedMC

        AppGlobals.Comp_BooksFrom = Rep.Comp_BooksFrom
        AppGlobals.Comp_FirstFYDate = Rep.Comp_FirstFYDate
        AppGlobals.Comp_FYBegin = Rep.Comp_FYBegin
        AppGlobals.Comp_FYBegin_Roman = Rep.Comp_FYBegin_Roman
        AppGlobals.Comp_BooksFrom_Roman = Rep.Comp_BooksFrom_Roman
        AppGlobals.Comp_CompanyDateType = Rep.Comp_CompanyDateType
        AppGlobals.Comp_Country = Rep.Comp_Country
        AppGlobals.Comp_GSTType = Rep.Comp_GSTType
        AppGlobals.Comp_EnableCess = Rep.Comp_EnableCess
        AppGlobals.Comp_EnableACess = Rep.Comp_EnableACess
        AppGlobals.Comp_UTState = Rep.Comp_UTState
        AppGlobals.Comp_NepaliCompany = Rep.Comp_NepaliCompany
        AppGlobals.CurrentCompOpen = Rep.CurrentCompOpen
        AppGlobals.LastCheckDate = Rep.LastCheckDate
        AppGlobals.Comp_EnableGST = Rep.Comp_EnableGST
        AppGlobals.CurrentEdition = Rep.CurrentEdition
        AppGlobals.Comp_GSTIN = Rep.Comp_GSTIN
        AppGlobals.Comp_Name = Rep.Comp_Name
        AppGlobals.Comp_State = Rep.Comp_State
        AppGlobals.Comp_Add1 = Rep.Comp_Add1
        AppGlobals.Comp_Add2 = Rep.Comp_Add2
        AppGlobals.Comp_Add3 = Rep.Comp_Add3
        AppGlobals.Comp_Add4 = Rep.Comp_Add4

        AppGlobals.Comp_StateCode = Rep.Comp_StateCode
        AppGlobals.EwayEinvDet_Vchcode = Rep.EwayEinvDet_Vchcode
        AppGlobals.Comp_PAN = Rep.Comp_PAN
        ' These three fields are assigned without the AppGlobals qualifier. LoadReportUDt2 reads
        ' LastReportsColumns back from the same name.
        LastReportsColumns = Rep.LastReportsColumns
        LastOpenReportFormatName = Rep.LastOpenReportFormatName
        LastOpenReportID = Rep.LastOpenReportID
        AppGlobals.DateSettingRomanout = Rep.DateSettingRomanout

        AppGlobals.ReportBranchName = Rep.ReportBranchName
        AppGlobals.ReportBranchGroup = Rep.ReportBranchGroup

        AppGlobals.UdtGenerateEwayCount = Rep.UdtGenerateEwayCount
    End Function
    ''' <summary>
    ''' Members left unset take their defaults: False, 0, Date.MinValue or Nothing.
    ''' </summary>
    Public Function LoadReportUDt2() As udtReportUDT
        LoadReportUDt2.tmpentercnt = AppGlobals.tmpentercnt
        LoadReportUDt2.reportAbort = AppGlobals.reportAbort

        ' A round trip keeps this value, so passing in 5 returns 5, unless other code changes it
        ' between the calls.
        LoadReportUDt2.LastReportsColumns = LastReportsColumns
        Return LoadReportUDt2

    End Function
End Class
