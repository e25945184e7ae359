Public Class ReportUDT


    ''' <summary>
    ''' Snapshot of the AppState fields plus the last-report settings. Because this is a Structure,
    ''' assigning it copies every field, so a saved snapshot does not follow later changes to
    ''' AppState.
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

        Dim UdtGenerateEwayCount As Long
        Dim DateSettingRomanout As Boolean
        Dim ReportBranchName As String
        Dim ReportBranchGroup As String

    End Structure
    ''' <summary>
    ''' Writes every snapshot field back to AppState, except LastReportsColumns,
    ''' LastOpenReportFormatName and LastOpenReportID, which are assigned without the AppState
    ''' prefix. Rep is passed ByVal, so the caller's copy is never changed.
    ''' </summary>
    Public Function LoadReportUDt(ByVal Rep As udtReportUDT)

        AppState.tmpentercnt = Rep.tmpentercnt
        AppState.reportAbort = Rep.reportAbort

        AppState.TempSelectedAccount = Rep.TempSelectedAccount
        AppState.TempSelectedItem = Rep.TempSelectedItem
        AppState.TempSelectedMC = Rep.TempSelectedMC

        AppState.Comp_BooksFrom = Rep.Comp_BooksFrom
        AppState.Comp_FirstFYDate = Rep.Comp_FirstFYDate
        AppState.Comp_FYBegin = Rep.Comp_FYBegin
        AppState.Comp_FYBegin_Roman = Rep.Comp_FYBegin_Roman
        AppState.Comp_BooksFrom_Roman = Rep.Comp_BooksFrom_Roman
        AppState.Comp_CompanyDateType = Rep.Comp_CompanyDateType
        AppState.Comp_Country = Rep.Comp_Country
        AppState.Comp_GSTType = Rep.Comp_GSTType
        AppState.Comp_EnableCess = Rep.Comp_EnableCess
        AppState.Comp_EnableACess = Rep.Comp_EnableACess
        AppState.Comp_UTState = Rep.Comp_UTState
        AppState.Comp_NepaliCompany = Rep.Comp_NepaliCompany
        AppState.CurrentCompOpen = Rep.CurrentCompOpen
        AppState.LastCheckDate = Rep.LastCheckDate
        AppState.Comp_EnableGST = Rep.Comp_EnableGST
        AppState.CurrentEdition = Rep.CurrentEdition
        AppState.Comp_GSTIN = Rep.Comp_GSTIN
        AppState.Comp_Name = Rep.Comp_Name
        AppState.Comp_State = Rep.Comp_State
        AppState.Comp_Add1 = Rep.Comp_Add1
        AppState.Comp_Add2 = Rep.Comp_Add2
        AppState.Comp_Add3 = Rep.Comp_Add3
        AppState.Comp_Add4 = Rep.Comp_Add4

        AppState.Comp_StateCode = Rep.Comp_StateCode
        AppState.EwayEinvDet_Vchcode = Rep.EwayEinvDet_Vchcode
        AppState.Comp_PAN = Rep.Comp_PAN
        LastReportsColumns = Rep.LastReportsColumns
        LastOpenReportFormatName = Rep.LastOpenReportFormatName
        LastOpenReportID = Rep.LastOpenReportID
        AppState.DateSettingRomanout = Rep.DateSettingRomanout

        AppState.ReportBranchName = Rep.ReportBranchName
        AppState.ReportBranchGroup = Rep.ReportBranchGroup

        AppState.UdtGenerateEwayCount = Rep.UdtGenerateEwayCount
    End Function
    ''' <summary>
    ''' Fills only tmpentercnt, reportAbort and LastReportsColumns. Every other field keeps its
    ''' default: Nothing, False, 0 or #1/1/0001#. Passing this result to LoadReportUDt therefore
    ''' sets the company and date fields in AppState to those defaults.
    ''' </summary>
    Public Function LoadReportUDt2() As udtReportUDT
        LoadReportUDt2.tmpentercnt = AppState.tmpentercnt
        LoadReportUDt2.reportAbort = AppState.reportAbort

        LoadReportUDt2.LastReportsColumns = LastReportsColumns
        Return LoadReportUDt2

    End Function
End Class
