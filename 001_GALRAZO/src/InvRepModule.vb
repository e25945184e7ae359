Partial Public Class InvRepModule
    ''' <summary>
    ''' Keys are case-sensitive; null keys and reads of missing keys throw.
    ''' </summary>
    Dim map As New Dictionary(Of String, Integer)

    ' Names these reports use for helpers that AppGlobals and SqlFormatter declare in another
    ' form: GroupCodeList and GetGroupCodeList take group names here, EnglishDate and
    ' EnglishDateText show a date (elsewhere they name the Nepali date type), VoucherSeriesConfig
    ' and MasterItemGrp are the settings services, frmt clears the report labels and g formats an
    ' amount.
    Private Function GroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function EnglishDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function EnglishDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private ReadOnly VoucherSeriesConfig As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly MasterItemGrp As MasterConfig = AppGlobals.MasterSettings
    Private Sub frmt(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Function g(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
End Class
