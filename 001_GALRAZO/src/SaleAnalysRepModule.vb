' Builds an item-wise sales analysis in a ListView from grouped transaction rows, showing sale and
' sale-return quantities, amounts, average prices, GST and voucher counts as the filter flags
' choose. The region at the top gives shared report routines (ClearReportLabels, LoadColumnWidths,
' ApplyListViewStyle, FillListValues, FormatAmount, FormatDateLiteral, FormatCompanyDate,
' GroupCodeWithUnderGroup and others) many extra names by plain forwarding, and adds RangeCaption,
' which turns two Nepali month names into a date condition. The report sub reads its settings by
' position from ReportFilters and lays out the columns, header labels and one SQL statement from
' those same positions. It then walks the ADODB recordset, filling a fixed 13-slot cell array per
' line and adding each cell into Throw_Total_Footer. It shares AppGlobals.reportAbort and
' tmpentercnt with its caller to stop early and to signal completion, and it reads preselected
' code lists from AppGlobals.
Imports System.Data.SQLite
Imports VB = Microsoft.VisualBasic

Partial Public Class SaleAnalysRepModule
#Region "Report helpers"
    ' What the reports call around their rows under their own names: each hands on to the one
    ' helper that does the step (AppGlobals, SqlFormatter, NumberToWords, StockValuationReport).
    Private Const CDateTypeAD As String = CompanyDateTypeAD
    Private Const CDTAC As String = CompanyDateTypeAD
    Private Const CompanyDateARM As String = CompanyDateTypeAD
    Private Const ConstDatetypeAD As String = CompanyDateTypeAD
    Private Const MDY As String = CompanyDateTypeAD
    Private Const Mints_DateType As String = CompanyDateTypeAD
    Private Const NepaliDateSystem As String = CompanyDateTypeAD
    Private Const PanDateType As String = CompanyDateTypeAD
    Private Const PERIOD As String = CompanyDateTypeAD
    ''' <summary>
    ''' This and the seven properties below return ActiveModel afresh on each read; none keeps its
    ''' own copy, so all eight always agree with each other and with ActiveModel at the moment of
    ''' the call.
    ''' </summary>
    Private ReadOnly Property Acc_Model As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AccountingModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AppModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AppName As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property Company_Model As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property DatabaseModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property DbModelName As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property ScreenTag As String
        Get
            Return ActiveModel
        End Get
    End Property
    ''' <summary>
    ''' This and the wrappers down to SetReportName_sChangeColumns pass their whole argument list to
    ''' ClearReportLabels, unchanged and in the same order; the name used at a call site makes no
    ''' difference to what runs.
    ''' </summary>
    Private Sub AssignPeriodLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearFooterAndHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearLabels1(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearMasterHeadFootLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DSRN_refresh(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FilterHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub formatheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub GenericHederFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub GetFilterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub headeralign(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub headerfooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initializeLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadBlankLastGenFooterControl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub loadHeadingHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub pub_reportheaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportFiltersName(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetLables3(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SaleAnalysis_FillEmptyHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportName_sChangeColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' These wrappers, down to setRptColumnsWidth, pass the report name and the list unchanged to
    ''' LoadColumnWidths; the report below reaches it through FormFilterDescription, and only after
    ''' it has added every column.
    ''' </summary>
    Private Sub AddHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AllSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub BottomStatus(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub changeViewHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FieldNameSetup(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillMasterListViewColumnWise(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormFilterDescription(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FurnishViewCols(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListviewColumnAlign(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadColSetup(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadDisplayLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadGridCol(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadMastListSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadReportColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LVSmallColum(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub passlistview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub pub_applylistviewsetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setRptColumnsWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Each of the following nine list wrappers hands only the list itself to ApplyListViewStyle,
    ''' with no report name.
    ''' </summary>
    Private Sub adjlistview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FitWindowsCol(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FormatReportList(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub funcForListViewClear(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ListviewSnap(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub loadRptColumnSetup(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setListViewColumnWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetReportListStyle(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' These nine row wrappers forward the list and the cell values to FillListValues.
    ''' </summary>
    Private Sub AddBlankSpaceToColumns2(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addRowValues(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub enterlistparent(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillSalesPartyProductWiseAmount(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub getSubTotalRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub InsR(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub LoadListViewData(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub ManualAddItemsToListNewMod(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub setFooter(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' Both footer wrappers return whatever array ShowListTotal returns for the list and the totals
    ''' given.
    ''' </summary>
    Private Function FooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function UpdateFooterTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' Eight names for FormatAmount: the amount and the decimal count go through untouched and its
    ''' text comes back as is.
    ''' </summary>
    Private Function AmtFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvDoubleToStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function FormatNumberLength(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funRoundDisplay(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetDblUpto(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function MaxDWNumFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function rndamt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Roundit(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These eight date wrappers keep FormatDateLiteral's defaults of style 0 and no time, so a
    ''' bare call such as xDate(d) is the same as FormatDateLiteral(d, 0, False), the form
    ''' RangeCaption uses for its bounds.
    ''' </summary>
    Private Function _CDT(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Add_Date_Quote(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcddmmyyyy(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetDateForQuery(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function pub_CDateFromat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SQuote(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function xDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Six names, plus PeriodFormat further down, that each return FormatCompanyDate's text for a
    ''' single date.
    ''' </summary>
    Private Function _FD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function convADDateToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateToYMD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DataBaseDateToDisplayDate2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function pub_DateConvert_AD2BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Each wrapper from here to ShowItemGroupCode returns GroupCodeWithUnderGroup's text for the
    ''' group names; the report below puts such text directly ahead of -1 inside a SQL IN list, as
    ''' with ItemGroup2List and MCGroup2List.
    ''' </summary>
    Private Function ConvertToOREquallist(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindInHierarchy(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindMCHierarchy(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItem_GroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodesMC(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getMasterGroup1(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMC_GroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetSubGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gPlaceOfSupplyGroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function groupstr1(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function groupstr2(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ItemGroup2List(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ItemGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MastGrpNameCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MCGroup2List(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MCGroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function McGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ShowItemGroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' The report below calls MasterGroup2List with False for the account group before it builds
    ''' its account filter.
    ''' </summary>
    Private Function AccountGroupCodes(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ACGroupCode(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function FindUnder(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAccountGroupCodes(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGodown_GroupCode(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterCodes2(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterGroup(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GroupsStr(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MasterGroup2List(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' Both branch wrappers pass the name and the flag on to GetBranchSeriesCodes and return its
    ''' text.
    ''' </summary>
    Private Function BranchSeriesCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function GetBranchCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' SaleAnalysRepModule.loadSale_Analysis_PartyWise_Month calls these helpers through modMain, another name for this report.
    Private ReadOnly Property modMain As SaleAnalysRepModule
        Get
            ' Returns this same instance, so a call written as modMain.X reaches the private
            ' members of this report, with the state of the current object.
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Clear_Label, setheader, FormatListview and gMasterGroupCode forward exactly as the matching
    ''' groups above do: to ClearReportLabels, ApplyListViewStyle, LoadColumnWidths and
    ''' GroupCodeWithUnderGroup.
    ''' </summary>
    Private Sub Clear_Label(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setheader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FormatListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Function gMasterGroupCode(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' The months FromMonth to ToMonth of the financial year as a condition on dated
    ' (StockValuationReport.get_date).
    Private Function ADDFilters(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    ''' <summary>
    ''' Makes the same get_date call as ADDFilters, so both return the same condition for the same
    ''' pair of months.
    ''' </summary>
    Private Function ADDFiltersByDate(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    ''' <summary>
    ''' Returns FormatCompanyDate's text for the one date given.
    ''' </summary>
    Private Function PeriodFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ''' <summary>
    ''' The Nepali months FromMonth to ToMonth (by name: Baishakh, Jestha, Asar, Shrawan, ...
    ''' Chaitra) of the financial year the company is open in, as a condition on dated. The year
    ''' runs Shrawan to Asar; its Nepali year is the one Nepalidate gives the first day of the
    ''' financial year, and each month's first and last days are read back from Nepalidate.
    ''' </summary>
    Private Function RangeCaption(ByVal FromMonth As String, ByVal ToMonth As String) As String
        ' Index 0 is an empty entry, so Baishakh is 1 and Chaitra is 12; a month's position here
        ' is its number in a year that starts at Baishakh.
        Dim MonthNames() As String = {"", "Baishakh", "Jestha", "Asar", "Shrawan", "Bhadra", "Aswin", "Kartik", "Mansir", "Paush", "Magh", "Falgun", "Chaitra"}
        ' IndexOf matches the names exactly, case included; a name not in the table gives -1 and
        ' an empty name gives 0, and both are below 4, so both take the later year.
        Dim FromNo As Integer = Array.IndexOf(MonthNames, FromMonth)
        Dim ToNo As Integer = Array.IndexOf(MonthNames, ToMonth)
        ' The Nepali date is kept as yyyy-mm-dd; the year of the financial year's first day is the
        ' year of its Shrawan, and Baishakh to Asar fall in the year after.
        Dim FYYear As Integer = Val(Split(BalanceRecalculator.GetNepaliDate(AppGlobals.Comp_FYBegin_Roman) & "-", "-")(0))
        ' Months 1 to 3 (Baishakh, Jestha, Asar) come after Chaitra within the same financial
        ' year, so they take the next Nepali year. For example, with FYYear 2080, Shrawan gives
        ' 2080 and Jestha gives 2081.
        Dim FromYear As Integer = FYYear + If(FromNo < 4, 1, 0)
        Dim ToYear As Integer = FYYear + If(ToNo < 4, 1, 0)
        ' Nepali dates go in as day/month/year text, and the converted date is parsed with CDate,
        ' so SetNepaliDate_2_RomanDate has to return text that CDate can read.
        Dim FirstDay As Date = CDate(BalanceRecalculator.SetNepaliDate_2_RomanDate("1/" & FromNo & "/" & FromYear))
        Dim LastDay As Date = CDate(BalanceRecalculator.SetNepaliDate_2_RomanDate("32/" & ToNo & "/" & ToYear))
        ' Both bounds are inclusive and go through FormatDateLiteral with style 0 and no time. For
        ' Shrawan to Asar the condition spans the whole financial year, from the first of Shrawan
        ' to the date returned for the end of Asar.
        Return "dated >= " & FormatDateLiteral(FirstDay, 0, False) & " and dated <= " & FormatDateLiteral(LastDay, 0, False)
    End Function

    ''' <summary>NumberToWords.FormatAmount as SaleAnalysRepModule.loadSalesPartyGroupWiseStandardMonthly1 reaches it (NumberFormat.treatcurvalue).</summary>
    Private NotInheritable Class NumberFormat
        ''' <summary>
        ''' Shared, so NumberFormat.treatcurvalue(x, 2) needs no instance and returns exactly what
        ''' FormatAmount(x, 2) returns.
        ''' </summary>
        Public Shared Function treatcurvalue(ByVal amount As Double, ByVal decimals As Double) As String
            Return FormatAmount(amount, decimals)
        End Function
    End Class
#End Region


    ''' <summary>
    ''' Fills MastList with one line per grouped query record (item, v4 value and vchtype).
    ''' ReportFilters is read by position: 0 to 2 are the item filter, 3 to 5 the account filter, 6
    ''' to 8 the MC filter, 9 to 13 the date or voucher range, 14 the item name column, 15 the unit
    ''' level, 16 to 18 are Y to show the amount, GST and count columns, and 19 is the mode.
    ''' Throw_Total_Footer keeps running column totals as text, one slot per column index.
    ''' </summary>
    Public Sub loadSale_Analysis_Item_Date_VchNo_Wise2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar,
                                  ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                  ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label,
                                  ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long

        ' Re-entry guard. With RefreshReport checked, the first call (ReportReload False) runs and
        ' sets ReportReload True, and every later call ends here at once: it marks the report
        ' finished and hides the bar. With the box unchecked, every call runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Standard - Date/Voucher - Wise"

        Dim TempItemAccountGroup As String
        TempItemAccountGroup = ""

        ' The account group list is fetched before the SQL is built because the GROUP account
        ' filter embeds it; for the other account modes it stays unused.
        If ReportFilters(3) = "GROUP" Then
            TempItemAccountGroup = MasterGroup2List(ReportFilters(4), False)
        End If

        ' Items and columns are cleared together, so a layout from an earlier mode cannot leave
        ' extra columns behind.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Passes all eight header and footer labels and the footer totals array on through
        ' formatheader; the same call runs again after the columns are set, before the labels are
        ' written.
        formatheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ReportRec As New ADODB.Recordset

        ' Column order here has to match the order in which the record loop fills SelectedStr:
        ' name, unit, quantities, then amounts (16), GST (17) and voucher counts (18). Adding or
        ' moving a column means changing both places.
        MastList.Columns.Add("Item Name", 280, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)

        ' The mode in filter 19 decides the quantity columns: one each for Nett Sale, Sales Only
        ' and Sales Return Only, three for Sales And Sales Return. Any other text adds none, and
        ' the loop then adds no lines, because nett quantity stays 0.
        If ReportFilters(19) = "Nett Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(19) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(19) = "Sales Only" Then
            MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(19) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' With amounts on, each mode adds its amount column or columns and then Avg Price: 2
        ' columns in all, or 4 for Sales And Sales Return.
        If ReportFilters(16) = "Y" Then
            If ReportFilters(19) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If




        ' GST columns are two for Nett Sale and Sales And Sales Return and one otherwise; each
        ' cell holds igst plus cgst plus sgst for the record.
        If ReportFilters(17) = "Y" Then
            If ReportFilters(19) = "Nett Sale" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
            End If
        End If


        ' Voucher-count columns are narrower (60) and follow the same one-or-two pattern as the
        ' GST columns.
        If ReportFilters(18) = "Y" Then
            If ReportFilters(19) = "Nett Sale" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
            End If
        End If

        ' Details view is what lets the columns and sub-items show.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' Runs after every column exists; the fixed report name is the key handed on to
        ' LoadColumnWidths.
        FormFilterDescription("SalesItemWiseStandardDateVoucherWise", MastList)

        Dim Cnt3 As Double
        ' Thirteen slots, exactly the widest layout: Sales And Sales Return with filters 16, 17
        ' and 18 all Y gives 2 + 3 + 4 + 2 + 2 = 13 cells.
        Dim SelectedStr(12) As String
        formatheader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim newListItem As ListViewItem
        ' These per-record figures are reset at the top of each loop pass; a record fills only the
        ' sale set or only the return set, according to its vchtype.
        Dim salevchcount, salereturnvchcount, salevchamt, salereturnvchamt, salenettvchamt As Double
        Dim salevchqty, salereturnvchqty, salenettvchqty As Double
        Dim salevchgstamt, salereturnvchgstamt As Double
        Dim strsql As String
        Dim prikey As Object
        prikey = 0

        ' Header text only; the SQL filters on the same filter positions are added later. A mode
        ' text not listed here leaves the label untouched.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Category Name : " & ReportFilters(2)
        End If

        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected "
        ElseIf ReportFilters(3) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(5)
        End If

        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If

        ' Filter 9 picks the range kind for both the header and the WHERE clause: Date-Wise uses
        ' positions 11 and 13 as dates, and anything else uses 10 and 12 as voucher numbers.
        If ReportFilters(9) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                ' CDate parses the stored filter text, so positions 11 and 13 must hold dates that
                ' CDate can read.
                Lbl_Header5.Text = "Date From : " & FormatCustomDate(CDate(ReportFilters(11))) & " To : " & FormatCustomDate(CDate(ReportFilters(13)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                Lbl_Header5.Text = "Vch No. From : " & ReportFilters(10) & " To : " & ReportFilters(12)
            Else
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters(10), "") & " To : " & Format(ReportFilters(12), "")
            End If
        End If

        ' Each result record is one group of mastercode1, v4 and vchtype (see GROUP BY). amt sums
        ' v151, vchcount is count(vchcode) over the group's rows, and v15, v16 and v17 are summed
        ' as igst, cgst and sgst.
        strsql = " SELECT   vchtype,mastercode1,sum(v151) as amt , count(vchcode) as vchcount  , sum(v15) as igst , sum(v16) as cgst  , sum(v17) as sgst  "
        ' Filter 15 picks the quantity field and the source of the unit name. Main sums v145 and
        ' names the master1 row for tran2.v4; Sub sums v147 and follows the item's v8; anything
        ' else sums v146 and follows the item's v4. Each quantity is negated inside the sum.
        If ReportFilters(15) = "Main" Then
            strsql = strsql & " ,sum(v145 * -1) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
        ElseIf ReportFilters(15) = "Sub" Then
            strsql = strsql & " ,sum(v147 * -1) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
        Else
            strsql = strsql & " ,sum(v146 * -1) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
        End If

        ' Filter 14 is placed into the SQL as a master1 column name, so it picks which item field
        ' shows as the item name.
        strsql = strsql & " ,(select " & ReportFilters(14) & " from master1 where code in(tran2.mastercode1)) as itemname  "


        ' Only trantype 1 rows of vchtype 9 or 3 are read. A voucher is dropped entirely when any
        ' of its tran1 rows has adjrectype 25 or 8 together with vchtype 2 or 9.
        strsql = strsql & " from tran2 where trantype=1 and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) and vchtype in(9,3) "

        If ReportFilters(9) = "Date-Wise" Then
            ' Inclusive date range; FormatDate turns each bound into the literal form the query
            ' compares against.
            strsql = strsql & " and dated >= " & FormatDate(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & FormatDate(CDate(ReportFilters(13)), 0, False) & " "
        Else
            ' The voucher range compares ltrim(vchno) as text, so with bounds '1' and '2', '10'
            ' and '150' fall inside while '3' does not. Single quotes are doubled so that a value
            ' holding an apostrophe stays inside the literal.
            strsql = strsql & " and ltrim(vchno) >='" & Replace(ReportFilters(10), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12), "'", "''") & "' "
        End If

        If ReportFilters(0) = "ONE" Then
            ' Item ONE matches on either name or alias among master1 rows of mastertype 6.
            strsql = strsql & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The code list from ItemGroup2List is followed directly by -1 within the same IN
            ' list.
            strsql = strsql & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & ItemGroup2List(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' SELECTED inserts AppGlobals.TempSelectedItem into the SQL as it stands, so it has to
            ' hold a comma-separated list of codes when this runs.
            strsql = strsql & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' CATEGORY gets the category code from MasterName2Code(name, 121, 0) and keeps items
            ' linked to that code in mastercategory.
            strsql = strsql & " and mastercode1 in (select mastercode from mastercategory where catecode = " & AppGlobals.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If

        If ReportFilters(3) = "ONE" Then
            ' Only this account branch limits the tran1 lookup to vchtypes 9 and 3. The GROUP, SELECTED
            ' and CATEGORY branches match any tran1 row, and ALL adds no account filter.
            strsql = strsql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5), "'", "''") & "' or alias='" & Replace(ReportFilters(5), "'", "''") & "')) and vchtype in(9,3)  )  "
        ElseIf ReportFilters(3) = "GROUP" Then
            ' Uses the list fetched at the top into TempItemAccountGroup, again ending the IN list
            ' with -1.
            strsql = strsql & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & TempItemAccountGroup & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            strsql = strsql & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "

        ElseIf ReportFilters(3) = "CATEGORY" Then
            ' Account CATEGORY follows the item pattern, but looks up the code with 101 and
            ' matches tran1.v1 against mastercategory.
            strsql = strsql & " and  vchcode in (select vchcode  from tran1 where v1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterName2Code(ReportFilters(5), 101, 0) & ")) "
        End If

        ' MC filters act on mastercode2 and look among master1 rows of mastertype 11, by name or
        ' alias, by group list or by AppGlobals.TempSelectedMC.
        If ReportFilters(6) = "ONE" Then
            strsql = strsql & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8), "'", "''") & "' or alias='" & Replace(ReportFilters(8), "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            strsql = strsql & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & MCGroup2List(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            strsql = strsql & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            strsql = strsql & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If

        ' Grouping by v4 as well as vchtype means one item can give several records, and its sales
        ' and returns never share a record; ordering is by item code, highest first.
        strsql = strsql & " group by mastercode1,v4,vchtype  order by mastercode1 desc"
        strsql = strsql & "  "
        strsql = strsql & "  "
        strsql = strsql & "  "


        ' The bar below divides by ReportRec.RecordCount, so the returned recordset has to report
        ' a real count for the progress value to make sense.
        ReportRec = QueryExecutor.RunSqlQueryReturn(strsql, 1)

        Dim TempDesp As String
        TempDesp = ""

        i = 1
        ' Each pass turns one grouped record into at most one list line and adds its cells into
        ' the running footer totals.
        Do While Not ReportRec.EOF
            ' AppGlobals.reportAbort is checked before every record; when it is true, the
            ' recordset is closed and the sub returns at once, leaving the bar visible. Both exits
            ' of this sub set the flag to true, so it must be false when a run reaches this loop,
            ' or the first record ends the run.
            If AppGlobals.reportAbort = True Then
                ReportRec.Close()
                Exit Sub
            End If
            ' i starts at 1, so with 4 records the bar shows 25, 50, 75 and then 100.
            PrgressBar.Value = (i / ReportRec.RecordCount) * 100
            i = i + 1

            ' Only slots 0 to 9 are blanked. Slots 10 to 12 need no reset, because filters 16 to
            ' 19 fix the cell count for the whole run, so every added line rewrites each slot its
            ' layout uses.
            SelectedStr(0) = ""
            SelectedStr(1) = ""
            SelectedStr(2) = ""
            SelectedStr(3) = ""
            SelectedStr(4) = ""
            SelectedStr(5) = ""
            SelectedStr(6) = ""
            SelectedStr(7) = ""
            SelectedStr(8) = ""
            SelectedStr(9) = ""

            salevchcount = 0
            salereturnvchcount = 0
            salevchamt = 0
            salereturnvchamt = 0
            salenettvchamt = 0
            salevchqty = 0
            salereturnvchqty = 0
            salenettvchqty = 0
            salevchgstamt = 0
            salereturnvchgstamt = 0
            Cnt3 = 0

            ' A vchtype 9 record fills the sale figures, and DBNull fields keep 0. GST is igst
            ' plus cgst plus sgst, with each DBNull read as 0.
            If ReportRec.Fields("vchtype").Value = 9 Then
                If Not IsDBNull(ReportRec.Fields("vchcount").Value) Then salevchcount = ReportRec.Fields("vchcount").Value
                If Not IsDBNull(ReportRec.Fields("qty").Value) Then salevchqty = ReportRec.Fields("qty").Value
                If Not IsDBNull(ReportRec.Fields("amt").Value) Then salevchamt = ReportRec.Fields("amt").Value
                salevchgstamt = If(IsDBNull(ReportRec.Fields("igst").Value), 0, CDbl(ReportRec.Fields("igst").Value)) + If(IsDBNull(ReportRec.Fields("cgst").Value), 0, CDbl(ReportRec.Fields("cgst").Value)) + If(IsDBNull(ReportRec.Fields("sgst").Value), 0, CDbl(ReportRec.Fields("sgst").Value))
            End If
            ' A vchtype 3 record fills the return figures the same way; because the query groups
            ' by vchtype, no record sets both.
            If ReportRec.Fields("vchtype").Value = 3 Then
                If Not IsDBNull(ReportRec.Fields("vchcount").Value) Then salereturnvchcount = ReportRec.Fields("vchcount").Value
                If Not IsDBNull(ReportRec.Fields("qty").Value) Then salereturnvchqty = ReportRec.Fields("qty").Value
                If Not IsDBNull(ReportRec.Fields("amt").Value) Then salereturnvchamt = ReportRec.Fields("amt").Value
                salereturnvchgstamt = If(IsDBNull(ReportRec.Fields("igst").Value), 0, CDbl(ReportRec.Fields("igst").Value)) + If(IsDBNull(ReportRec.Fields("cgst").Value), 0, CDbl(ReportRec.Fields("cgst").Value)) + If(IsDBNull(ReportRec.Fields("sgst").Value), 0, CDbl(ReportRec.Fields("sgst").Value))
            End If
            ' Both of these modes add the quantities and subtract the amounts, and one side is
            ' always 0 per record. A sale record with qty 10 and amt 500 gives nett 10 and 500; a
            ' return record with qty q and amt a gives nett q and -a.
            If ReportFilters(19) = "Nett Sale" Then
                salenettvchqty = salevchqty + salereturnvchqty
                salenettvchamt = salevchamt - salereturnvchamt
            ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                salenettvchqty = salevchqty + salereturnvchqty
                salenettvchamt = salevchamt - salereturnvchamt
            ElseIf ReportFilters(19) = "Sales Only" Then
                ' Sales Only takes only the sale side, so return records get nett 0 and are
                ' skipped below; Sales Return Only does the reverse for sale records.
                salenettvchqty = salevchqty
                salenettvchamt = salevchamt
            ElseIf ReportFilters(19) = "Sales Return Only" Then
                salenettvchqty = salereturnvchqty
                salenettvchamt = salereturnvchamt
            End If

            ' A record whose chosen quantity is 0 adds no line and nothing to the footer, even
            ' when its amount is not 0.
            If salenettvchqty <> 0 Then
                ' Cnt3 always points at the next free cell, and the same index is that column's
                ' slot in Throw_Total_Footer.
                SelectedStr(Cnt3) = ReportRec.Fields("itemname").Value
                Cnt3 = Cnt3 + 1
                SelectedStr(Cnt3) = ReportRec.Fields("unit").Value
                Cnt3 = Cnt3 + 1

                If ReportFilters(19) = "Nett Sale" Then
                    ' Each footer slot is set to 0 when blank. The text already there is then
                    ' added to the new figure and formatted again to 2 places, so "12.50" plus 3
                    ' becomes 15.50.
                    SelectedStr(Cnt3) = FormatDecimal(salenettvchqty, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salenettvchqty, 2)
                    Cnt3 = Cnt3 + 1
                ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                    ' Sales And Sales Return writes the sale quantity, the negated return quantity
                    ' and the nett quantity, in the order of its three quantity headers.
                    SelectedStr(Cnt3) = FormatDecimal(salevchqty, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchqty, 2)
                    Cnt3 = Cnt3 + 1

                    SelectedStr(Cnt3) = FormatDecimal(salereturnvchqty * -1, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (salereturnvchqty * -1), 2)
                    Cnt3 = Cnt3 + 1

                    SelectedStr(Cnt3) = FormatDecimal(salenettvchqty, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salenettvchqty, 2)
                    Cnt3 = Cnt3 + 1

                ElseIf ReportFilters(19) = "Sales Only" Then
                    SelectedStr(Cnt3) = FormatDecimal(salevchqty, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchqty, 2)
                    Cnt3 = Cnt3 + 1
                ElseIf ReportFilters(19) = "Sales Return Only" Then
                    SelectedStr(Cnt3) = FormatDecimal(salereturnvchqty * -1, 2)
                    If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                    Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (salereturnvchqty * -1), 2)
                    Cnt3 = Cnt3 + 1
                End If


                If ReportFilters(16) = "Y" Then
                    If ReportFilters(19) = "Nett Sale" Then
                        ' Amount first, then average price: an amount of 1500 over a nett quantity
                        ' of 12 shows 125.00.
                        SelectedStr(Cnt3) = FormatDecimal(salenettvchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salenettvchamt, 2)
                        Cnt3 = Cnt3 + 1


                        If salenettvchqty <> 0 Then
                            SelectedStr(Cnt3) = FormatDecimal(salenettvchamt / (salenettvchqty), 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            ' The Avg Price footer adds up each line's average, so two lines
                            ' averaging 125.00 and 80.00 give a total of 205.00.
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (salenettvchamt / (salenettvchqty)), 2)
                            Cnt3 = Cnt3 + 1
                        Else
                            SelectedStr(Cnt3) = FormatDecimal(0, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (0), 2)
                            Cnt3 = Cnt3 + 1
                        End If

                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then
                        SelectedStr(Cnt3) = FormatDecimal(salevchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchamt, 2)
                        Cnt3 = Cnt3 + 1

                        ' The return amount is shown as summed, without the sign change that the
                        ' return quantity gets.
                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchamt, 2)
                        Cnt3 = Cnt3 + 1

                        SelectedStr(Cnt3) = FormatDecimal(salenettvchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salenettvchamt, 2)
                        Cnt3 = Cnt3 + 1


                        If salenettvchqty <> 0 Then
                            ' In this mode the divisor is the nett quantity as it stands, the same
                            ' as in the Nett Sale branch.
                            SelectedStr(Cnt3) = FormatDecimal(salenettvchamt / (salenettvchqty), 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (salenettvchamt / (salenettvchqty)), 2)
                            Cnt3 = Cnt3 + 1
                        Else
                            SelectedStr(Cnt3) = FormatDecimal(0, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (0), 2)
                            Cnt3 = Cnt3 + 1
                        End If

                    ElseIf ReportFilters(19) = "Sales Only" Then
                        SelectedStr(Cnt3) = FormatDecimal(salevchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchamt, 2)
                        Cnt3 = Cnt3 + 1

                        If salevchqty <> 0 Then
                            ' Sales Only divides by the sale quantity, which in this mode equals
                            ' the nett quantity already checked to be non-zero.
                            SelectedStr(Cnt3) = FormatDecimal(salevchamt / salevchqty, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (salevchamt / salevchqty), 2)
                            Cnt3 = Cnt3 + 1
                        Else
                            SelectedStr(Cnt3) = FormatDecimal(0, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (0), 2)
                            Cnt3 = Cnt3 + 1
                        End If

                    ElseIf ReportFilters(19) = "Sales Return Only" Then
                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchamt, 2)
                        Cnt3 = Cnt3 + 1


                        If salereturnvchqty <> 0 Then
                            ' The return average is amt divided by qty, then negated: with amt 400
                            ' and qty -5 it shows 80.00.
                            SelectedStr(Cnt3) = FormatDecimal((salereturnvchamt / salereturnvchqty) * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + ((salereturnvchamt / salereturnvchqty) * -1), 2)
                            Cnt3 = Cnt3 + 1
                        Else
                            SelectedStr(Cnt3) = FormatDecimal(0, 2)
                            If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                            Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + (0), 2)
                            Cnt3 = Cnt3 + 1
                        End If

                    End If


                End If

                ' GST cells follow the GST column layout. In the two-column modes a record shows
                ' its own side's GST and 0.00 in the other, since each record carries only one
                ' vchtype.
                If ReportFilters(17) = "Y" Then
                    If ReportFilters(19) = "Nett Sale" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                    ElseIf ReportFilters(19) = "Sales Only" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                    ElseIf ReportFilters(19) = "Sales Return Only" Then

                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchgstamt, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchgstamt, 2)
                        Cnt3 = Cnt3 + 1

                    End If


                End If



                ' Voucher counts follow the same pattern and are formatted with 2 decimals like
                ' every other cell, so a count of 3 shows as 3.00.
                If ReportFilters(18) = "Y" Then
                    If ReportFilters(19) = "Nett Sale" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchcount, 2)
                        Cnt3 = Cnt3 + 1


                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchcount, 2)
                        Cnt3 = Cnt3 + 1


                    ElseIf ReportFilters(19) = "Sales And Sales Return" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchcount, 2)
                        Cnt3 = Cnt3 + 1

                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchcount, 2)
                        Cnt3 = Cnt3 + 1

                    ElseIf ReportFilters(19) = "Sales Only" Then

                        SelectedStr(Cnt3) = FormatDecimal(salevchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salevchcount, 2)
                        Cnt3 = Cnt3 + 1

                    ElseIf ReportFilters(19) = "Sales Return Only" Then

                        SelectedStr(Cnt3) = FormatDecimal(salereturnvchcount, 2)
                        If Len(Trim(Throw_Total_Footer(Cnt3))) = 0 Then Throw_Total_Footer(Cnt3) = CStr(0)
                        Throw_Total_Footer(Cnt3) = FormatDecimal(Throw_Total_Footer(Cnt3) + salereturnvchcount, 2)
                        Cnt3 = Cnt3 + 1

                    End If

                End If


                ' The ListViewItem takes all 13 slots of SelectedStr, the first as its text and
                ' the rest as sub-items, including trailing slots with no column.
                newListItem = New ListViewItem(SelectedStr)
                ' The Tag starts with a fixed kind word and the item name from MasterCode2Name,
                ' each followed by ';'.
                newListItem.Tag = "DateVchItemTrans;" & AppGlobals.MasterCode2Name(ReportRec.Fields("mastercode1").Value) & ";"


                ' Filters 3 to Count - 2 are then appended. With 20 filters that is positions 3
                ' through 18, which leaves out the item filter (0 to 2) and the mode (19).
                For Cnt2 As Integer = 3 To ReportFilters.Count - 2
                    newListItem.Tag = newListItem.Tag & ReportFilters.Item(Cnt2) & ";"
                Next

                MastList.Items.Add(newListItem)

            End If
            ' MoveNext runs for every record, whether it was added or skipped.
            ReportRec.MoveNext()

        Loop
        ' Normal end: the same flags the early exit sets are set here, the bar is hidden, and
        ' DoEvents handles pending window messages before returning.
        ReportRec.Close()

        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
