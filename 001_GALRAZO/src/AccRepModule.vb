' Maps the many step names the account reports use onto a few shared helpers, so each report keeps
' its own wording while labels, list views, totals, group and series code lists, voucher types and
' dates are each handled in one place. Two methods in the class do real work. AccountBalances
' queries Master1 and Tran2 through AccountingVoucherUDT.RunParamQuery and returns one
' semicolon-joined balance string, which three ledger-balance names expose. FyMonthStart places a
' month inside the open financial year, and most of the month, date-literal and date-filter
' helpers are built on it. The StockValuationReport part adds public forwarders of the same kind,
' a progress-counter alias and the financial-year start text that Books_From_Date and its aliases
' return.
Imports System.Threading.Thread
Imports System.Data.SqlClient
Partial Public Class AccRepModule
    Dim _voucherSeriesConfig As ConfigurationInfo.udtVoucherSeriesConfig

#Region "Report helpers"
    ' What the account reports call around their rows. The files name each step in their own way;
    ' each name below hands on to the one helper that does the step (AppGlobals, SqlFormatter,
    ' NumberToWords), or to the month and balance helpers here.

    ' The company date type that shows Nepali dates, under the names the reports compare with.
    Private Const UNIVERSAL_DATE As String = DateFormatTag
    ''' <summary>
    ''' All seven constants hold the same DateFormatTag value, so a report comparing the company
    ''' date type against any one of them makes the same test; DateFormatTag must itself be a
    ''' constant for these declarations to compile.
    ''' </summary>
    Private Const CmpDateTypeEngSh As String = DateFormatTag
    Private Const DatePeriod_Financial As String = DateFormatTag
    Private Const DateTypes As String = DateFormatTag
    Private Const Indian As String = DateFormatTag
    Private Const IndianDateType As String = DateFormatTag
    Private Const BritishDateType As String = DateFormatTag

    ''' <summary>The currency decimal places the consolidated summaries round to.</summary>
    Private ReadOnly Property Comp_CurrencyDecimalplace As Integer
        Get
            ' Read afresh on every access, so a change to the default settings takes effect in the
            ' next summary built.
            Return AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        End Get
    End Property

    ''' <summary>
    ''' Every sub from here to SetFooterHead passes its whole argument array unchanged to
    ''' ClearReportLabels; only the name differs, so changing what one of them does changes it for
    ''' all of them.
    ''' </summary>
    Private Sub Generate_Report_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Throw_Total_Footer_Empty_String(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ResetReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub BankBookPrintingReseting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub set_TtlHdngFtrSalesman(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub AssignRH(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearlabelsformultiple(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHeaderFooterNULL(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearExecptMainGroupFilters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Clear_Total_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Del_Header_ByLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillemptyrecord(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitializeReportingHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub DisplayHeaderFooterLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub call_Condensed_Columns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitilizeHeadersLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReSetHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportSetLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub CommonFunc4ReportFooterSetText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub PrintCmpHeadingAtTop2(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetFooterHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    ''' <summary>
    ''' SetListGrid through CommonFunc4ReportCreateListViewColumns all pass the list view alone to
    ''' ApplyListViewStyle, so they give identical styling whatever name a report calls.
    ''' </summary>
    Private Sub SetListGrid(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub makeDisplayGrid(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub Alter_List_ColourProcess(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub clsMaxWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub CheckScrollBar(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub HideExcessLines(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub SetColumnVisibilityExtraFld(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub listviewcolumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub CommonFunc4ReportCreateListViewColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ''' <summary>
    ''' Each name from here to PrepareReportFormateStyle hands the report name and list view to
    ''' LoadColumnWidths; the report name is the only thing that can make two calls behave
    ''' differently.
    ''' </summary>
    Private Sub MASTER_ListView_ColumnHeader_Generate(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub InsertHeading2ListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GrapReportFront(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MatchListtoTable(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListviewColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AssignColumnHeaderSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ColumnAccesRights(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadUserColSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub registrySave(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MoveListviewLocations(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TabularIn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Do_Log_tbl(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LedgerRegisterColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub funpfLoadLevelcnt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FillListViewHeaders(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetListViewUserColumnsSize(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SheetDesigning(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub HideColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CreateColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UserDefinedColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub RecordTitle(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetFormatCaptionExtra(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CommonFunc4ReportMinimizePreviousQuery(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewColHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LedColCollectionObject(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetMasterHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub PrepareReportFormateStyle(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    ''' <summary>
    ''' These eight names all fill the list through FillListValues; MastList and Cells are the only
    ''' arguments that reach it.
    ''' </summary>
    Private Sub MastList_AddRows(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub Add_To_ListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub MastList_Click(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemToMastListview(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub addLinestoGrid2(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FillListViewData(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub GenerateReportDataLoading4DateFilteredReports(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub OurAdd(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    ''' <summary>
    ''' Each of these names returns whatever ShowListTotal returns for the list and the Totals array
    ''' it is given.
    ''' </summary>
    Private Function ListviewTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function AddTotalColumn(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Total_Lable_footer_Sum1(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Del_Header_Footer(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function UpdateTotaAtFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function Display_Grid_Footer(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function loadtotalfooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function UserDefinedFooterColumn(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function FillFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CommonFunc4ReportCalculateFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function CaclListViewTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ''' <summary>
    ''' The four names taking a numeric GroupCode use the numeric overload of GetSubGroupCodes; the
    ''' names that follow, taking a name and IsGroup, use the string overload.
    ''' </summary>
    Private Function Full_Group(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function Partial_grpid(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function GetAcPrp(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function SecondLine(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Private Function Full_GroupByName(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetAllIngroups(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function CheckGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetGRPCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function setStringCOm(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function ReplaceSpace(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function pcChildGr(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function ConvertCategoryToSelectedMaster(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function MultiSelectedAccountGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' Unlike the names just above it, this one goes to GetGroupMemberCodes rather than
    ''' GetSubGroupCodes, so its result can differ from theirs for the same arguments.
    ''' </summary>
    Private Function replaceQuote(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function

    ''' <summary>
    ''' All five names give the series codes that GetBranchSeriesCodes returns for the branch name
    ''' and IsGroup flag.
    ''' </summary>
    Private Function GetSeriesCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function BracQuo(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function ProprareGroupName(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function ReportCode2List(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Private Function SingleQuote(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function

    ''' <summary>
    ''' The four names here return GetVoucherTypeCode's integer for a voucher type name unchanged.
    ''' </summary>
    Private Function ConvertVouchertypeForSQL(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    Private Function DecideVchType(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    Private Function G_VchType(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    Private Function VoucherTypeCode(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function

    ''' <summary>
    ''' The balances of account Code, or with IsGroup of every account in group Code and the groups
    ''' under it, as "closing;opening;credit;debit". The opening is the accounts' opening balance
    ''' (master1 v12, when WithOpening) plus their postings dated before FromDate; credit and debit
    ''' are the postings from FromDate to ToDate, the debit as a positive amount; the closing is
    ''' opening plus credit less debit. Balances keep the stored sign: credit above zero.
    ''' </summary>
    Private Function AccountBalances(ByVal Code As Long, ByVal ToDate As Date, ByVal WithOpening As Boolean, ByVal FromDate As Date, ByVal IsGroup As Boolean) As String
        ' A single account starts as "Code," so the same "-1)" suffix added to each query below
        ' closes its IN list, just as it closes the comma-terminated group list.
        Dim Accounts As String = Code & ","
        Dim Opening, Credit, Debit As Double
        Dim rs As ADODB.Recordset
        ' For a group the starting list is discarded and rebuilt only from the accounts the query
        ' finds.
        If IsGroup Then
            Accounts = ""
            ' Only Master1 rows with MasterType 2 are collected. Their parent group must be one of
            ' the codes GetSubGroupCodes gives for Code, which the query text expects to be empty
            ' or comma-terminated so that "-1)" completes the list.
            rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 2 AND ParentGrp IN (" & GetSubGroupCodes(Code) & "-1)", New Object() {})
            ' Each found code is appended with a trailing comma. A group with no matching accounts
            ' leaves Accounts empty, and every later IN list then reads just (-1) and never an
            ' empty list.
            Do Until rs.EOF
                Accounts = Accounts & rs.Fields("Code").Value & ","
                rs.MoveNext()
            Loop
        End If
        If WithOpening Then
            rs = AccountingVoucherUDT.RunParamQuery("SELECT SUM(V12) FROM Master1 WHERE Code IN (" & Accounts & "-1)", New Object() {})
            ' SUM over no matching rows yields NULL, so Opening stays 0 when no account in the
            ' list has an opening value.
            If Not IsDBNull(rs.Fields(0).Value) Then Opening = rs.Fields(0).Value
        End If
        ' The placeholders are positional: FromDate fills the first three and ToDate the last, so
        ' the array order must follow the ? order in the text. The WHERE clause limits all three
        ' sums to postings dated on or before ToDate, so later postings count nowhere, not even in
        ' the opening. Only rows with TranType 0 whose VchType is outside the listed codes take
        ' part.
        rs = AccountingVoucherUDT.RunParamQuery("SELECT SUM(IIF(Dated < ?, V8, 0)), SUM(IIF(Dated >= ? AND V8 > 0, V8, 0)), SUM(IIF(Dated >= ? AND V8 < 0, V8, 0)) FROM Tran2 " &
                                               "WHERE TranType = 0 AND VchType NOT IN (12,13,26,27,30,31,32,36) AND Dated <= ? AND MasterCode1 IN (" & Accounts & "-1)", New Object() {FromDate, FromDate, FromDate, ToDate})
        ' Everything posted before FromDate, of either sign, is added to the master opening value;
        ' a NULL sum adds nothing.
        If Not IsDBNull(rs.Fields(0).Value) Then Opening = Opening + rs.Fields(0).Value
        ' Positive postings from FromDate to ToDate are the credit.
        If Not IsDBNull(rs.Fields(1).Value) Then Credit = rs.Fields(1).Value
        ' The third sum holds only negative postings, so negating it turns the debit into a
        ' positive amount, and a NULL sum leaves Debit at 0.
        If Not IsDBNull(rs.Fields(2).Value) Then Debit = -rs.Fields(2).Value
        ' Example: opening value 1000, +500 posted before FromDate, +300 and -200 inside the
        ' range. Opening is 1500, Credit 300 and Debit 200, so the method returns
        ' "1600;1500;300;200". The parts are joined with &, so they take the current culture's
        ' default number text with no rounding.
        Return (Opening + Credit - Debit) & ";" & Opening & ";" & Credit & ";" & Debit
    End Function
    Private Function GetOpeningAndPrintAmount(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        ' This name and CalculateAccountLedgerBalance ask for a single account's balances;
        ' CalculateGroupLedgerBalance below asks for the group version. None of the three passes
        ' ParentGrp on.
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, False)
    End Function
    Private Function CalculateAccountLedgerBalance(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, False)
    End Function
    Private Function CalculateGroupLedgerBalance(ByVal Code As Long, ByVal ToDate As Date, ByVal ParentGrp As Long, ByVal WithOpening As Boolean, ByVal FromDate As Date) As String
        Return AccountBalances(Code, ToDate, WithOpening, FromDate, True)
    End Function

    ''' <summary>
    ''' The first day of a month of the financial year the company is open in (Comp_FYBegin_Roman,
    ''' or the books-from date when that is unset). Month is a month's name ("April", "Apr"), its
    ''' number, or a date, whose own month and year are taken. A month before the year's first
    ''' month falls in the next calendar year.
    ''' </summary>
    Private Function FyMonthStart(ByVal Month As Object) As Date
        ' An unset date compares equal to Nothing, so the books-from date is used whenever no
        ' financial-year start has been set.
        Dim YearStart As Date = AppGlobals.Comp_FYBegin_Roman
        If YearStart = Nothing Then YearStart = AppGlobals.Comp_BooksFrom_Roman
        ' A Date argument is answered from its own month and year without looking at the financial
        ' year at all.
        If TypeOf Month Is Date Then Return DateSerial(Year(Month), Microsoft.VisualBasic.Month(Month), 1)
        Dim MonthNo As Integer = GetMonthNo(CStr(Month))
        ' A month number in text or numeric form is taken as is when GetMonthNo gives 0 for it.
        If MonthNo = 0 And IsNumeric(Month) Then MonthNo = CInt(Month)
        ' Anything that is neither a month name nor a number is converted with CDate and handled
        ' by the Date branch above. Text CDate cannot read raises a conversion error here.
        If MonthNo = 0 Then Return FyMonthStart(CDate(Month))
        ' Example with the year starting 1-Apr-2023: "Jan" gives 1, which is below 4, so the
        ' result is 1-Jan-2024. "April" gives 4, which is not below 4, so the result is
        ' 1-Apr-2023.
        If MonthNo < Microsoft.VisualBasic.Month(YearStart) Then Return DateSerial(Year(YearStart) + 1, MonthNo, 1)
        ' DateSerial rolls a month over 12 into the next year: 13 gives DateSerial(2023, 13, 1),
        ' which is 1-Jan-2024.
        Return DateSerial(Year(YearStart), MonthNo, 1)
    End Function
    ''' <summary>The month number of Month (a name, number or date).</summary>
    Private Function DateMonth(ByVal Month As Object) As Integer
        ' The number comes back from the computed date rather than straight from the input, so an
        ' input of 13 yields 1 (January) in the example above.
        Return Microsoft.VisualBasic.Month(FyMonthStart(Month))
    End Function
    Private Function Val_Month(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    Private Function Val_date_month(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    Private Function Nep_Month_No(ByVal Month As Object) As Integer
        Return DateMonth(Month)
    End Function
    ''' <summary>The name of month MonthNo, as the monthly summaries list their months by.</summary>
    Private Function Full_date_month(ByVal MonthNo As Integer, Optional ByVal Abbreviate As Boolean = False) As String
        ' Both name functions pass through to GetMonthName; Full_Month always asks for the
        ' default, unabbreviated form.
        Return GetMonthName(MonthNo, Abbreviate)
    End Function
    Private Function Full_Month(ByVal MonthNo As Integer) As String
        Return GetMonthName(MonthNo)
    End Function
    ''' <summary>The first day of Month in the financial year, a date.</summary>
    Private Function MonthName1(ByVal Month As Object, Optional ByVal Abbreviate As Boolean = False) As Date
        ' Returns a Date rather than a name; these three names all give FyMonthStart's date
        ' unchanged.
        Return FyMonthStart(Month)
    End Function
    Private Function Fn_Pass_From_Date(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    Private Function FromRomanNepDate(ByVal Month As Object) As Date
        Return FyMonthStart(Month)
    End Function
    ''' <summary>That first day as dd-MMM-yyyy text, and the first day of the month after it.</summary>
    Private Function Begining_Date(ByVal Month As Object) As String
        ' The MMM part uses the current culture's month abbreviation.
        Return Format(FyMonthStart(Month), "dd-MMM-yyyy")
    End Function
    Private Function Fn_From_Date(ByVal Month As Object) As String
        Return Begining_Date(Month)
    End Function
    Private Function Ending_Date(ByVal Month As Object) As String
        ' Example with the year starting 1-Apr-2023: "Mar" gives 1-Mar-2024, so the text returned
        ' is 01-Apr-2024.
        Return Format(FyMonthStart(Month).AddMonths(1), "dd-MMM-yyyy")
    End Function
    ''' <summary>
    ''' A month's first day, and the first day of the month after it, as SQL date literals: the
    ''' bounds of "dated >= start and dated &lt; end" over the month. A date read back from the
    ''' literal (CDate) is that day.
    ''' </summary>
    Private Function Date2String(ByVal Month As Object) As String
        ' The month overload always formats with style 0 and no time part; the overload below lets
        ' the caller choose both.
        Return FormatDateLiteral(FyMonthStart(Month), 0, False)
    End Function
    Private Function Date2String(ByVal Value As Date, ByVal Style As Integer, ByVal IncludeTime As Boolean) As String
        Return FormatDateLiteral(Value, Style, IncludeTime)
    End Function
    Private Function Full_Date(ByVal Month As Object) As String
        Return Date2String(Month)
    End Function
    Private Function DateTo2String(ByVal Month As Object) As String
        ' The upper bound is the next month's first day, so a filter using "<" covers the whole
        ' last month, including its last day, however many days it has.
        Return FormatDateLiteral(FyMonthStart(Month).AddMonths(1), 0, False)
    End Function
    Private Function Full_EndDate(ByVal Month As Object) As String
        Return DateTo2String(Month)
    End Function
    ''' <summary>The SQL condition on dated for the months FromMonth to ToMonth, both whole.</summary>
    Private Function Full_DateFilter(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        ' Example with the year starting 1-Apr-2023: "Dec" to "Feb" gives dated >= 1-Dec-2023 and
        ' dated < 1-Mar-2024. A ToMonth earlier in the financial year than FromMonth gives bounds
        ' that no date can meet.
        Return "dated >= " & Date2String(FromMonth) & " and dated < " & DateTo2String(ToMonth)
    End Function
    Private Function convSelectLedgerFilters2Filter_parameters(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return Full_DateFilter(FromMonth, ToMonth)
    End Function
    Private Function Fn_date_one_to_one(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        Return Full_DateFilter(FromMonth, ToMonth)
    End Function
    ''' <summary>
    ''' The day before a month's first day, the first day of the month after it, and the month's
    ''' last day: the month-wise group summary steps these a day on or back to its bounds.
    ''' </summary>
    Private Function AccInt_Format(ByVal Month As Object) As Date
        ' Example: "Apr" with the year starting 1-Apr-2023 gives 31-Mar-2023.
        Return FyMonthStart(Month).AddDays(-1)
    End Function
    Private Function AccInd_Format(ByVal Month As Object) As Date
        Return AccInt_Format(Month)
    End Function
    Private Function ReportStringtoDateFormat(ByVal Month As Object) As Date
        ' This bound is exclusive, the same day DateTo2String writes as a literal.
        Return FyMonthStart(Month).AddMonths(1)
    End Function
    Private Function ReportIndStringtoDateFormat(ByVal Month As Object) As Date
        ' Stepping one day back from the next month's start gives the right last day for any month
        ' length: "Feb" in a year starting 1-Apr-2023 gives 29-Feb-2024.
        Return FyMonthStart(Month).AddMonths(1).AddDays(-1)
    End Function
    Private Function CalenderStringToDate(ByVal Value As Date) As Date
        ' Gives the date back unchanged, so callers receive exactly what they pass.
        Return Value
    End Function

    Private Function Books_From_Date() As String
        ' Formats the financial-year start through ReportFromDateText, not Comp_BooksFrom_Roman.
        ' getPrevFinYearEndDate, Fn_Date_DisplayFormat and OptDateFormat all return this same
        ' text.
        Return ReportFromDateText()
    End Function
    Private Function getPrevFinYearEndDate() As String
        Return Books_From_Date()
    End Function
    Private Function Fn_Date_DisplayFormat() As String
        Return Books_From_Date()
    End Function
    Private ReadOnly Property OptDateFormat As String
        Get
            Return Books_From_Date()
        End Get
    End Property
    ''' <summary>The books-from date as the reports show a date.</summary>
    Private Function DateForm() As String
        ' The only helper here that reads Comp_BooksFrom_Roman directly, showing it in the company
        ' date style through FormatCompanyDate.
        Return FormatCompanyDate(AppGlobals.Comp_BooksFrom_Roman)
    End Function
#End Region
End Class

''' <summary>
''' The names the account reports reach through StockValuationReport (StockValuationReport.ResetHeaderFooter,
''' .Get_Date_AD...). Each hands on to the one helper that does the step: AppGlobals' ClearReportLabels,
''' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetSubGroupCodes,
''' GetGroupMemberCodes, GetBranchSeriesCodes and GetVoucherTypeCode, SqlFormatter.FormatCompanyDate or
''' NumberToWords' FormatAmount and FormatBalanceDrCr.
''' </summary>
Partial Module StockValuationReport
    ''' <summary>
    ''' Each sub from here to SetReportCaption passes its arguments unchanged to ClearReportLabels,
    ''' the same helper the class's header and footer names use.
    ''' </summary>
    Public Sub ResetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub AccReportHd(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub frx(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub PrepareHeadersFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub clearTotalFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub UpdateReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub SetReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub HeadingFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub SetReportCaption(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' These three names apply the same ApplyListViewStyle as the class's list-styling names.
    ''' </summary>
    Public Sub FitToPageWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ListViewBackcolorWhite(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ReportGridColorDimensions(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Each name from here to Add_Fields_Of_ListTag loads the saved column widths for ReportName
    ''' through LoadColumnWidths.
    ''' </summary>
    Public Sub Set_ListWidth_HideColums(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetSavedHandlers(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListCols(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub setListViewDesign(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetReportColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub MastersColumnWidthFromXML(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillListHeaderWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub vchrpt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetListViewProperty(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FitListHeading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub InitialiseReportLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub fillcolumnwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub Add_Fields_Of_ListTag(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Both names fill the list through FillListValues, as the class's row-adding names do.
    ''' </summary>
    Public Sub LoadMastListItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AccRepInsertType(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' These four names return ShowListTotal's result for the list and totals array given.
    ''' </summary>
    Public Function ReCalculateFooterValuesM(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function CalculateAccountTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AccountReportThrowMatrix(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function Place_ListView_ColumnTotal_With_HeadingName(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' Uses the numeric GetSubGroupCodes overload, the same one Full_Group uses.
    ''' </summary>
    Public Function GetGroupPKString(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    ''' <summary>
    ''' These three names use the string GetSubGroupCodes overload; the two after them use
    ''' GetGroupMemberCodes instead, which can give a different list for the same name.
    ''' </summary>
    Public Function MasterCode2Name_COMMA(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GetMasterGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GetGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GetMastersUnderMasterGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    Public Function GetAcGrpOrHdGrpCodeStr(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetGroupMemberCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' Both names give GetBranchSeriesCodes' result for the branch and flag.
    ''' </summary>
    Public Function SepCommaString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function ReturnSeriesName(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ''' <summary>
    ''' Both names return GetVoucherTypeCode's integer unchanged.
    ''' </summary>
    Public Function getQueryConversionForVchType(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    Public Function vchTypes(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    ''' <summary>The row counter a report steps its progress bar by, under another name.</summary>
    Public Property to1 As Long
        Get
            ' Reading to1 reads ProgressCounter itself, so it always matches what other code has
            ' stepped the counter to.
            Return ProgressCounter
        End Get
        Set(ByVal Value As Long)
            ' Setting to1 writes straight through to ProgressCounter, so a reset here resets the
            ' counter every other user of it sees.
            ProgressCounter = Value
        End Set
    End Property
    ''' <summary>
    ''' The first day of the financial year the company is open in, as dd-MM-yyyy: a report counts
    ''' the accounts' opening balances (master1 v12) only when the books start on it.
    ''' </summary>
    Public Function ReportFromDateText() As String
        ' Unlike FyMonthStart, this does not fall back to the books-from date: an unset
        ' financial-year start formats as 01-01-0001.
        Return Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy")
    End Function
    Public Function GetReportDateText() As String
        Return ReportFromDateText()
    End Function
    ''' <summary>
    ''' All eight date names from here to getDateForDisplay give FormatCompanyDate's text for the
    ''' same date, so they always agree.
    ''' </summary>
    Public Function Get_Date_AD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Chng_Date_Form(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertCEDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2BillDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetEntryDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToFromDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Show_Formatted_Date_Common(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getDateForDisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getStringFromNumber(ByVal amount As Double, ByVal decimals As Double) As String
        ' The decimal count is passed on as a Double, as received, to FormatAmount.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function Regen_Currency(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        ' Both names pass the amount and the caption label to FormatBalanceDrCr and return its
        ' text.
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function FormatDrCrBalance(ByVal amount As Double, ByVal Caption As System.Windows.Forms.Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
End Module
