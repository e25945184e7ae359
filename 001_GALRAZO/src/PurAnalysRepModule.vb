' Builds a purchase report that lists items, one row per item, for the chosen item, party and MC
' filters over a date range or a voucher-number range, and keeps column totals for the footer. The
' region at the top maps the many names the reports call onto a few shared helpers: label
' clearing, column widths, list styling, row filling, amount and date formatting, group code lists
' and month lookups. A call under any of those names therefore lands in the same place. The report
' routine reads its choices from ReportFilters by fixed position, lays out the columns, writes the
' header labels, assembles one SQL string over tran2, runs it through QueryExecutor and walks the
' ADODB recordset row by row. It shares state through AppGlobals, which holds the abort and reload
' flags and the selected-code lists, and through the caller's Throw_Total_Footer array, whose
' entries are running totals indexed by list column.
Imports ADODB

Partial Public Class PurAnalysRepModule
#Region "Report helpers"
    ' What the reports call around their rows under their own names: each hands on to the one
    ' helper that does the step (AppGlobals, SqlFormatter, NumberToWords, StockValuationReport).
    Private Const AccountsDateType As String = CompanyDateTypeAD
    Private Const ApplicableCompanyDateType As String = CompanyDateTypeAD
    Private Const BSEDate As String = CompanyDateTypeAD
    Private Const CalenderA As String = CompanyDateTypeAD
    Private Const Company_Financial As String = CompanyDateTypeAD
    Private Const DATEBOTH As String = CompanyDateTypeAD
    Private Const DateForm As String = CompanyDateTypeAD
    Private Const dbEn As String = CompanyDateTypeAD
    Private Const LongDateType As String = CompanyDateTypeAD
    ''' <summary>
    ''' Each of these model and engine names returns ActiveModel as it stands at the moment of the
    ''' call, so no two of them can ever disagree.
    ''' </summary>
    Private ReadOnly Property Acc_Model As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AccountModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AcMod As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property AppModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property DatabaseEngine As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property DatabaseType As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property DbUsed As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property gDateFrom As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property LicenseType As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private ReadOnly Property Model As String
        Get
            Return ActiveModel
        End Get
    End Property
    ''' <summary>
    ''' Both settings names hand back AppGlobals.DefaultInfoSettings, read again on every access.
    ''' </summary>
    Private ReadOnly Property CurrSetting As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property gAccSetting As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return AppGlobals.DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' The label-clearing names pass their whole argument array to ClearReportLabels unchanged. The
    ''' report calls BlankHeaderFooter with its four header labels, four footer labels and the
    ''' footer totals array.
    ''' </summary>
    Private Sub AccountReportProperty(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BlankReportHeaderNFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clear_reportheader_array(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearAllFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearHeadFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub funcclearheadingsandfooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub gridinitializebg(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub load_Heading1or2or3(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportHeaderWithoutBatch(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' The column-width names all pass the report name and the list to LoadColumnWidths. The report
    ''' calls addReportListName only after it has added every column for the run.
    ''' </summary>
    Private Sub addReportListName(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DisplayListHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillColumnComboBox(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetReportHeight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub gridheadersetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadColumnLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub OperationLogReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveFormatSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub selectcolumnwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnOrderN(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListViewOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SortOnIntegerLV(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub updatelistviewcolumnorder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' The style names each forward the list to ApplyListViewStyle. The report calls
    ''' setListViewColWidth right after adding its columns and before it sets View, GridLines and
    ''' FullRowSelect itself.
    ''' </summary>
    Private Sub col_resize(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FillListViewHead(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub mygrid(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub resetListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnDisplayFromArray(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnSortType(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setListViewColWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setListViewHeader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetTheGridControlFillStyle(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ShowColumnOptimise(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub VSReset(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' The row-filling names give FillListValues the list and the cell array. The report calls
    ''' PostListViewValueArrange with its finished row array.
    ''' </summary>
    Private Sub addItemMaxCharcter(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddLVColumn(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddSubTotalRowInListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub BuildListViewItems(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub CalculateStockRate(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub DisplayInListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillListViewRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub loadDataInList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub loadMatListViewMaterialDetailed(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub MaterialCenterAmountAdd(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PostListViewValueArrange(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PrintListExtend(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub ProcessBarTitleCaption(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub WriteListIndexData(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' All amount-formatting names go to FormatAmount with the same amount and decimal count. The
    ''' report formats every figure through gbFormatValue at 2 decimals, including quantities and
    ''' voucher counts.
    ''' </summary>
    Private Function adjustDecimal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ARFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function fmtExc(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gbFormatValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetStringValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReportinDecimalPoint(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function toIndCurr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' Each date-literal name forwards the date, the style and the time flag to FormatDateLiteral.
    ''' When left out, style is 0 and no time is included.
    ''' </summary>
    Private Function CDTFmtSQ(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function Date2StringG(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FixDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatTextForInsert(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function spdb(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function StringToSqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' These four names format a date through FormatCompanyDate. The report uses Show_Date for its
    ''' header dates.
    ''' </summary>
    Private Function ConvertDateTimeFormate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DefaultDateFormatG(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getNVDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Show_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Each group-list name returns GroupCodeWithUnderGroup for the given group names. The report
    ''' places that result directly before -1 inside an IN list, so a result written as 5,7, gives
    ''' IN (5,7,-1).
    ''' </summary>
    Private Function gbInventoryGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gbMiscGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getItemGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemGrpFilterStr(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMasterGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetMCGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ItemGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MCGroupCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MCGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function AccountGroupCodes(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function gbLedgerGroupList(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAccountGroupCodes(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function getAccountGroupList(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAcctGrpFilterStr(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetAcGroups(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ' PurAnalysRepModule.loadPurchaseItemGroupWiseStandardQuarterly, loadPurchasePartyWiseStandardDateVoucherWise and loadPurchasePartyGroupWiseStandardQuarterly call these helpers through other names for this report
    ' (den21net, DenGlobals, DenConfig, DenFormat, PSERVICE, MainModule, frmFmtGrid).
    Private ReadOnly Property den21net As PurAnalysRepModule
        Get
            ' Returning the instance itself makes a call written as DenGlobals.X or MainModule.X
            ' bind to this class's own member X.
            Return Me
        End Get
    End Property
    Private ReadOnly Property DenGlobals As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property DenConfig As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property DenFormat As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property PSERVICE As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property MainModule As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property frmFmtGrid As PurAnalysRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>The report flags and books-from date of AppGlobals (StockValuationReport.ReportState).</summary>
    Private ReadOnly Property Den1Ledger As StockValuationReport.ReportOptions
        Get
            Return ReportState
        End Get
    End Property
    ''' <summary>The row counter the quarterly item group report steps its progress bar by.</summary>
    Private MasterCount As Long
    ''' <summary>The query runner and the master lookups, as DenGlobals and PurAnalysRepModule.loadPurchasePartyWiseStandardDateVoucherWise reach them.</summary>
    Private ReadOnly Property DenTran As GALRAZO.ExecuteQuery
        Get
            ' This is the same QueryExecutor the report runs its SQL through. MasterData, below,
            ' is what the report uses to turn codes into names and names into codes.
            Return QueryExecutor
        End Get
    End Property
    Private ReadOnly Property MasterService As GALRAZO.MasterService
        Get
            Return MasterData
        End Get
    End Property
    Private ReadOnly Property DatabaseModel As String
        Get
            Return ActiveModel
        End Get
    End Property
    Private Sub ClearLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetHeaderControls(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub General_Report_Format_Settings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateReportSettingEntry(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FormatListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setReportTitleFont(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub setContextMenuStrip(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetListViewColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub loadMasterDataInList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddSpaceInItemName(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddDataToListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Function ToIndianFormat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GroupName(ByVal GroupNames As String, ByVal IsGroup As Boolean) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function

    ' The months of the financial year as the monthly and quarterly reports name them
    ' (StockValuationReport's get_date, get_month and conDate).
    Private Function checkYearCondition(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        ' Each financial-year range name resolves to get_date with the two months exactly as
        ' given, and the month-number names resolve to get_month.
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function checkBooksDateCondition(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function GetDateFilterStr(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function GetDateFilterStr2(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return get_date(FromMonth, ToMonth)
    End Function
    Private Function ConvertMonthNumber(ByVal Month As String) As Integer
        Return get_month(Month)
    End Function
    Private Function ConvertMonthNumber2(ByVal Month As String) As Integer
        Return get_month(Month)
    End Function
    Private Function GetMonthNameDescp(ByVal MonthNo As Integer, ByVal Abbreviate As Boolean) As String
        Return GetMonthName(MonthNo, Abbreviate)
    End Function
    Private Function MonStartEndDate(ByVal MonthNo As Integer) As String
        Return GetMonthName(MonthNo)
    End Function
    Private Function MonthNameToDate(ByVal Month As Object) As Date
        Return conDate(Month)
    End Function
    ''' <summary>A month's name without the apostrophes that would break the SQL it goes into.</summary>
    Private Function RemoveApostFromStr(ByVal Text As String) As String
        Return Replace(Text, "'", "")
    End Function
    ''' <summary>A month's name as the list heads show it: the company keeps no other names for months.</summary>
    Private Function LocalizeMonthName(ByVal Text As String) As String
        Return Text
    End Function
#End Region


    ''' <summary>
    ''' Fills MastList with one row per item, and per v4 value because of the GROUP BY, from tran2
    ''' rows with trantype 1 and vchtype 2 or 10. It keeps per-column totals in Throw_Total_Footer
    ''' for the footer. ReportFilters is read by position: 0-2 select the item, 3-5 the account and
    ''' 6-8 the MC. 9 is the range mode, 10 and 12 are the voucher numbers and 11 and 13 the dates.
    ''' 14 chooses the value and the name column, 15 the unit mode, and 16-18 are the Y switches for
    ''' price/amount, tax and voucher count.
    ''' </summary>
    Public Sub loadPurchaseItemWiseStandardDateVoucherWise(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim TotalRecs As Long
        Dim ValueType As String
        Dim Account As Object
        Dim SqlQuery As String
        Dim Dsr As Recordset
        Dim Colm_Value14 As Object
        Dim Item As ListViewItem, ArrVal() As String
        Dim Fields As Object = 0
        Dim I As Integer
        Dim AllAccountList As String

        ' When the refresh box is ticked and ReportReload is already True, the whole load is
        ' skipped: the two AppGlobals flags are set, the progress bar is hidden and the routine
        ' returns. Every other call marks ReportReload True and rebuilds the list.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process the hidden progress bar before control returns to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Standard - Date/Voucher - Wise"

        ' The account group list is fetched once here because the same string feeds both the
        ' GSTSummary party condition and the tran1 voucher filter further down.
        AllAccountList = ""
        If ReportFilters(3) = "GROUP" Then AllAccountList = gbLedgerGroupList(ReportFilters(4), False)

        ' Both items and columns are cleared because the column set depends on filters 16 to 18
        ' and can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call BlankHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dsr = New Recordset

        ' The column order here fixes the ArrVal and Throw_Total_Footer indexes in the row loop: 0
        ' name, 1 HSN, 2 unit, 3 quantity. After those come price and amount, then tax, then
        ' voucher count, and each optional column takes the next free index only when it is
        ' switched on.
        MastList.Columns.Add("Item Name", 280, HorizontalAlignment.Left)
        MastList.Columns.Add("Hsncode", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)
        MastList.Columns.Add("Qty", 140, HorizontalAlignment.Right)
        If ReportFilters(16) = "Y" Then
            MastList.Columns.Add("Price", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 140, HorizontalAlignment.Right)
        End If
        If ReportFilters(17) = "Y" Then
            ' Only the header text changes with Comp_GSTType; the tax figure in the column is the
            ' same sum in either case.
            If AppGlobals.Comp_GSTType <> "VAT" Then
                MastList.Columns.Add("GST amt", 140, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Vat amt ", 140, HorizontalAlignment.Left)
            End If
        End If

        If ReportFilters(18) = "Y" Then MastList.Columns.Add("No. of Vch", 140, HorizontalAlignment.Right)

        setListViewColWidth(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        addReportListName("PurchaseItemWiseStandardDateVoucherWise", MastList)

        ' Sixteen slots, more than the at most eight columns the switches can produce. The row
        ' loop blanks slots 0 to 12 for each row.
        ReDim ArrVal(15)

        ' The footer totals need to be blank at this point, because each column's total is seeded
        ' with 0 only when its entry is empty.
        Call BlankHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        ' BeginUpdate holds painting until EndUpdate, and both the abort exit inside the loop and
        ' the normal end call EndUpdate.
        MastList.BeginUpdate()

        ' This sets the item header only. The matching item condition is added to the SQL further
        ' down from the same filter values.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Item Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Item Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Item : All Items "
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Item : Selected "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Item Category : " & ReportFilters(2)
        End If

        ' Account holds the tail of an IN condition that the GSTSummary subqueries apply to
        ' PartyCode. Names are quoted by doubling apostrophes, so A'B is written as 'A''B'.
        If ReportFilters(3) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(5)
            Account = " in (select code from master1 where Name ='" & Replace(ReportFilters(5) & "", "'", "''") & "' and mastertype = 2)"
        ElseIf ReportFilters(3) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(4)
            ' For GROUP the list is followed by -1 inside the IN, so an empty group list still
            ' gives the valid IN ( -1 ).
            Account = " in (select code from master1 where mastertype=2 and parentgrp in (" & AllAccountList & " -1 ))"
        ElseIf ReportFilters(3) = "ALL" Then
            Lbl_Header4.Text = "Account : All Accounts "
            Account = " in (select code from master1 where  mastertype = 2)"
        ElseIf ReportFilters(3) = "SELECTED" Then
            Lbl_Header4.Text = "Account : Selected "
            ' For SELECTED the condition is the comma list already held in
            ' AppGlobals.TempSelectedAccount.
            Account = "in (" & AppGlobals.TempSelectedAccount & ")"
        End If


        ' The MC choice sets the header here and the mastercode2 condition later in the query.
        If ReportFilters(6) = "ONE" Then
            Lbl_Header3.Text = "MC Name : " & ReportFilters(8)
        ElseIf ReportFilters(6) = "GROUP" Then
            Lbl_Header3.Text = "MC Group : " & ReportFilters(7)
        ElseIf ReportFilters(6) = "ALL" Then
            Lbl_Header3.Text = "MC : All MCs "
        ElseIf ReportFilters(6) = "SELECTED" Then
            Lbl_Header3.Text = "MC : Selected "
        End If

        ' Dates come from filters 11 and 13. When the company date type equals DateForm they go
        ' through Show_Date; otherwise they print as dd-MM-yyyy, so the 5th of April shows as
        ' 05-04 followed by the year.
        If ReportFilters(9) = "Date-Wise" Then
            If AppGlobals.Comp_CompanyDateType = DateForm Then
                Lbl_Header5.Text = "Date From : " & Show_Date(CDate(ReportFilters(11))) & " To : " & Show_Date(CDate(ReportFilters(13)))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(13)), "dd-MM-yyyy")
            End If
        Else
            If AppGlobals.Comp_CompanyDateType = DateForm Then
                Lbl_Header5.Text = "Vch No. From : " & ReportFilters(10) & " To : " & ReportFilters(12)
            Else
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters(10), "") & " To : " & Format(ReportFilters(12), "")
            End If
        End If
        ' Filter 14 does two jobs. It picks the amount column (v45 for "Item Basic Amount", v151
        ' for any other value), and it also names the master1 column read as the item name.
        If ReportFilters(14) = "Item Basic Amount" Then
            ValueType = "v45"
        Else
            ValueType = "v151"
        End If

        ' Tax from the item's own tran2 rows (the Item values) and tax from GSTSummary (the Vch
        ' values) are read separately and added together only per row.
        Dim ItemIGST As Double
        Dim ItemCGST As Double
        Dim ItemSGST As Double
        Dim VchIGST As Double
        Dim VchCGST As Double
        Dim VchSGST As Double
        Dim ItemTotalGST As Double

        ItemIGST = 0
        ItemCGST = 0
        ItemSGST = 0
        VchIGST = 0
        VchCGST = 0
        VchSGST = 0
        ItemTotalGST = 0

        ' Each result row is one grouped item. amt sums the chosen value column, vchcount counts
        ' the vchcode entries in the group, and igst, cgst and sgst sum v15, v16 and v17 of the
        ' same rows.
        SqlQuery = " SELECT   mastercode1,sum(" & ValueType & ") as amt , count(vchcode) as vchcount  , sum(v15) as igst , sum(v16) as cgst  , sum(v17) as sgst, sum(v45) as itembasicamt,sum(v151) as Cogs,  "
        SqlQuery = SqlQuery & "  (select T5 from master1 as m where m.code=tran2.mastercode1) as hsncode,"
        ' These three subqueries sum GSTSummary tax for the item over the dates in filters 11 and
        ' 13 and the parties in Account, apart from the tran2 rows. They use those dates even when
        ' the report runs by voucher number.
        SqlQuery = SqlQuery & "(select sum(IGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and dated >= " & Save_Date(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & Save_Date(CDate(ReportFilters(13)), 0, False) & " and PartyCode " & Account & "  ) as VIgst,"
        SqlQuery = SqlQuery & "(select sum(CGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and dated >= " & Save_Date(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & Save_Date(CDate(ReportFilters(13)), 0, False) & " and PartyCode " & Account & "  ) as VCgst,"
        SqlQuery = SqlQuery & "(select sum(SGSTAMT)  from  GSTSummary where GSTSummary.Itemcode= tran2.mastercode1 and dated >= " & Save_Date(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & Save_Date(CDate(ReportFilters(13)), 0, False) & " and PartyCode " & Account & "  ) as VSgst"

        ' Unit mode: Main sums v145 and names the unit from the row's own v4. Sub sums v147 and
        ' takes the unit from the item's master1 v8. Any other value sums v146 and takes the unit
        ' from the item's master1 v4.
        If ReportFilters(15) = "Main" Then
            SqlQuery = SqlQuery & " ,sum(v145) as qty , (select m.name from master1 as m where m.code in(tran2.v4))as unit "
        ElseIf ReportFilters(15) = "Sub" Then
            SqlQuery = SqlQuery & " ,sum(v147) as qty , (select name from master1 where code in  (select v8 from master1 where code=tran2.mastercode1))as unit "
        Else
            SqlQuery = SqlQuery & " ,sum(v146) as qty , (select name from master1 where code in  (select v4 from master1 as m1 where m1.code=tran2.mastercode1)) as unit "
        End If
        ' The column name is wrapped in brackets with any ] doubled, so a value containing ] stays
        ' inside the identifier.
        SqlQuery = SqlQuery & " ,(select [" & Replace(ReportFilters(14) & "", "]", "]]") & "] from master1 where code in(tran2.mastercode1)) as itemname  "

        SqlQuery = SqlQuery & " from tran2 where trantype=1  and vchtype in(2,10) "

        ' Date-Wise compares dated inclusively with the two saved dates. Otherwise voucher numbers
        ' are compared as left-trimmed text, so with From 1 and To 5 a voucher 10 is included,
        ' because '10' sorts between '1' and '5'.
        If ReportFilters(9) = "Date-Wise" Then
            SqlQuery = SqlQuery & " and dated >= " & Save_Date(CDate(ReportFilters(11)), 0, False) & "  and dated <= " & Save_Date(CDate(ReportFilters(13)), 0, False) & " "
        Else
            SqlQuery = SqlQuery & " and ltrim(vchno)>='" & Replace(ReportFilters(10) & "", "'", "''") & "'  and  ltrim(vchno) <='" & Replace(ReportFilters(12) & "", "'", "''") & "' "
        End If

        ' ONE matches the item by name or alias. CATEGORY takes the category code from
        ' MasterName2Code and keeps the items listed under it in mastercategory. ALL adds no
        ' condition.
        If ReportFilters(0) = "ONE" Then
            SqlQuery = SqlQuery & " and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "') ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            SqlQuery = SqlQuery & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & gbInventoryGroupList(ReportFilters(1)) & "-1)) "
        ElseIf ReportFilters(0) = "ALL" Then
            SqlQuery = SqlQuery & ""
        ElseIf ReportFilters(0) = "SELECTED" Then
            SqlQuery = SqlQuery & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category code is spliced into the SQL unquoted, as MasterName2Code returns it.
            SqlQuery = SqlQuery & " and mastercode1 in (select mastercode from mastercategory where  catecode = " & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & ")"
        End If


        ' "ALL" adds no account condition. Only "ONE" also limits the tran1 vouchers to vchtypes 2 and 10.
        If ReportFilters(3) = "ONE" Then
            SqlQuery = SqlQuery & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and  (name='" & Replace(ReportFilters(5) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(5) & "", "'", "''") & "')) and vchtype in(2,10)  )  "

        ElseIf ReportFilters(3) = "GROUP" Then
            ' For GROUP and SELECTED, the tran2 rows are still held to vchtype 2 and 10 by the
            ' base WHERE clause.
            SqlQuery = SqlQuery & " and  vchcode in (select vchcode  from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AllAccountList & " -1 ) )) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            SqlQuery = SqlQuery & " and  vchcode in (select vchcode  from tran1 where v1 in (" & AppGlobals.TempSelectedAccount & ")) "
        End If
        ' MC conditions apply to tran2's mastercode2 and use the same ONE, GROUP, ALL and SELECTED
        ' modes as the item filter.
        If ReportFilters(6) = "ONE" Then
            SqlQuery = SqlQuery & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(ReportFilters(8) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(8) & "", "'", "''") & "') ) "
        ElseIf ReportFilters(6) = "GROUP" Then
            SqlQuery = SqlQuery & "  and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & gbMiscGroupList(ReportFilters(7)) & "-1)) "
        ElseIf ReportFilters(6) = "ALL" Then
            SqlQuery = SqlQuery & ""
        ElseIf ReportFilters(6) = "SELECTED" Then
            SqlQuery = SqlQuery & "  and mastercode2 in (" & AppGlobals.TempSelectedMC & ") "
        End If
        ' Grouping by v4 as well as by item lets the Main unit subquery read tran2.v4. An item
        ' entered with two different v4 values therefore comes out as two rows.
        SqlQuery = SqlQuery & " group by mastercode1,v4 "
        SqlQuery = SqlQuery & "  "
        SqlQuery = SqlQuery & "  "
        SqlQuery = SqlQuery & "  "

        Dim IgstAmt As Double
        Dim CgstAmt As Double

        ' The progress bar below divides by this recordset's RecordCount on every row.
        Dsr = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)

        Dim SGT As String
        Dim VIT As String
        IgstAmt = 0
        CgstAmt = 0
        SGT = ""
        VIT = ""
        ' TotalRecs starts at 1, so the first row already shows progress. With 4 rows the bar
        ' reads 25, 50, 75 and 100.
        TotalRecs = 1
        While Dsr.EOF = False
            ' reportAbort is checked before each row. When it is True, the list is released for
            ' painting and the routine returns with the rows added so far.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            PrgressBar.Value = (TotalRecs / Dsr.RecordCount) * 100
            TotalRecs = TotalRecs + 1

            ' Slots are blanked for every row so that no value from the previous item is left in a
            ' column this row does not fill.
            ArrVal(0) = ""
            ArrVal(1) = ""
            ArrVal(2) = ""
            ArrVal(3) = ""
            ArrVal(4) = ""
            ArrVal(5) = ""
            ArrVal(6) = ""
            ArrVal(7) = ""
            ArrVal(8) = ""
            ArrVal(9) = ""
            ArrVal(10) = ""
            ArrVal(11) = ""
            ArrVal(12) = ""
            SGT = ""
            ItemTotalGST = 0
            ItemIGST = 0
            ItemCGST = 0
            ItemSGST = 0
            VchIGST = 0
            VchCGST = 0
            VchSGST = 0
            SGT = ""

            IgstAmt = 0
            CgstAmt = 0


            Fields = 0

            ' A null HSN code becomes empty text in the HSN column.
            If IsDBNull(Dsr.Fields("Hsncode").Value) = False Then
                SGT = Dsr.Fields("Hsncode").Value
            End If
            ArrVal(Fields) = Dsr.Fields("itemname").Value

            Fields = Fields + 1
            ArrVal(Fields) = SGT



            Fields = Fields + 1
            ArrVal(Fields) = Dsr.Fields("unit").Value

            Fields = Fields + 1
            ' Fields is the running column index. Each column writes ArrVal(Fields), adds to
            ' Throw_Total_Footer(Fields) and then steps Fields by one.
            ArrVal(Fields) = gbFormatValue(Dsr.Fields("qty").Value, 2)
            ' A blank total is seeded with 0 so that CDbl has a number to read. The new total is
            ' stored back as text at 2 decimals.
            If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then Throw_Total_Footer((Fields)) = 0

            Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + (Dsr.Fields("qty").Value), 2)

            Fields = Fields + 1

            ' Price is amt divided by qty, so amt 1000 and qty 8 give 125.00. A zero quantity
            ' shows 0.00 instead of dividing. The price footer adds up the per-row prices.
            If ReportFilters(16) = "Y" Then
                If Dsr.Fields("qty").Value <> 0 Then
                    Colm_Value14 = (Dsr.Fields("amt").Value / Dsr.Fields("qty").Value)
                    ArrVal(Fields) = gbFormatValue(Colm_Value14, 2)
                    If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then
                        Throw_Total_Footer(Fields) = 0
                    End If
                    Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + Colm_Value14, 2)
                    Fields = Fields + 1
                Else
                    Colm_Value14 = 0
                    ArrVal(Fields) = gbFormatValue(Colm_Value14, 2)
                    If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then
                        Throw_Total_Footer(Fields) = 0
                    End If
                    Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + Colm_Value14, 2)
                    Fields = Fields + 1
                End If
                ' Amount is amt itself, the v45 or v151 sum chosen by filter 14.
                ArrVal(Fields) = gbFormatValue(Dsr.Fields("amt").Value, 2)
                If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then Throw_Total_Footer((Fields)) = 0

                Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + Dsr.Fields("amt").Value, 2)
                Fields = Fields + 1

            End If


            ' The tax parts are reset for each row so that a null part counts as 0 and not as the
            ' previous row's value.
            If ReportFilters(17) = "Y" Then
                ItemTotalGST = 0
                ItemIGST = 0
                ItemCGST = 0
                ItemSGST = 0
                VchIGST = 0
                VchCGST = 0
                VchSGST = 0

                If IsDBNull(Dsr.Fields("igst").Value) = False Then
                    ItemIGST = Dsr.Fields("igst").Value
                End If

                If IsDBNull(Dsr.Fields("cgst").Value) = False Then
                    ItemCGST = Dsr.Fields("cgst").Value
                End If

                If IsDBNull(Dsr.Fields("sgst").Value) = False Then
                    ItemSGST = Dsr.Fields("sgst").Value
                End If

                If IsDBNull(Dsr.Fields("VIgst").Value) = False Then
                    VchIGST = Dsr.Fields("VIgst").Value
                End If


                If IsDBNull(Dsr.Fields("VCgst").Value) = False Then
                    VchCGST = Dsr.Fields("VCgst").Value
                End If
                If IsDBNull(Dsr.Fields("VSgst").Value) = False Then
                    VchSGST = Dsr.Fields("VSgst").Value
                End If
                ' The tax total is the three item-row sums plus the three GSTSummary sums.
                ItemTotalGST = ItemIGST + ItemCGST + ItemSGST + VchIGST + VchCGST + VchSGST

                ' A negative total is shown, and added to the footer, as its positive value, so
                ' -36 shows as 36.00.
                If ItemTotalGST < 0 Then
                    ArrVal(Fields) = gbFormatValue(ItemTotalGST * -1, 2)
                    If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then Throw_Total_Footer((Fields)) = 0

                    Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + (ItemTotalGST * -1), 2)
                    Fields = Fields + 1
                Else
                    ArrVal(Fields) = gbFormatValue(ItemTotalGST, 2)
                    If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then Throw_Total_Footer((Fields)) = 0

                    Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + ItemTotalGST, 2)
                    Fields = Fields + 1
                End If
            End If

            If ReportFilters(18) = "Y" Then
                ' The voucher count goes through the amount formatter with 2 decimals, like the
                ' money columns.
                ArrVal(Fields) = gbFormatValue(Dsr.Fields("vchcount").Value, 2)
                If Len(Trim(Throw_Total_Footer(Fields))) = 0 Then Throw_Total_Footer((Fields)) = 0

                Throw_Total_Footer(Fields) = gbFormatValue(CDbl(Throw_Total_Footer(Fields)) + (Dsr.Fields("vchcount").Value), 2)
                Fields = Fields + 1
            End If


            ' PostListViewValueArrange is called with the finished row array before the
            ' ListViewItem is built from it.
            PostListViewValueArrange(MastList, ArrVal, 0, 1, 1, 1, Dsr.Fields("mastercode1").Value)


            Item = New ListViewItem(ArrVal)
            ' The tag starts with a fixed marker and the item's name looked up from its code. It
            ' then appends filters from index 3 up to the second-to-last, each ended by ';', so
            ' with 20 filters that is indexes 3 to 18.
            Item.Tag = "DateVchItemTransPurc" & ";" & MasterData.MasterCode2Name(Dsr.Fields("mastercode1").Value) & ";"
            For I = 3 To ReportFilters.Count - 2
                Item.Tag = Item.Tag & ReportFilters(I) & ";"
            Next
            MastList.Items.Add(Item)

            Dsr.MoveNext()
        End While

        ' This is reached once the recordset is exhausted. With no rows, the list keeps its
        ' columns, stays empty and the footer totals stay blank.
        MastList.EndUpdate()

        ' The load ends with the same flags and hidden progress bar as the early exit, and
        ' DoEvents lets the form repaint before returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
