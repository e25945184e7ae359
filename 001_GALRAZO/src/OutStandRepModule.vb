' Fills a ListView with one row per master1 account of mastertype 2 whose balance is not zero.
' Each row shows the balance, optionally the overdue bill amount, and the latest follow-up
' recorded against the account. LoadPaymentFollowup reads its choices from ReportFilters by
' position, runs one SQL query for the accounts and then one masteropening query per account, and
' writes running totals into the caller's Throw_Total_Footer array. The many small members before
' it are alternate names, each forwarding straight to one shared helper, so every name a report
' uses gives the same behaviour. The caller's RefreshReport box and ReportReload flag, together
' with the reportAbort and tmpentercnt flags, decide whether a call builds the report or returns
' at once.
Imports ADODB
Imports GALRAZO.GlobalVariables

Partial Public Class OutStandRepModule
#Region "Report helpers"
    ' What the outstanding reports call around their rows. The files name each step in their own
    ' way; each name below hands on to the one helper that does the step (AppGlobals,
    ' SqlFormatter, NumberToWords).

    ' The company date type that shows Nepali dates, under the names the reports compare with.
    Private Const AD As String = CompanyDateTypeAD
    ''' <summary>
    ''' Every constant here holds the value of CompanyDateTypeAD, so comparing a date-type setting
    ''' with any of them gives the same result; the report below compares Comp_CompanyDateType with
    ''' AD.
    ''' </summary>
    Private Const AccountingDateType As String = CompanyDateTypeAD
    Private Const BSDateWord As String = CompanyDateTypeAD
    Private Const ComAndEngConst As String = CompanyDateTypeAD
    Private Const Common_CompanyDateType As String = CompanyDateTypeAD
    Private Const CompFixeddate As String = CompanyDateTypeAD
    Private Const Comp_CompanyDateType_Roman As String = CompanyDateTypeAD
    Private Const ForceEng As String = CompanyDateTypeAD
    Private Const MyDateType As String = CompanyDateTypeAD
    Private Const ProjectType As String = CompanyDateTypeAD
    Private Const RPT_FIN As String = CompanyDateTypeAD
    Private Const Use_Both As String = CompanyDateTypeAD
    Private Const VchGlbDateType As String = CompanyDateTypeAD
    Private Const constANDATE As String = CompanyDateTypeAD
    Private Const currentX As String = CompanyDateTypeAD
    Private Const eNepaliDate As String = CompanyDateTypeAD
    Private Const gEnglishDate As String = CompanyDateTypeAD
    Private Const sCOMPANYDATE_AD As String = CompanyDateTypeAD

    ''' <summary>The kind of tran2 line the bill queries read: 0, the accounting lines.</summary>
    Private Enum TranType
        Dr = 0
    End Enum

    ' The company settings the reports read under other names.
    Private ReadOnly Property ActiveComp As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            ' Each of these aliases reads DefaultInfoSettings at every access and keeps nothing of
            ' its own, so it always follows the current DefaultInfoSettings.
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property CompSetup As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property CompanyS As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property Ccur As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property gCompSetting As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property gloBankBookProp As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property myCompany As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property objCompSettings As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' The inventory settings under two more names; both return InventorySettings as it is at the
    ''' time of the read.
    ''' </summary>
    Private ReadOnly Property CompanyProperty As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property
    Private ReadOnly Property gloCompanyProp As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' The account settings under two more names, read from AccountSettings at each access.
    ''' </summary>
    Private ReadOnly Property gCurrCompSetting As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AccountSettings
        End Get
    End Property
    Private ReadOnly Property objSetting As ConfigurationInfo.udtAccountConfiguration
        Get
            Return AccountSettings
        End Get
    End Property
    ''' <summary>
    ''' Single flags read from InventorySettings or AccountSettings at each access, so they follow
    ''' any later change to those settings.
    ''' </summary>
    Private ReadOnly Property EnableMultiBranch As Boolean
        Get
            Return InventorySettings.EnableMultiBranch
        End Get
    End Property
    Private ReadOnly Property AccountingPureInventoryVch As Boolean
        Get
            Return InventorySettings.AccountingPureInventoryVch
        End Get
    End Property
    Private ReadOnly Property udtInvPureInventoryDet As ConfigurationInfo.udtInvPureInventory
        Get
            Return InventorySettings.udtInvPureInventoryDet
        End Get
    End Property
    Private ReadOnly Property SalesManBroker As Boolean
        Get
            Return AccountSettings.SalesManBroker
        End Get
    End Property

    ' The master lookups, queries and master loader under the reports' names for them.
    Private ReadOnly AcMaster As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Each field is set from AppGlobals when an instance of this class is built, so all five names
    ''' hold the same MasterService and do not see a later change to AppGlobals.MasterData.
    ''' </summary>
    Private ReadOnly ServiceM As MasterService = AppGlobals.MasterData
    Private ReadOnly XMasters As MasterService = AppGlobals.MasterData
    Private ReadOnly cSVR As MasterService = AppGlobals.MasterData
    Private ReadOnly gloMasterService As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' The five query-executor names are likewise fixed to AppGlobals.QueryExecutor when the
    ''' instance is built.
    ''' </summary>
    Private ReadOnly MDL As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly QryExec As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly QueryS As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly cExec As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gloExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' Set once from AppGlobals.MasterSettings when the instance is built.
    ''' </summary>
    Private ReadOnly objMasterPaymentReminderLevelService As MasterConfig = AppGlobals.MasterSettings

    ''' <summary>
    ''' The payment reminder reads its rows through RunSqlQueryReturn, which leaves no reader or
    ''' command open between calls; objCommand is the command slot the report clears, and there is
    ''' no open reader to close.
    ''' </summary>
    Private objCommand As ADODB.Command
    Private Sub CloseCurrentDataReader()
    End Sub

    Private Sub AddBlankFieldsToArray(ByVal ParamArray Args() As Object)
        ' Every label helper in this run takes any number of arguments and passes them as one
        ' array to ClearReportLabels, so the name a report calls changes only the wording, not the
        ' effect; LoadPaymentFollowup uses InitHeadersLables for its eight labels and footer
        ' array.
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearAllFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterArray(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterDetail(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterVariable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitHeadersLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Init_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitializeLblfrm(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadHeaderFooterNew(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportCommonFooterHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportCommonModule(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RevertBackFooterTotal(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetTableHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub calculateCommonReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillReportHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub headerdefine(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setSummaryHeaderFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    Private Sub AddCenterColumns(ByVal MastList As ListView)
        ' Each ListView helper in this run forwards the list, and nothing else, to
        ' ApplyListViewStyle.
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub AdjustListViewColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub Header1_Clicked(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ListSort(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ReportShowListCaption(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ResetListColor(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListViewHeader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListViewResolution(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetViewAndFilter(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub UpdateCrescentFooterTotal(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub adjustcolumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub changeFontOfLstview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub listviewsummarydesin(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    Private Sub AddtoWindowReportHistory(ByVal ReportName As String, ByVal MastList As ListView)
        ' Each helper in this run forwards the report name and the list to LoadColumnWidths;
        ' LoadPaymentFollowup calls addToLog, so the name LoadColumnWidths receives for this
        ' report is PaymentFollowup.
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AjustScrollBarsOnListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub EmplyFooter(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FieldsVisibility(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatReportView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetSetting_ReportColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListView_Single_Click(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MyListViewPropertySet(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportColumn_Name_Update(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportListviewHeadings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SColorListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnDisplayFromDatabase(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnHide(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub User_Permission(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub addToLog(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub add_Report_Column_Width_To_Database(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub changeListviewColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub columnsorting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ResizeListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    Private Sub AddCenterItems(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        ' Each row helper in this run passes only the list and the cells to FillListValues; the
        ' Flags arguments are dropped, so any flags a caller gives have no effect.
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddColorItems(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddListViewItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddToListWithCode(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddVchNoClickenabled(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub Add_Listview_Item(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub BSAddReportLine(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub DisplayBRS(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub GetListItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub InsertTransactionsInArray(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub MakeEntryInListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addMasterDataWithOldRef(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addRecordinReportHeader(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub listviewsummaryaddrow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub showgridColor(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    Private Function AddFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        ' Each total helper returns whatever ShowListTotal returns for the list and the totals
        ' array.
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function AddTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CalculateReportSum(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function MakeTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function ProcessListviewGrandTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function RePrintFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function ReportDisplayStockFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function SetFooterArrayFromList(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function changelistviewFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function shoTotaladj(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ' Amounts in the currency decimals given, and balances with Dr or Cr.
    Private Function ConvDbl2Str(ByVal amount As Double, ByVal decimals As Double) As String
        ' Each amount helper in this run passes the amount and the decimal count to FormatAmount;
        ' LoadPaymentFollowup calls FormatIndianRs with CurrencyDecimalPlace and appends the Dr.
        ' or Cr. itself.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DisplayNumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FGCV(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatIndianRs(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNumbers(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetNewAmount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundNumTo(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ShowNumericValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function dr2no(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function mygridcolnumberformat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatBalanceAmount(ByVal amount As Double, ByVal Caption As Label) As String
        ' These four pass the amount and a Label, rather than a decimal count, to
        ' FormatBalanceDrCr.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function FormatCurr(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function ToDecimalPlaces(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function mygridcolnumber(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function

    ' Dates as SQL literals, and dates as the company shows them.
    Private Function AdoFormatDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        ' Each of these returns FormatDateLiteral for the date, style and time flag; the report
        ' writes every date bound in its SQL through tDateFormat with style 0 and no time, so a
        ' change to FormatDateLiteral changes every date comparison in its queries.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function CDateFun(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateSqlite(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateDelimit(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateDB(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatedCurrentStringDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDateSaveFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateMMDDYYYY(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function PeriodTo_Date(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function _D(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function tDateFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function BS_Date(ByVal value As Date) As String
        ' Each single-argument date helper returns FormatCompanyDate for the date; the report uses
        ' DatePickerFormat for its From/To heading.
        Return FormatCompanyDate(value)
    End Function
    Private Function BothDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToStatementFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateChanger(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DatePickerFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateToRoman(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MasterDateFrmMDY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function StringtoDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function VchGlb(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function _N(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function convrtforshortdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getReportDToC(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ''' <summary>
    ''' The codes of the account groups a report is narrowed to, and of every group under them,
    ''' each followed by a comma: the group named Groups, or with IsCodeList each group whose code
    ''' the comma list Groups holds ("116, 117", Sundry Debtors and Sundry Creditors).
    ''' </summary>
    Private Function GroupCodes(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        ' Without IsCodeList, the whole of Groups goes to GetSubGroupCodes as one name, with False
        ' as the second argument.
        If Not IsCodeList Then Return GetSubGroupCodes(Groups, False)
        ' Starts empty, so input whose lookups add nothing returns an empty string; callers put a
        ' fixed -1 after the result so their IN list stays valid.
        Dim Codes As String = ""
        ' Each comma piece is trimmed and turned into a Long before the lookup, so every piece
        ' must be a number: "116, 117" runs the lookup for 116 and then 117 and joins the results
        ' in that order, while an empty or non-numeric piece makes CLng throw.
        For Each GroupCode As String In Split(Groups, ",")
            Codes = Codes & GetSubGroupCodes(CLng(Trim(GroupCode)))
        Next
        Return Codes
    End Function
    Private Function Add_Quotes_Coma(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        ' All names in this run return GroupCodes unchanged.
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function CoAcList(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function FindAllSubGroup(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function FormTempleSQLString(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function GetAllGroups(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function GetGroupCodes(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function GetGroupUnder(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function GetMasterCodesList(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function Group2SubGroupCodes(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function GroupString(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function MultiUserField(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function PassMasterGroup1(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function funcCreateAccountGroupString(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function getFromGroup(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function groupcodefun(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    Private Function SubGroups(ByVal Groups As String, ByVal IsCodeList As Boolean) As String
        Return GroupCodes(Groups, IsCodeList)
    End Function
    ''' <summary>
    ''' A Long argument selects this overload over the String one, so SubGroups(116) in the report
    ''' runs GetSubGroupCodes on the code directly, while SubGroups(name, False) goes through
    ''' GroupCodes.
    ''' </summary>
    Private Function SubGroups(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function AccountProfileTypeIDs(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function Branch2Code(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        ' Each branch helper in this run returns GetBranchSeriesCodes for the branch or
        ' branch-group name and the IsGroup flag.
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function Branch2Codes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function IDandCodefun(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function MultiSeriesField(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function QuoteEnc_In(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function Quote2(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function Report_Series_Str(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function Series2Codes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function SeriescodeStr(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function funcGetBranchCodefromGroup(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
#End Region

  ''' <summary>
  ''' ReportFilters is read by position: 0 the scope (ALL, GROUP, ONE or SELECTED), 1 the group
  ''' name, 2 the account name, 3 and 4 the period start and end, 5 the follow-up cut-off, 6 the
  ''' name field to show, 7 and 8 Y to add the Group and Over Due columns, 9 the sort choice, and 10
  ''' Y to leave out positive balances.
  ''' </summary>
  Public Sub LoadPaymentFollowup(ByRef LableHading As System.Windows.Forms.Label, _
                      ByRef PrgressBar As System.Windows.Forms.ProgressBar, _
                      ByRef MastList As System.Windows.Forms.ListView, _
                      ByRef ReportFilters As System.Collections.ArrayList, _
                      ByRef Throw_Total_Footer() As String, _
                      ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                      ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                      ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                      ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                      ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                      ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                      ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                      ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                      ByRef SelectedMaster() As String, _
                      ByRef RefreshReport As System.Windows.Forms.CheckBox, _
                      ByRef ReportReload As Boolean)
        Dim reccount As Long

    ' From here on, any failing statement is skipped and the next one runs, so a bad filter value
    ' or a failed query leaves the report part-built instead of raising an error to the caller.
    On Error Resume Next

    ' While the Refresh box is ticked and ReportReload is already True, the call returns at once
    ' after setting tmpentercnt and reportAbort and hiding the progress bar; otherwise it falls
    ' through and sets ReportReload to True, which makes the next such call return.
    If RefreshReport.Checked = True And ReportReload = True Then
      tmpentercnt = True
      reportAbort = True
      PrgressBar.Visible = False
      ' DoEvents lets the form process pending messages, such as repainting the hidden progress
      ' bar, before the call returns.
      System.Windows.Forms.Application.DoEvents()
      Exit Sub
    End If
    ReportReload = True

    LableHading.Text = "Payment Followup"
    ' Both rows and columns are cleared because the column set depends on filters 7 and 8 and is
    ' rebuilt below.
    MastList.Items.Clear()
    MastList.Columns.Clear()
    MastList.Refresh()

    ' Runs before any heading text is written, so whatever ClearReportLabels does to these labels
    ' comes before the report's own text.
    Call InitHeadersLables(Lbl_Header2, _
                          Lbl_Header3, _
                          Lbl_Header4, _
                          Lbl_Header5, _
                          Lbl_Footer1, _
                          Lbl_Footer2, _
                          Lbl_Footer3, _
                          Lbl_Footer4, _
                          Throw_Total_Footer)
    Dim BranchFilter As String = ""
    If EnableMultiBranch Then
      If Not ReportBranchName = "ALL" Then
        If ReportBranchGroup = "ONE" Then
          BranchFilter = " and MultiBranch = " & MasterName2Code(ReportBranchName, 24, 0)
        ElseIf ReportBranchGroup = "GROUP" Then
          BranchFilter = " and MultiBranch = " & MasterName2Code(ReportBranchName, 23, 0)
        End If
      End If
    End If
    ' Columns are added in the order the row loop fills Throw_Details, with Group and Over Due
    ' Bal. present only when filters 7 and 8 are Y; adding, removing or moving a column here needs
    ' the same change in the loop's reccnt steps.
    MastList.Columns.Add("Name", 250, HorizontalAlignment.Left)

    If ReportFilters.Item(7) = "Y" Then
      MastList.Columns.Add("Group", 150, HorizontalAlignment.Left)
    End If

    MastList.Columns.Add("Mobile No.", 120, HorizontalAlignment.Left)

    MastList.Columns.Add("Acc Ledger Bal.", 180, HorizontalAlignment.Right)

    If ReportFilters.Item(8) = "Y" Then
      MastList.Columns.Add("Over Due Bal.", 180, HorizontalAlignment.Right)
    End If
    MastList.Columns.Add("Followup Date", 130, HorizontalAlignment.Left)
    MastList.Columns.Add("Remarks", 120, HorizontalAlignment.Left)

    MastList.Columns.Add("Last Followup Date", 130, HorizontalAlignment.Left)

    ' On a match with AD, the period goes through DatePickerFormat, that is FormatCompanyDate;
    ' otherwise it prints as dd-MM-yyyy, so 5 January shows as 05-01 followed by the year.
    If Comp_CompanyDateType = AD Then
      Lbl_Header5.Text = "From : " & DatePickerFormat(CDate(ReportFilters.Item(3))) & " To : " & DatePickerFormat(CDate(ReportFilters.Item(4)))
    Else
      Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
    End If

    ' The scope heading follows filter 0; any other value leaves Lbl_Header4 as it was.
    If ReportFilters.Item(0) = "ALL" Then
      Lbl_Header4.Text = "ALL"
    ElseIf ReportFilters.Item(0) = "GROUP" Then
      Lbl_Header4.Text = "Account Group : " & ReportFilters.Item(1)
    ElseIf ReportFilters.Item(0) = "ONE" Then
      Lbl_Header4.Text = "Account Name : " & ReportFilters.Item(2)
    ElseIf ReportFilters.Item(0) = "SELECTED" Then
      Lbl_Header4.Text = "Selected Accounts"
    End If

    MastList.View = View.Details
    MastList.GridLines = True
    MastList.FullRowSelect = True
    Dim CreateReportSql As String = ""
    Dim Rs_Report As New ADODB.Recordset
    Dim Rs_Pending As New ADODB.Recordset

    Dim reccnt As Int32 = 0

    Dim totBal As Double = 0.0
    Dim totPending As Double = 0.0


    Dim DisplayListView As ListViewItem
    Dim addflg As Boolean = True
    Dim duedays As String = ""
    ' Both ends of the period are inclusive; the dates go into the SQL as literals from
    ' tDateFormat, and this filter limits the in-period ledger sum below.
    Dim DateFilter As String = " and dated >= " & tDateFormat(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & tDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " "

    ' The outer select adds the latest follow-up to each account row: date1 as the last follow-up
    ' date, date2 as the next follow-up date, its vchno, and the m1 remark.
    CreateReportSql = " select Rpt.*,FollowUp.date1 as FLWPlastdate , followup.date2 as FLWPdate,followup.vchno  as FLWPvchno, followup.m1 as FLWPremark from ( "
    CreateReportSql = CreateReportSql & " select code ,name ,alias , PrintName , t18  "
    ' The parent group's name is read by a sub-select on master1 itself.
    CreateReportSql = CreateReportSql & " , (select name from master1 as m where code  = master1.parentgrp) as parentgroup  "
    ' accCLbal sums v8 over the account's tran2 lines dated in the period whose voucher has a
    ' tran1 row with v40 not 0; with no such lines SUM gives NULL, which the loop counts as 0.
    CreateReportSql = CreateReportSql & " , (select sum(v8) from tran2 where mastercode1 = master1.code  " & DateFilter & " and vchcode in(select vchcode from tran1 where v40 <> 0) ) as accCLbal "
    ' bal sums v8 before the period start, leaving out lines whose t3 is PDC, the listed voucher
    ' types, and trantype other than 0; a NULL t3 is kept by the explicit IS NULL test, since NOT
    ' LIKE on NULL is not true.
    CreateReportSql = CreateReportSql & " , (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  " & _
                                        " and  ( t1.t3 not like  'PDC'  or t1.t3 is null ) " & _
                                         " and t1.dated < " & tDateFormat(CDate(ReportFilters.Item(3)), 0, False) & " " & _
                                         " and Vchtype not in (12,13,27,26,31,36 ,11,4,5 ) " & _
                                         " and trantype = 0 " & _
                                         "  group by  t1.mastercode1) as bal  "
    ' accOPNbal is the account's own v12, counted only when its G1 is 0 or 6 and NULL otherwise.
    CreateReportSql = CreateReportSql & " , (select sum(v12) from master1 as m where code  = master1.code and G1 in (0,6) ) as accOPNbal "
    ' FvchCode is the highest follow-up VchCode whose Cm1 is the account code, so the join below
    ' attaches at most one follow-up per account; accounts with none get NULL and still keep their
    ' row through the left join.
    CreateReportSql = CreateReportSql & " , (select max(VchCode)  from followup  where master1.Code = followup.Cm1 ) as FvchCode"

    CreateReportSql = CreateReportSql & "   from master1 where master1.mastertype = 2 "

    If ReportFilters.Item(0) = "ALL" Then
      ' For ALL, the parent group must be 116, 117 or one of their subgroups. The codes come each
      ' followed by a comma, and the trailing -1 closes the list: results "116," and "117," give
      ' "in (116,117, -1 )", and empty results still give a valid "in ( -1 )".
      CreateReportSql = CreateReportSql & " and  master1.parentgrp in (" & SubGroups(116) & SubGroups(117) & " -1 ) "
    ElseIf ReportFilters.Item(0) = "GROUP" Then
      CreateReportSql = CreateReportSql & " and  master1.parentgrp in (" & SubGroups(CStr(ReportFilters.Item(1)), False) & " -1 ) "
    ElseIf ReportFilters.Item(0) = "ONE" Then
      ' ONE turns the account name in filter 2 into its code with MasterName2Code; SELECTED puts
      ' the comma list held in TempSelectedAccount into the SQL as it stands.
      CreateReportSql = CreateReportSql & " and master1.code in  (" & MasterName2Code(CStr(ReportFilters.Item(2)), 2, 0) & " ) "
    ElseIf ReportFilters.Item(0) = "SELECTED" Then
      CreateReportSql = CreateReportSql & " and master1.code in (" & TempSelectedAccount & " ) "
    End If

    CreateReportSql = CreateReportSql & "  ) as rpt   left join FollowUp On FollowUp.VchCode=rpt.FvchCode  "


    ' Normal keeps accounts with no follow-up as well as those due on or before the cut-off in
    ' filter 5, sorted by follow-up date. The two named orders keep only accounts with a follow-up
    ' date on or before the cut-off, since a NULL date2 fails the comparison. Any other value adds
    ' no WHERE and no ORDER BY.
    If ReportFilters.Item(9) = "Normal" Then
      CreateReportSql = CreateReportSql & " where  followup.date2  IS NULL or followup.date2 <= " & tDateFormat(CDate(ReportFilters.Item(5)), 0, False) & " order by followup.date2  "
    ElseIf ReportFilters.Item(9) = "Followup Date Descending" Then
      CreateReportSql = CreateReportSql & " where  followup.date2 <= " & tDateFormat(CDate(ReportFilters.Item(5)), 0, False) & " order by followup.date2 desc "
    ElseIf ReportFilters.Item(9) = "Followup Date Ascending" Then
      CreateReportSql = CreateReportSql & " where  followup.date2 <= " & tDateFormat(CDate(ReportFilters.Item(5)), 0, False) & " order by followup.date2  "
    End If

    If Rs_Report.State = ADODB.ObjectStateEnum.adStateOpen Then Rs_Report.Close()
    Rs_Report.CursorLocation = CursorLocationEnum.adUseClient
    ' The recordset returned by RunSqlQueryReturn, called with 1 as its second argument, replaces
    ' the one created above.
    Rs_Report = RunSqlQueryReturn(CreateReportSql, 1)

    ' Throw_Details holds one row's cells by column index; Throw_Header is reused per row as
    ' scratch for the follow-up fields: 1 the last date, 2 the follow-up date, 3 the voucher
    ' number, 4 the remark.
    Dim Throw_Details(8), Throw_Header(8) As String
    Dim mBalance, mPending As Double

    addToLog("PaymentFollowup", MastList)
    ' BeginUpdate stops the list redrawing while rows are added; both the abort exit and the
    ' normal end call EndUpdate.
    MastList.BeginUpdate()

    ' reccount starts at 1 and is raised after the progress value is set, so with 4 rows the bar
    ' shows 25, 50, 75 and 100.
    reccount = 1
    If Rs_Report.RecordCount > 0 Then

      While Not Rs_Report.EOF

        ' reportAbort stops the loop between rows; rows added so far stay in the list, and the
        ' footer totals keep what they had reached.
        If reportAbort = True Then
          MastList.EndUpdate()
          If Rs_Report.State = ADODB.ObjectStateEnum.adStateOpen Then Rs_Report.Close()
          Exit Sub
        End If

        PrgressBar.Value = CInt((reccount / Rs_Report.RecordCount) * 100)
        reccount = reccount + 1

        ' All cells and scratch values are reset for each account, so nothing from the previous
        ' account shows up in a cell left blank.
        Throw_Details(0) = ""
        Throw_Details(1) = ""
        Throw_Details(2) = ""
        Throw_Details(3) = ""
        Throw_Details(4) = ""
        Throw_Details(5) = ""
        Throw_Details(6) = ""
        Throw_Details(7) = ""
        reccnt = 0
        mBalance = 0.0
        mPending = 0.0
        duedays = ""

        Throw_Header(0) = ""
        Throw_Header(1) = ""
        Throw_Header(2) = ""
        Throw_Header(3) = ""
        Throw_Header(4) = ""
        Throw_Header(5) = ""
        Throw_Header(6) = ""
        Throw_Header(7) = ""

        ' For each bill, pending is the sum of amount over all masteropening rows with the same
        ' refno, account and currency, so the bill's later adjustments net against it.
        CreateReportSql = " select dated , (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode) as pending  "

        ' Only bills with a positive amount, a due date before the period end, and
        ' PostApprovalStatus not 0 are read, earliest dated first; the account code comes from the
        ' current outer row.
        CreateReportSql = CreateReportSql & "  from masteropening  where  amount>0 and  DueDate  <  " & tDateFormat(CDate(ReportFilters.Item(4)), 0, False) & " and mastercode  = " & Rs_Report.Fields("code").Value & " and PostApprovalStatus <> 0  order by dated "

        Rs_Pending = RunSqlQueryReturn(CreateReportSql, 1)

        If Rs_Pending.RecordCount > 0 Then
          ' duedays takes the dated value of the first, that is the earliest, overdue bill; with
          ' no overdue bills it takes the period end date converted to a string.
          duedays = Format(Rs_Pending.Fields("dated").Value, "dd-MM-yyyy")
          While Not Rs_Pending.EOF
            If Not IsDBNull(Rs_Pending.Fields("pending").Value) Then
              ' mPending adds up each bill's pending sum; a NULL sum adds nothing.
              mPending = mPending + Rs_Pending.Fields("pending").Value
            End If
            Rs_Pending.MoveNext()
          End While

        Else
          duedays = CDate(ReportFilters.Item(4))
        End If
        If Rs_Pending.State = ADODB.ObjectStateEnum.adStateOpen Then Rs_Pending.Close()

        ' The balance is the opening value plus the in-period and pre-period ledger sums, each
        ' NULL taken as 0: accOPNbal 5000, accCLbal -2000 and bal -1000 give an mBalance of 2000.
        If Not IsDBNull(Rs_Report.Fields("accOPNbal").Value) Then
          mBalance = Rs_Report.Fields("accOPNbal").Value
        End If
        If Not IsDBNull(Rs_Report.Fields("accCLbal").Value) Then
          mBalance = mBalance + Rs_Report.Fields("accCLbal").Value
        End If
        If Not IsDBNull(Rs_Report.Fields("bal").Value) Then
          mBalance = mBalance + Rs_Report.Fields("bal").Value
        End If


        ' With filter 10 at Y, accounts with a positive balance are left out, while zero and
        ' negative balances stay.
        If ReportFilters.Item(10) = "Y" Then
          If mBalance > 0 Then
            addflg = False
          Else
            addflg = True
          End If
        Else
          addflg = True
        End If

        ' An account whose balance is exactly 0 is never listed, whatever filter 10 says.
        If mBalance <> 0 Then
          If addflg = True Then
            ' Filter 6 picks the name field; any value other than Name, Alias or PrintName leaves
            ' the first cell blank, but reccnt still moves on.
            If ReportFilters.Item(6) = "Name" Then
              If Not IsDBNull(Rs_Report.Fields("name").Value) Then
                Throw_Details(reccnt) = Rs_Report.Fields("name").Value
              End If
            ElseIf ReportFilters.Item(6) = "Alias" Then
              If Not IsDBNull(Rs_Report.Fields("alias").Value) Then
                Throw_Details(reccnt) = Rs_Report.Fields("alias").Value
              End If
            ElseIf ReportFilters.Item(6) = "PrintName" Then
              If Not IsDBNull(Rs_Report.Fields("PrintName").Value) Then
                Throw_Details(reccnt) = Rs_Report.Fields("PrintName").Value
              End If
            End If

            ' reccnt is the column index of the next cell and moves on after every shown column,
            ' even when the value is NULL, so each cell stays under its header.
            reccnt = reccnt + 1

            If ReportFilters.Item(7) = "Y" Then
              If Not IsDBNull(Rs_Report.Fields("parentgroup").Value) Then
                Throw_Details(reccnt) = Rs_Report.Fields("parentgroup").Value
              End If
              reccnt = reccnt + 1
            End If

            ' t18 fills the Mobile No. column.
            If Not IsDBNull(Rs_Report.Fields("t18").Value) Then
              Throw_Details(reccnt) = Rs_Report.Fields("t18").Value
            End If
            reccnt = reccnt + 1

            ' Negative balances show as Dr. and positive ones as Cr., each with the sign removed:
            ' -1500 gives FormatIndianRs(1500, CurrencyDecimalPlace) followed by " Dr.".
            If mBalance < 0 Then
              Throw_Details(reccnt) = FormatIndianRs(mBalance * -1, CurrencyDecimalPlace) & " Dr."
            Else
              Throw_Details(reccnt) = FormatIndianRs(mBalance, CurrencyDecimalPlace) & " Cr."
            End If
            ' totBal sums the signed balances of listed rows only; the footer cell at the same
            ' column index is rewritten on each row, so after the loop it holds the grand total
            ' with its own Dr. or Cr.
            totBal = totBal + mBalance
            If Len(Trim(Throw_Total_Footer(reccnt))) = 0 Then
              Throw_Total_Footer(reccnt) = 0
            End If

            If totBal < 0 Then
              Throw_Total_Footer(reccnt) = FormatIndianRs(totBal * -1, CurrencyDecimalPlace) & " Dr."
            Else
              Throw_Total_Footer(reccnt) = FormatIndianRs(totBal, CurrencyDecimalPlace) & " Cr."
            End If

            reccnt = reccnt + 1

            If ReportFilters.Item(8) = "Y" Then
              ' The overdue column uses the opposite signs: a positive pending sum shows as Dr.
              ' and a negative one as Cr.
              If mPending < 0 Then
                Throw_Details(reccnt) = FormatIndianRs(mPending * -1, CurrencyDecimalPlace) & " Cr."
              Else
                Throw_Details(reccnt) = FormatIndianRs(mPending, CurrencyDecimalPlace) & " Dr."
              End If

              ' totPending builds the overdue footer the same way as totBal, at the overdue
              ' column's index.
              totPending = totPending + mPending

              If Len(Trim(Throw_Total_Footer(reccnt))) = 0 Then
                Throw_Total_Footer(reccnt) = 0
              End If

              If totPending < 0 Then
                Throw_Total_Footer(reccnt) = FormatIndianRs(totPending * -1, CurrencyDecimalPlace) & " Cr."
              Else
                Throw_Total_Footer(reccnt) = FormatIndianRs(totPending, CurrencyDecimalPlace) & " Dr."
              End If

              reccnt = reccnt + 1
            End If

            ' The follow-up fields come from the joined FollowUp row and stay blank for an account
            ' with no follow-up.
            If Not IsDBNull(Rs_Report.Fields("FLWPlastdate").Value) Then
              Throw_Header(1) = Format(CDate(Rs_Report.Fields("FLWPlastdate").Value), "dd-MM-yyyy")
            End If
            If Not IsDBNull(Rs_Report.Fields("FLWPdate").Value) Then
              Throw_Header(2) = Format(CDate(Rs_Report.Fields("FLWPdate").Value), "dd-MM-yyyy")
            End If

            If Not IsDBNull(Rs_Report.Fields("FLWPvchno").Value) Then
              Throw_Header(3) = Rs_Report.Fields("FLWPvchno").Value
            End If

            If Not IsDBNull(Rs_Report.Fields("FLWPremark").Value) Then
              Throw_Header(4) = Rs_Report.Fields("FLWPremark").Value
            End If

            ' The last three cells are Followup Date, Remarks and Last Followup Date, matching the
            ' last three columns added above.
            Throw_Details(reccnt) = Throw_Header(2)
            reccnt = reccnt + 1
            Throw_Details(reccnt) = Throw_Header(4)
            reccnt = reccnt + 1
            Throw_Details(reccnt) = Throw_Header(1)
            reccnt = reccnt + 1

            ' The item is built from the whole Throw_Details array, so its first element becomes
            ' the item text and the rest become its sub-items.
            DisplayListView = New ListViewItem(Throw_Details)
            ' The Tag carries 13 values separated by semicolons, in this order: the account name
            ' looked up from its code, period start, period end, filter 6, code, balance, pending,
            ' follow-up voucher number, last follow-up date, remark, follow-up date, duedays and
            ' the cut-off date. Code that reads the Tag relies on this order.
            DisplayListView.Tag = MasterCode2Name(CLng(Rs_Report.Fields("code").Value)) & ";" & CDate(ReportFilters.Item(3)) & ";" & CDate(ReportFilters.Item(4)) & ";" & ReportFilters.Item(6) & ";" & Rs_Report.Fields("code").Value & ";" & mBalance & ";" & mPending & ";" & Throw_Header(3) & ";" & Throw_Header(1) & ";" & Throw_Header(4) & ";" & Throw_Header(2) & ";" & duedays & ";" & CDate(ReportFilters.Item(5))
            MastList.Items.Add(DisplayListView)
          End If
        End If

        Rs_Report.MoveNext()

      End While
    End If

    ' Finishing sets tmpentercnt and reportAbort the same way as the early return and hides the
    ' progress bar.
    MastList.EndUpdate()
    If Rs_Report.State = ADODB.ObjectStateEnum.adStateOpen Then Rs_Report.Close()
    tmpentercnt = True
    reportAbort = True
    PrgressBar.Visible = False
    System.Windows.Forms.Application.DoEvents()
  End Sub
End Class
