' Gives the VAT report forms many alternative names for a small set of shared helpers, adds period
' and month helpers, and builds the Annexure-13 party summary list. The wrappers take the
' arguments they are given and pass them on unchanged to one helper each, so two wrappers with the
' same target behave the same. LoadAnnaxure13_OnEnter2 reads the filters, lays out the columns,
' queries GSTSummary once for the parties and then again for each party, adds opening and closing
' balances from master1 and tran2, and fills one ListView row per party. It keeps running column
' totals in the caller's Throw_Total_Footer array. It reads and sets AppGlobals.reportAbort, which
' each of its loops checks, and it uses the ByRef ReportReload flag to decide whether a call
' rebuilds the list or only stops.
Imports System.Data.Common
Imports System.Data.SQLite
Partial Public Class VATReportModule
#Region "Report helpers"
    ' What the reports call around their rows under their own names: each hands on to the one
    ' helper that does the step (AppGlobals, SqlFormatter, NumberToWords, StockValuationReport).
    Private Const ADEnglish As String = CompanyDateTypeAD
    ''' <summary>
    ''' Every one of these names is set to CompanyDateTypeAD, so a check against any of them gives
    ''' the same result as a check against any other.
    ''' </summary>
    Private Const ADINBEFORE As String = CompanyDateTypeAD
    Private Const calenderformate As String = CompanyDateTypeAD
    Private Const CmpDateType_AD As String = CompanyDateTypeAD
    Private Const com As String = CompanyDateTypeAD
    Private Const CompanyDateEngType As String = CompanyDateTypeAD
    Private Const CompanyDateSloarArabic As String = CompanyDateTypeAD
    Private Const CompanyDateTypeInternational As String = CompanyDateTypeAD
    Private Const conCompanyDateType_Roman As String = CompanyDateTypeAD
    Private Const DateGregorian As String = CompanyDateTypeAD
    Private Const DateSettingEnglish As String = CompanyDateTypeAD
    Private Const DateTypeAll As String = CompanyDateTypeAD
    Private Const dbdateEnglish As String = CompanyDateTypeAD
    Private Const DsplyDateFrmt As String = CompanyDateTypeAD
    Private Const gbEnglishMonthStart As String = CompanyDateTypeAD
    Private Const gCFullDisplay As String = CompanyDateTypeAD
    Private Const MiladiDate As String = CompanyDateTypeAD
    Private Const newFY As String = CompanyDateTypeAD
    Private Const Str_Text_BillBill As String = CompanyDateTypeAD
    Private Const xVATCompanyDateType As String = CompanyDateTypeAD
    ''' <summary>
    ''' These four names return the same AppGlobals.DefaultInfoSettings value, and the two below
    ''' both return AppGlobals.InventorySettings. A change made through one name is therefore seen
    ''' through the others whenever the setting is a shared object.
    ''' </summary>
    Private ReadOnly Property cnCyririx As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property ComCur As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property objAppSettings As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property objCompanySettings As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property cnSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property ItmStkRecLevel As GALRAZO.ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Every wrapper down to voucherlist passes its whole ParamArray to ClearReportLabels as one
    ''' array, in the caller's order. For example, LoadReport_Fresh below receives the eight header
    ''' and footer labels followed by the footer total array.
    ''' </summary>
    Private Sub Block_Hide_Labels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Call_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearAllHeadingLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearArrayData(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearLblArray2(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CleartextOnDesignPage(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Common_Header_Settings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CreateHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DeclareAccessArray(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DefaulHeadingValue(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HeadingFooterButtons_Details(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HideHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitializeHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitReportDataHeadersAndFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReport_Fresh(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Paint_Labels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Reset_Header_Footer_info(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetPrevious(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetReportLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetCustomHeader_FooterLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeadAndFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowHideListviewFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ShowReportInitializeHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Total_Footer_Array_empty(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub voucherlist(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Every wrapper down to xHide calls LoadColumnWidths with the report name and the list it was
    ''' given. The result therefore depends only on that name and that list, not on which wrapper is
    ''' used.
    ''' </summary>
    Private Sub addlistviewHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AltRows(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ColumnWidthFromBase(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateTmpStockTable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub flxbnkstmt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatFields(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetAllVatReportAccount(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Gload_List(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GridWidthAdjustment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub HideMasterFields(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub InitReportHeadersWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListViewColumnAlign(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListColumnsFromDataBase(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListviewFromXml(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadMRUClaSubClaDesigns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadShortcuts(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MustMode(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ProcessToolBarVisibility(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReadListViewHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RecallReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RefreshListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveColumnHeaderCardview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetGridHeaderSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub VATReportHeaders(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub xHide(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' These three wrappers give the list the style set by ApplyListViewStyle and pass nothing
    ''' else.
    ''' </summary>
    Private Sub Add_Columns_TotalDesign(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub LockingAddColumnInLVM(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub LvwColumnSelect(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Only the list and Cells reach FillListValues, so the cells are added the same way by all
    ''' three names.
    ''' </summary>
    Private Sub FillArray(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub TagMasterDisplay(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub VbAddItemInLVM(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' All four wrappers return what ShowListTotal returns for the list and the totals array it is
    ''' given.
    ''' </summary>
    Private Function FinalTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function FooterTotalGrid(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function GetListTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function VbAddTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' These wrappers all format through FormatAmount, with the decimal count passed as a Double.
    ''' None of them rounds or formats on its own.
    ''' </summary>
    Private Function AmountFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FFN(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Format_Amount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Format_C(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcRoundWill(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function g_r(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetAmountDecimalString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gRoundNew(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function r2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReturnAmountWithCurrencyFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function RoundWithTax(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rqd(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ValueFormatDecPoint(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These wrappers build a date as SQL text through FormatDateLiteral. Style defaults to 0 and
    ''' includeTime defaults to False, the same as the GetDateStr calls in the report below.
    ''' </summary>
    Private Function Cdate_voucher(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateSQL(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateToString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvertDateToSqlString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Date_ConvertToString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function DateField(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDBValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDBDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDBDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funGetDateQuoted(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSqlDate8(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQLConvertDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function TDate2DateField(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function toSQLNewDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' These wrappers all show a date in the company's display form through FormatCompanyDate.
    ''' BKDate is the one the Annexure-13 header uses.
    ''' </summary>
    Private Function BKDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvDateForDisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertEngdisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertInCalendarDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Date_ConvertToERPDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateGet(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Format_DMY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatFullDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function LocalDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function M_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MastDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function MDATE(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ShowDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function StrDtSpace(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function TDate2Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToLocalDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>The master lookups, as the bill-wise VAT registers reach them.</summary>
    Private ReadOnly Property VoucherInfo As GALRAZO.MasterService
        Get
            ' Returns the same MasterData object that the Annexure-13 report uses to turn party
            ' codes into names.
            Return MasterData
        End Get
    End Property
    ''' <summary>The currency decimal places the VAT sales summaries round to.</summary>
    Private ReadOnly Property Comp_CurrencyDecimalPlace As Integer
        Get
            ' Read from the settings each time it is called, so a changed setting is used by the
            ' next summary built.
            Return AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        End Get
    End Property
    ''' <summary>
    ''' The overload chosen depends on the arguments. With only a list, FormatGridColumns styles it.
    ''' With a report name as well, it loads the stored column widths instead.
    ''' </summary>
    Private Sub FormatGridColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FormatGridColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Function FormatBalance(ByVal amount As Double, ByVal Caption As Label) As String
        ' The Caption label is passed on to FormatBalanceDrCr together with the amount.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Private Function funGetDateBlank(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ' The period of the VAT returns and registers: a condition on dated from the first date to the
    ' second (StockValuationReport.VoucherDateFilter), and the dates it is built from. The Nepali
    ' forms first read the Nepali dates the filters carry back to their days (Nepalidate).
    Private Function EngDateCondition(ByVal FromDate As Date, ByVal ToDate As Date) As String
        ' The five Date overloads here all return the same VoucherDateFilter text. The names that
        ' mention a comma build exactly the same condition as the others.
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Private Function ChangeDateFormatWithComma(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Private Function ChangeDateFormatWithoutComma(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    ''' <summary>The first day of the period alone, as text a date converts back from.</summary>
    Private Function ChangeDateFormatWithoutComma(ByVal FromDate As Date) As String
        ' This overload does not build a condition. It returns only the start day, formatted as
        ' two-digit day, abbreviated month name and four-digit year, and the month name follows
        ' the current culture.
        Return Format(FromDate, "dd-MMM-yyyy")
    End Function
    Private Function MakeEnglishDateClauseInt(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Private Function IndDateCondition(ByVal FromDate As String, ByVal ToDate As String) As String
        ' These two take the period as Nepali date text. Each end is converted to a calendar date
        ' through IndToEngDate before the filter is built, so bad text fails there before any SQL
        ' is made.
        Return VoucherDateFilter(IndToEngDate(FromDate), IndToEngDate(ToDate))
    End Function
    Private Function MakeDateClause(ByVal FromDate As String, ByVal ToDate As String) As String
        Return VoucherDateFilter(IndToEngDate(FromDate), IndToEngDate(ToDate))
    End Function
    Private Function EngFromDate(ByVal value As Date) As Date
        ' Both return the date unchanged. A calendar date needs no conversion.
        Return value
    End Function
    Private Function EngToDate(ByVal value As Date) As Date
        Return value
    End Function
    ''' <summary>The day a Nepali date (dd-mm-yyyy) stands for, from Nepalidate.</summary>
    Private Function IndToEngDate(ByVal value As String) As Date
        ' CDate parses whatever text SetNepaliDate_2_RomanDate returns, so text that does not read
        ' as a date raises InvalidCastException.
        Return CDate(BalanceRecalculator.SetNepaliDate_2_RomanDate(value))
    End Function
    Private Function NepToEngDate(ByVal value As String) As Date
        Return IndToEngDate(value)
    End Function
    Private Function EngToNepDate(ByVal value As String) As Date
        ' Despite the name, this converts the same way as NepToEngDate: Nepali date text in,
        ' calendar Date out.
        Return IndToEngDate(value)
    End Function
    ''' <summary>The month a period starts in: 4, the financial year's first month, has no month before it.</summary>
    Private Function FindPeriot(ByVal FromDate As Date) As Integer
        ' Returns the calendar month number of FromDate, from 1 to 12, with no shift to the
        ' financial year.
        Return Month(FromDate)
    End Function
    ''' <summary>
    ''' The months from FromDate's to ToDate's, as their numbers joined by ";" (4;5;6), the rows
    ''' the monthly register lists; "-1" when ToDate is before FromDate.
    ''' </summary>
    Private Function VATSummaryPeriod(ByVal FromDate As Date, ByVal ToDate As Date) As String
        ' The loop starts from the first day of FromDate's month, so a period that begins late in
        ' a month still includes that month. For example, a period from mid-November to early
        ' February gives 11;12;1;2. "-1" comes back only when ToDate falls before the first day of
        ' FromDate's month. A ToDate earlier in the same month still yields that one month.
        Dim Months As New List(Of String)
        Dim MonthStart As Date = DateSerial(Year(FromDate), Month(FromDate), 1)
        Do While MonthStart <= ToDate
            Months.Add(CStr(Month(MonthStart)))
            MonthStart = MonthStart.AddMonths(1)
        Loop
        If Months.Count = 0 Then Return "-1"
        Return String.Join(";", Months)
    End Function
    ''' <summary>
    ''' A register row's month (its name in the Month column) as the day before its first day and
    ''' as its last day (StockValuationReport.conDate, conToDate), for the bill-wise register the
    ''' row opens.
    ''' </summary>
    Private Function CDateINFormat(ByVal Month As Object) As Date
        ' Subtracting one day turns the month's first day from conDate into the day before the
        ' month starts. A filter that uses it therefore needs to compare with "greater than" to
        ' start on the first day.
        Return conDate(Month).AddDays(-1)
    End Function
    Private Function CDateUSFormat(ByVal Month As Object) As Date
        Return conToDate(Month)
    End Function
    Private Function EngMonth(ByVal MonthNo As Integer, ByVal Abbreviate As Boolean) As String
        Return GetMonthName(MonthNo, Abbreviate)
    End Function

    ' The Nepali months, numbered from Baishakh (1); the financial year starts at Shrawan (4).
    Private ReadOnly NepaliMonths() As String = {"", "Baishakh", "Jestha", "Asar", "Shrawan", "Bhadra", "Aswin", "Kartik", "Mansir", "Paush", "Magh", "Falgun", "Chaitra"}
    Private Function IndMonth(ByVal MonthNo As Integer) As String
        ' A number outside 0 to 12 raises IndexOutOfRangeException, and 0 gives the blank entry.
        Return NepaliMonths(MonthNo)
    End Function
    Private Function GetMonthNameByNo(ByVal MonthNo As Integer) As String
        Return NepaliMonths(MonthNo)
    End Function
    ''' <summary>The number of a Nepali month named in the filters; 0 for any other text.</summary>
    Private Function GetNepMonthEQVNo(ByVal MonthName As String) As Integer
        ' Array.IndexOf needs an exact, case-sensitive match. A name that is not found gives -1,
        ' which Math.Max lifts to 0, so "shrawan" in lower case returns 0 and not 4.
        Return Math.Max(Array.IndexOf(NepaliMonths, MonthName), 0)
    End Function
    ''' <summary>
    ''' The month nine months on (12 -> 9, 4 -> 1): the Nepali month a calendar month mostly falls
    ''' in (July -> Shrawan, 4), and the place of a Nepali month in the financial year (Shrawan -> 1,
    ''' Asar -> 12), the place the monthly tax columns tax_1 to tax_12 are summed by.
    ''' </summary>
    Private Function GetMonthEQVNo(ByVal MonthNo As Integer) As Integer
        ' Trace for 7: (7+8) Mod 12 = 3, plus 1 gives 4. Trace for 3: 11 Mod 12 = 11, plus 1 gives
        ' 12. An input of 0 gives 9, and any value from 1 to 12 stays within 1 to 12.
        Return ((MonthNo + 8) Mod 12) + 1
    End Function
    ''' <summary>The Nepali month of a day (Nepalidate keeps its date as yyyy-mm-dd); the calendar month when it holds none.</summary>
    Private Function IndMonthNo(ByVal value As Date) As Integer
        ' Expects the text to be split by "-", with the month as the second part. Text with no "-"
        ' falls back to the calendar month, and a non-numeric second part gives 0 through Val.
        Dim NepaliDate() As String = Split(BalanceRecalculator.GetNepaliDate(value), "-")
        If UBound(NepaliDate) < 1 Then Return Month(value)
        Return Val(NepaliDate(1))
    End Function
#End Region

    ''' <summary>
    ''' Builds one row per party with PAN, name, opening balance, purchase or sales amounts split
    ''' into service and goods, and closing balance. The columns depend on ReportFilters(3). Filters
    ''' are read by position: 0 is the party code list, 1 the from date, 2 the to date and 3 the
    ''' annexure type. The column totals are added into Throw_Total_Footer as formatted text, in the
    ''' same index order as the columns.
    ''' </summary>
    Public Sub LoadAnnaxure13_OnEnter2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportProgressCount As Long


        ' When Refresh is checked and a previous call already set ReportReload, this call only
        ' sets the abort flags, hides the progress bar and returns, leaving the list as it is.
        ' Otherwise it marks ReportReload so that the next such call stops here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        ' Columns are cleared as well as items because the number and order of columns change with
        ' the annexure type.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Passes the eight header and footer labels and the footer total array through to
        ' ClearReportLabels before any totals are added.
        LoadReport_Fresh(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        LableHading.Text = " Annaxure-13 Party's Summary"
        Dim runn As Double = 0
        Dim ispurchase As Boolean = False, issales As Boolean = False
        ' "Debitor Annaxure" shows sales only and "Creditor Annaxure" shows purchases only. Any
        ' other value, including blank, shows both groups. With both, there are 12 columns: three
        ' fixed, five purchase, three sales and the closing balance.
        If ReportFilters(3) = "Debitor Annaxure" Then
            issales = True
        ElseIf ReportFilters(3) = "Creditor Annaxure" Then
            ispurchase = True
        Else
            issales = True : ispurchase = True
        End If


        ' Column indexes match the recordfields and footer indexes: PAN 0, Account 1, Opening 2.
        ' Then come purchases at 3 to 7 and sales at 8 to 10, or sales at 3 to 5 when purchases
        ' are hidden, with Closing last.
        MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)

        MastList.Columns.Add("Opening Bal.", 100, HorizontalAlignment.Right)
        If ispurchase = True Then
            MastList.Columns.Add("Service Purchase Others", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Service Purchase Capital", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Purchase Others", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Purchase Capital", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Purchase", 100, HorizontalAlignment.Right)
        End If
        If issales = True Then
            MastList.Columns.Add("Service Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Goods Sales", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Sales", 100, HorizontalAlignment.Right)
        End If

        MastList.Columns.Add("Closing Bal.", 160, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Runs after all columns exist, so the saved widths for this layout have columns to apply
        ' to.
        LoadListviewFromXml("VATReports_VATAnnaxure13combined", MastList)

        ' Has 51 slots, but each row writes at most indexes 0 to 11. The whole array is still
        ' passed to ListViewItem.
        Dim recordfields(50) As String
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' The company date form is used only for a financial-type company date without Roman
        ' output. Every other case prints the dates as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTYpe_Financial And AppGlobals.DateSettingRomanout = False Then
            Lbl_Header2.Text = "From : " & BKDate(ReportFilters(1)) & " To : " & BKDate(ReportFilters(2))
        Else
            Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        ' Returns one row per party that has vouchers of type 2, 3, 9 or 10 in the period. The
        ' loop below reads only Partycode and pan from it, and pan comes from Master1.T12.
        Dim tmpSQL As String = "select Partycode,(select T12 from Master1 where code = GSTSummary.PartyCode) as pan,(select sum(TaxAmt) from GSTSummary as g1 "
        tmpSQL &= " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) )  as puchamt"
        tmpSQL &= " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 "
        tmpSQL &= " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9) )  as saleamt"

        ' ReportFilters(0) is placed directly inside IN (...), so it must be a comma-separated
        ' list of at least one code. Both ends of the date range are inclusive.
        tmpSQL &= " from GSTSummary where VchType in (2,9,10,3)  and PartyCode in (" & ReportFilters(0) & ")   and dated >= " & GetDateStr(CDate(ReportFilters(1)), 0, False) & "   and dated <=  " & GetDateStr(CDate(ReportFilters(2)), 0, False) & "     group by PartyCode"
        Dim rs As New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(tmpSQL, 1)

        Dim PurchIGST As Double = 0
        Dim PurchUTGST As Double = 0
        Dim PurchSCGST As Double = 0
        Dim PurchSCGSTCapital As Double = 0
        Dim PurchIGSTCapital As Double = 0
        Dim PurchUTGSTCapital As Double = 0

        Dim salesIGST As Double = 0
        Dim salesUTGST As Double = 0
        Dim salesSCGST As Double = 0
        Dim Opn As Double = 0
        Dim Closing As Double = 0
        Dim totalGST As Double = 0

        Dim totalTaxablevalue As Double = 0
        Dim totalIGST As Double = 0
        Dim totalCESS As Double = 0
        Dim totalSURCharge As Double = 0
        Dim totalUTGST As Double = 0
        Dim totalSCGST As Double = 0
        Dim total_noGST As Double = 0
        Dim totalOpn As Double = 0
        Dim totalClosing As Double = 0


        Dim totalservicesPurch As Double = 0
        Dim totalGoodsPurch As Double = 0


        Dim servicesalevalue As Double = 0
        Dim goodssalevalue As Double = 0
        Dim servicegocapis As String = ""
        Dim craccdr As String = ""
        Dim rs2 As New ADODB.Recordset
        ReportProgressCount = 1
        Do While rs.EOF = False

            If AppGlobals.reportAbort = True Then Exit Sub
            ' RecordCount is read on every pass. With four parties the bar shows 25, 50, 75 and
            ' then 100.
            PrgressBar.Value = ReportProgressCount / rs.RecordCount * 100 : ReportProgressCount = ReportProgressCount + 1

            ' Slots 0 to 12 are blanked so that each row starts empty, and the per-party amounts
            ' are reset just below.
            recordfields(0) = "" : recordfields(1) = "" : recordfields(2) = "" : recordfields(3) = "" : recordfields(4) = ""
            recordfields(5) = "" : recordfields(6) = "" : recordfields(7) = "" : recordfields(8) = "" : recordfields(9) = ""
            recordfields(10) = "" : recordfields(11) = "" : recordfields(12) = ""
            runn = 0 : Opn = 0 : Closing = 0
            PurchIGST = 0 : PurchUTGST = 0
            PurchIGSTCapital = 0 : PurchUTGSTCapital = 0
            totalTaxablevalue = 0
            servicesalevalue = 0 : goodssalevalue = 0 : totalGST = 0


            ' Grouping by TaxCat, STPTCode, PartyCode, VchType and VchCode gives one amount per
            ' voucher and per tax category within the period. taxcattype comes from master1.v1 of
            ' the TaxCat and Captype from master1.B8 of the STPTCode. Sales amounts are negated so
            ' that they come out positive.
            tmpSQL = "select TaxCat,VchType,(select v1 from master1 where code=GSTSummary.TaxCat) as taxcattype,STPTCode"
            tmpSQL &= " ,(select B8 from master1 where code=GSTSummary.STPTCode) as Captype"
            tmpSQL &= " ,PartyCode ,(select sum(TaxAmt)  from GSTSummary as g1 "
            tmpSQL &= " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (2,10) and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode )  as puchamt"
            tmpSQL &= " ,(select sum(TaxAmt*-1)  from GSTSummary as g1 "
            tmpSQL &= " where g1.PartyCode = GSTSummary.PartyCode and g1.VchType in (3,9) and g1.TaxCat = GSTSummary.TaxCat and g1.STPTCode = GSTSummary.STPTCode and g1.VchCode = GSTSummary.VchCode  )  as saleamt"

            tmpSQL &= " from GSTSummary where VchType in (2,9,10,3) and PartyCode = " & rs.Fields("Partycode").Value & "  and dated >=  " & GetDateStr(CDate(ReportFilters(1)), 0, False) & "   and dated <=  " & GetDateStr(CDate(ReportFilters(2)), 0, False)
            tmpSQL &= " group by TaxCat,STPTCode,PartyCode,VchType,VchCode "

            rs2 = QueryExecutor.RunSqlQueryReturn(tmpSQL, 1)

            Do While rs2.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub

                Dim tmpsaleamt As Double = 0.0, tmppurchamt As Double = 0.0
                ' A Null sum counts as 0, so a voucher with no amount on one side adds nothing to
                ' that side.
                If IsDBNull(rs2.Fields("saleamt").Value) = False Then tmpsaleamt = rs2.Fields("saleamt").Value
                If IsDBNull(rs2.Fields("puchamt").Value) = False Then tmppurchamt = rs2.Fields("puchamt").Value

                ' Voucher types 9 and 3 are sales. A taxcattype of 1 adds to service sales and 0
                ' adds to goods sales. Any other taxcattype is left out of both.
                If rs2.Fields("vchtype").Value = 9 Or rs2.Fields("vchtype").Value = 3 Then

                    If rs2.Fields("taxcattype").Value = 1 Then
                        servicesalevalue += tmpsaleamt


                    ElseIf rs2.Fields("taxcattype").Value = 0 Then
                        goodssalevalue += tmpsaleamt

                    End If

                End If


                ' Voucher types 2 and 10 are purchases. Any non-zero Captype counts as capital. In
                ' the variables, IGST holds service and UTGST holds goods, so the four buckets
                ' fill the four purchase columns in the order service others, service capital,
                ' goods others and goods capital.
                If rs2.Fields("vchtype").Value = 2 Or rs2.Fields("vchtype").Value = 10 Then
                    If rs2.Fields("Captype").Value <> 0 Then
                        If rs2.Fields("taxcattype").Value = 1 Then
                            PurchIGSTCapital += tmppurchamt

                        ElseIf rs2.Fields("taxcattype").Value = 0 Then
                            PurchUTGSTCapital += tmppurchamt

                        End If
                    Else

                        If rs2.Fields("taxcattype").Value = 1 Then
                            PurchIGST += tmppurchamt

                        ElseIf rs2.Fields("taxcattype").Value = 0 Then
                            PurchUTGST += tmppurchamt

                        End If
                    End If

                End If



                rs2.MoveNext()
            Loop
            Dim tmpopnSQL As String
            ' Opening is the master's v12 plus every tran2 v8 for the party dated strictly before
            ' the from date. For example, a v12 of 500 with tran2 amounts of 200 and -300 gives
            ' 400. UNION ALL keeps equal amounts, so each one counts.
            tmpopnSQL = "select sum(v12) as opn from (select v12 from master1 where code=" & rs.Fields("Partycode").Value
            tmpopnSQL &= " union all select v8 from tran2 where mastercode1=" & rs.Fields("Partycode").Value & " "
            tmpopnSQL &= " and dated < " & GetDateStr(CDate(ReportFilters(1)), 0, False) & ""
            tmpopnSQL &= "   ) as v"
            Dim rsleopn As New ADODB.Recordset
            rsleopn = QueryExecutor.RunSqlQueryReturn(tmpopnSQL, 1)
            ' The sum returns one row, so the loop simply takes that value. If the row is aborted
            ' midway, Opn stays 0.
            Do While rsleopn.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub
                Opn = rsleopn.Fields("opn").Value
                rsleopn.MoveNext()
            Loop
            tmpopnSQL = "select sum(v12) as opn from (select v12 from master1 where code=" & rs.Fields("Partycode").Value
            tmpopnSQL &= " union all select v8 from tran2 where mastercode1=" & rs.Fields("Partycode").Value & " "
            ' The same sum as the opening balance but using "<=" with the to date, so the closing
            ' balance includes the period's last day.
            tmpopnSQL &= " and dated <= " & GetDateStr(CDate(ReportFilters(2)), 0, False) & ""
            tmpopnSQL &= "   ) as v"
            Dim rsleClosing As New ADODB.Recordset
            rsleClosing = QueryExecutor.RunSqlQueryReturn(tmpopnSQL, 1)
            Do While rsleClosing.EOF = False
                If AppGlobals.reportAbort = True Then Exit Sub
                Closing = rsleClosing.Fields("opn").Value
                rsleClosing.MoveNext()
            Loop

            ' Only absolute values are shown. The closing balance keeps its side as a suffix: a
            ' negative sum shows as Dr and zero or a positive sum shows as Cr. The opening
            ' balance's side is dropped with no suffix.
            If servicesalevalue < 0 Then servicesalevalue = servicesalevalue * -1
            If goodssalevalue < 0 Then goodssalevalue = goodssalevalue * -1
            If totalGST < 0 Then totalGST = totalGST * -1
            If Opn < 0 Then Opn = Opn * -1
            If Closing < 0 Then Closing = Closing * -1 : craccdr = " Dr" Else craccdr = " Cr"
            ' Total Sales is the service sale amount plus the goods sale amount for this party,
            ' both already positive.
            totalGST = servicesalevalue + goodssalevalue

            runn = 0
            ' A Null PAN shows as blank rather than raising an error.
            recordfields(runn) = If(IsDBNull(rs.Fields("pan").Value), "", rs.Fields("pan").Value.ToString()) : runn = runn + 1
            recordfields(runn) = MasterData.MasterCode2Name(rs.Fields("Partycode").Value) : runn = runn + 1
            ' Each footer slot is treated as text. A blank slot is seeded with 0, then CDbl of the
            ' current text plus this row's value is formatted to 2 decimals and stored back. The
            ' next row's CDbl must therefore be able to read FormatAmount's output.
            recordfields(runn) = FormatAmount(Opn, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
            Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(Opn), 2) : runn = runn + 1

            If ispurchase = True Then
                recordfields(runn) = FormatAmount(PurchIGST, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(PurchIGST), 2) : runn = runn + 1
                ' The fixed index 4 is the same as runn at this point, three fixed columns plus
                ' service others, so this footer stays aligned with its column.
                recordfields(runn) = FormatAmount(PurchIGSTCapital, 2) : If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = FormatAmount(CDbl(Throw_Total_Footer(4)) + CDbl(PurchIGSTCapital), 2) : runn = runn + 1
                recordfields(runn) = FormatAmount(PurchUTGST, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(PurchUTGST), 2) : runn = runn + 1
                recordfields(runn) = FormatAmount(PurchUTGSTCapital, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(PurchUTGSTCapital), 2) : runn = runn + 1
                ' Total Purchase is the sum of the four purchase buckets. For example, 100, 50,
                ' 200 and 0 give 350.
                totalTaxablevalue = PurchIGSTCapital + PurchIGST + PurchUTGSTCapital + PurchUTGST
                recordfields(runn) = FormatAmount(totalTaxablevalue, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(totalTaxablevalue), 2) : runn = runn + 1
            End If
            ' The sales group starts at index 8 when purchases are shown and at index 3 when they
            ' are not, because runn has moved on by however many columns came before.
            If issales = True Then
                recordfields(runn) = FormatAmount(servicesalevalue, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(servicesalevalue), 2) : totalservicesPurch += servicesalevalue : runn = runn + 1
                recordfields(runn) = FormatAmount(goodssalevalue, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(goodssalevalue), 2) : totalGoodsPurch += goodssalevalue : runn = runn + 1
                recordfields(runn) = FormatAmount(totalGST, 2) : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
                Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(totalGST), 2) : runn = runn + 1
            End If
            ' The footer adds the unsigned closing amounts, so Dr and Cr balances add together.
            ' For example, 100 Dr and 300 Cr give 400.
            recordfields(runn) = FormatAmount(Closing, 2) & craccdr : If Len(Trim(Throw_Total_Footer(runn))) = 0 Then Throw_Total_Footer(runn) = 0
            Throw_Total_Footer(runn) = FormatAmount(CDbl(Throw_Total_Footer(runn)) + CDbl(Closing), 2) : runn = runn + 1

            Dim lvitem As New ListViewItem(recordfields)
            ' The tag joins the fixed text Annaxure13_OnEnter1, the party code and filters 1 to 3
            ' with ";", ending with a ";". It does not include the party code list from filter 0.
            lvitem.Tag = "Annaxure13_OnEnter1;" & rs.Fields("partycode").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";"
            MastList.Items.Add(lvitem)
            rs.MoveNext()
        Loop

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' A second stored layout, under this report's own name, is applied once the rows exist. It
        ' comes after the combined layout loaded before filling.
        LoadListviewFromXml("Annaxure13_OnEnter2", MastList)


        ' The normal end sets reportAbort to True and hides the progress bar, the same state as
        ' the early return at the top.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
