Partial Public Class InventryVchRegenrate


    ''' <summary>
    ''' Defaults to False until set.
    ''' </summary>
    Public StopRegenarateProcess As Boolean
    Dim _summaryText As String
    ''' <summary>
    ''' Defaults to 0 until assigned.
    ''' </summary>
    Public tmpCurrencyConRate As Double

    Dim _companyInfo As CompanyInfo.udtCompanyInfo


    '---- vch salesman    -----
    Public udtVchSalemanDetail As InventryVchRegenrate.udtVchSaleman

End Class
