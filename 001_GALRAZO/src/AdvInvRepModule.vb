' Builds the pending recurring or subscription billing report into a ListView. It also holds a set
' of private aliases that the report routines of this class call for labels, column layout, row
' filling, totals, number and date formatting and group lookups. Each alias only forwards to one
' shared helper, so changing a helper changes every report that uses any of its names.
' ReportOfSaleView_f reads its party, item, date and mode choices from ReportFilters and queries
' VchItemRef for Method 1 references in the date range. It adds one row per reference, then blue
' rows for that reference's Method 2 entries. Column totals build up in Throw_Total_Footer, and
' AppGlobals.reportAbort is polled on each row so a run can stop early.
Partial Public Class AdvInvRepModule
#Region "Report helpers"
    ' What the gate pass, packing, indent, quality check and job work reports call around their
    ' rows. The files name each step in their own way; each name below hands on to the one helper
    ' that does the step (AppGlobals, SqlFormatter, NumberToWords, StockValuationReport).

    ' The company date type that shows Nepali dates, under the names the reports compare with.
    Private Const BSDate As String = CompanyDateTypeAD
    ''' <summary>
    ''' BSDate above and every constant in this run hold CompanyDateTypeAD, so a report that
    ''' compares the company date type against any one of these names makes exactly the same test.
    ''' </summary>
    Private Const ADEY As String = CompanyDateTypeAD
    Private Const COMPDATE_ENGLISH As String = CompanyDateTypeAD
    Private Const CalMonth As String = CompanyDateTypeAD
    Private Const CmbValApp As String = CompanyDateTypeAD
    Private Const CompanyDateTypeCP As String = CompanyDateTypeAD
    Private Const CompanyDateTypeLong As String = CompanyDateTypeAD
    Private Const G_EngCData As String = CompanyDateTypeAD
    Private Const SeasonDate As String = CompanyDateTypeAD

    ''' <summary>The style StrWrap hands to FormatDateLiteral: 0, a date literal.</summary>
    Private Enum enumObjectType
        DtType = 0
    End Enum

    ''' <summary>
    ''' The parameter configuration (captions P1 to P12, SrNo of them in use) of the item group the
    ''' indent statement for production orders is run on, read before its columns are built.
    ''' </summary>
    Private udtPcfg As ConfigurationInfo.udtInvParameterSetting

    ' The company settings the reports read under other names.
    Private ReadOnly Property ClientMasterTable As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            ' The getter runs on every access, so a report sees DefaultInfoSettings as it stands
            ' at that moment; ClientMasterTable and Curr_Settings are two names for the same
            ' value.
            Return DefaultInfoSettings
        End Get
    End Property
    Private ReadOnly Property Curr_Settings As ConfigurationInfo.udtDefaultInfoConfiguration
        Get
            Return DefaultInfoSettings
        End Get
    End Property
    ''' <summary>
    ''' Read on each access like the two above; VouchersCalc and gCompanyInfo both return the
    ''' current InventorySettings.
    ''' </summary>
    Private ReadOnly Property VouchersCalc As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property
    Private ReadOnly Property gCompanyInfo As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return InventorySettings
        End Get
    End Property

    ' The master lookups, master and parameter loaders and queries under the reports' names.
    Private ReadOnly MastFunctions As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' These ReadOnly fields are set once, when the instance is created, from the AppGlobals member
    ''' named on each line; the names within a group refer to the same object.
    ''' </summary>
    Private ReadOnly MasterFunctions As MasterService = AppGlobals.MasterData
    Private ReadOnly gfOpenRecordSet As MasterService = AppGlobals.MasterData
    Private ReadOnly oMs1 As MasterService = AppGlobals.MasterData
    Private ReadOnly ItemGroupConfigSrv As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ItemGroupSrv As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly enttmaster As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly itemGrpConfig As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ParameterConfigSrv As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly ParameterSrv As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly SqlQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly ExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gRunSQLQuery As ExecuteQuery = AppGlobals.QueryExecutor

    ''' <summary>
    ''' Every heading and footer name here passes all its arguments, labels and arrays alike, to
    ''' ClearReportLabels, so callers may pass any number of them in any order that helper accepts.
    ''' </summary>
    Private Sub AssignHeadingFooterLabel(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FillHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub InitializeColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetGridHeadingVariable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeadingsOfReport(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub clearExtra_Header_Footer_lbl(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub fillheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportHeading_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setheading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    ''' <summary>
    ''' These five names each run ApplyListViewStyle on the list and take nothing else.
    ''' </summary>
    Private Sub AddSortingColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub AutoFitAllColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ChangeColumnName(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub FillColumnHeaders(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Private Sub ShowReportFilter(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ''' <summary>
    ''' Each of these names loads the stored column widths for the list under the given report name;
    ''' this report uses the key ReportOfSaleViewID.
    ''' </summary>
    Private Sub AdjustColumnAlignment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ApplyGridSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CheckAccountsListUserAccessRight(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DrawReportHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetGridHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetLvColumnsCondition(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub GetSettingFromFile(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ListView_Settings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadListViewLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ReportColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SortListview(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub UpdateListViewColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub gettotalColumnSpace(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadMasterlisting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub resetpg(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    ''' <summary>
    ''' Only the list and the cell array reach FillListValues; the extra Flags values are dropped,
    ''' so the voucher code, flags and series code that callers pass have no effect here.
    ''' </summary>
    Private Sub AddFieldsToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddItemInList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub AddRowIntoListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub FindDrCrToDisplay(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub PopulateLvEntries(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Private Sub UpdateLastRowIndex(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    ''' <summary>
    ''' Both names return what ShowListTotal gives for the list and the totals array passed in.
    ''' </summary>
    Private Function GetColumnTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Private Function GetListviewColumnTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ' Quantities and amounts in the decimals given.
    Private Function Compress_Qty3(ByVal amount As Double, ByVal decimals As Double) As String
        ' Every name in this group passes amount and decimals to FormatAmount unchanged.
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvDBNull2Val(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ConvertFromMySqlNumeric(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function DblDecFix(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Disp_Amt(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function MyDecimalString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ReturnAmtString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToReal(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ToTwoDigitRounded(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function ValueFormattedForReports(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function gfun_Round_Funcation(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function

    ' Dates as SQL literals, and dates as the company shows them.
    Private Function FormatDateSave(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        ' Each name passes value, style and includeTime straight on to FormatDateLiteral; this
        ' report calls it with style 0 and no time, producing the literals placed in its SQL.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FromDate2OleDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSQLDateCheckString(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function LTDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function StrWrap(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcDatePickerString(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function g_Date(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function ConvDateForApp(ByVal value As Date) As String
        ' These single-argument names all return FormatCompanyDate for the date, the form shown to
        ' the user.
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertDateType(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvertFromMySqlDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Convert_AC_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ConvsDateToBsMonth(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function Disp_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetSeasonCode(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ToIndianDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function dateshow(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function dtlSimpleDBDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ' The codes of an account group and the groups under it, and of an item or material centre
    ' group and the groups under it.
    Private Function AccountGroupCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        ' The account-group names all pass GroupName and IsGroup on to GetSubGroupCodes; the party
        ' GROUP filter below calls it with IsGroup False.
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function BuildAccountGroupCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function FilterLormeren(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetGroupChildListFromParent(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetLevelwise_Account_Groupcodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function GetParent_Group_Code(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function g_varget_GroupName_SubGroupName_Under_Selected_Group(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function getGroupNameString(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Private Function ItemGroupCodes(ByVal GroupNames As String) As String
        ' The item-group names hand the group names to GroupCodeWithUnderGroup; the item GROUP
        ' filter below uses GetChildGroup.
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetChildGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetItemGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetLedgerGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function

    ''' <summary>The print name of master Code; "" when no master has that code.</summary>
    Private Function GetMasterPrintName(ByVal Code As Long) As String
        ' The code goes in as a query parameter rather than being joined into the SQL text.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT PrintName FROM Master1 WHERE Code = ?", New Object() {Code})
        ' A code with no master gives an empty string rather than an error.
        If rs.EOF Then Return ""
        ' Joining onto "" turns a null PrintName into an empty string.
        Return "" & rs.Fields("PrintName").Value
    End Function
#End Region


    ''' <summary>
    ''' ReportFilters holds, by index: 0 the party mode (ALL, ONE, GROUP or SELECTED), 1 the party
    ''' group, 2 the party name, 3 the item mode, 4 the item group, 5 the item name, 6 and 7 the
    ''' from and to dates, and 8 either Y or N. Y lists only references with no Method 2 entry; N
    ''' lists every reference followed by its entries. Throw_Total_Footer is indexed like the
    ''' columns, so it needs at least ten slots in N mode.
    ''' </summary>
    Public Sub ReportOfSaleView_f(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Long
        ' ReportReload is set True on the first build, so a later call with RefreshReport ticked
        ' sets the shared abort flag, hides the bar and jumps to ReportEnd without querying
        ' anything.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If
        ReportReload = True
        LableHading.Text = "Pending Recurring / Subscription Billing"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Clears the four header labels, the four footer labels and the totals array before the
        ' columns are rebuilt.
        InitializeColumns(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' In N mode the columns are Date, Vch. No, Type, Party Name, Item Name, Quantity, Clear
        ' Quantity, Amount, Due/Adj. Date and Ammount, indexes 0 to 9. In Y mode Clear Quantity
        ' and Ammount are left out, so Amount sits at 6 and Due Date at 7. The counter steps below
        ' must match these indexes.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 50, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Item Name", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Quantity", 70, HorizontalAlignment.Right)
        If ReportFilters(8) = "N" Then MastList.Columns.Add("Clear Quantity", 120, HorizontalAlignment.Right)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)

        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Due Date", 130, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Due/Adj. Date", 130, HorizontalAlignment.Right)
        End If

        If ReportFilters(8) = "N" Then MastList.Columns.Add("Ammount", 100, HorizontalAlignment.Right)
        Lbl_Header5.Text = "From : " + DateToString(ReportFilters(6)) + " To " + DateToString(ReportFilters(7))


        ' Widths are applied only after every column exists, so the stored layout covers all of
        ' them.
        ApplyGridSettings("ReportOfSaleViewID", MastList)
        AddSortingColumns(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim Boldline As Boolean = False
        Dim SqlQueryString As String

        ' Method 1 rows are the billing references. Subqueries add item and party names, the
        ' party's parent group and one series code from tran2. The whole select is wrapped as vv
        ' so it can be ordered by the computed party_name.
        SqlQueryString = " select * from ("
        SqlQueryString += " select  vir.Dated,  vir.VchNo,  vir.ItemCode,  vir.DueDate, "
        SqlQueryString += " (select m1.Name from master1 as m1 where m1.code =  vir.ItemCode) as item_name,  vir.PartyCode,"
        SqlQueryString += "  (select top 1 t2.SeriesCode from tran2 as t2 where t2.vchcode = vir.VchCode) as seriesCode,vir.VchCode, "
        SqlQueryString += " (select m1.ParentGrp from master1 as m1 where m1.code =  vir.PartyCode) as parent_code,"
        SqlQueryString += " (select m1.Name from master1 as m1 where m1.code =  vir.PartyCode) as party_name,  vir.RefNo,"
        SqlQueryString += " vir.RefCode,  vir.Amount,  vir.VchType,  vir.MainQty "
        SqlQueryString = SqlQueryString & " from VchItemRef as vir where vir.Method = 1 and vir.Dated  between   " & GetSQLDateCheckString(CDate(ReportFilters(6)), 0, False) & " and " & GetSQLDateCheckString(CDate(ReportFilters(7)), 0, False) & " "

        ' ALL adds no party condition; an unrecognised mode also adds none.
        If ReportFilters(0) = "ALL" Then

        ElseIf ReportFilters(0) = "ONE" Then
            ' ONE narrows to the single party whose name is in ReportFilters(2).
            SqlQueryString = SqlQueryString & "  and  vir.PartyCode  = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0)
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The group code string is followed directly by -1 inside the IN list, so it must end
            ' with a separator for the SQL to parse.
            SqlQueryString = SqlQueryString & "  and   (select m1.ParentGrp from master1 as m1 where m1.code =  vir.PartyCode) in ( " & GetGroupChildListFromParent(ReportFilters(1), False) & " -1 ) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' SELECTED places the prepared comma list of account codes into the IN clause as it
            ' stands.
            SqlQueryString = SqlQueryString + " and  vir.PartyCode in (" + AppGlobals.TempSelectedAccount + ")"
        End If

        ' The item filter follows the same four modes, using indexes 3, 4 and 5 and the item
        ' master codes.
        If ReportFilters(3) = "ALL" Then

        ElseIf ReportFilters(3) = "ONE" Then
            SqlQueryString = SqlQueryString & "  and  vir.ItemCode  = " & MasterData.MasterName2Code(ReportFilters(5), 6, 0)
        ElseIf ReportFilters(3) = "GROUP" Then
            SqlQueryString = SqlQueryString & "  and   (select m1.ParentGrp from master1 as m1 where m1.code =  vir.ItemCode) in ( " & GetChildGroup(ReportFilters(4)) & " -1 ) "
        ElseIf ReportFilters(3) = "SELECTED" Then
            SqlQueryString = SqlQueryString + " and  vir.ItemCode in (" + AppGlobals.TempSelectedItem + ")"
        End If
        SqlQueryString += "  ) as vv order by vv.Dated, vv.party_name"

        ' 21 slots, 0 to 20; a row uses at most indexes 0 to 9 and the rest stay empty.
        Dim report_array(20) As String


        MastList.BeginUpdate()
        Dim mrsToReport As New ADODB.Recordset
        mrsToReport = QueryExecutor.RunSqlQueryReturn(SqlQueryString, 1)
        ReportRowCounter = 1
        ' Starting at -1, which no voucher type matches, forces a short-name lookup on the first
        ' row.
        Dim prvVchType As Integer = -1
        Dim VchName As String = ""
        Dim counter As Integer = 0

        Dim mrsAdj As New ADODB.Recordset

        ' Y mode loads every Method 2 RefCode with no date limit, so a reference adjusted outside
        ' the chosen range still counts as adjusted and is left out.
        If ReportFilters(8) = "Y" Then
            SqlQueryString = " select vv.RefCode from VchItemRef as vv where vv.method =2 "
            mrsAdj = QueryExecutor.RunSqlQueryReturn(SqlQueryString, 1)
        End If


        ' With no matching references, nothing is added and the code goes straight to closing the
        ' recordsets.
        If mrsToReport.RecordCount > 0 Then
            Do Until mrsToReport.EOF
                ' Checked before each row, so setting the shared flag elsewhere stops the listing
                ' after the current row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' ReportRowCounter starts at 1, so with 4 references the bar reads 25, 50, 75 and
                ' then 100; skipped rows still advance it.
                PrgressBar.Value = ((ReportRowCounter / mrsToReport.RecordCount) * 100)
                ReportRowCounter += 1


                ' The adjustment recordset is rewound and scanned in full for each reference; a
                ' RefCode match means the reference has been adjusted and is not listed.
                If ReportFilters(8) = "Y" Then
                    If mrsAdj.RecordCount > 0 Then
                        mrsAdj.MoveFirst()
                    End If
                    Do Until mrsAdj.EOF
                        If mrsAdj.Fields("RefCode").Value = mrsToReport.Fields("RefCode").Value Then
                            ' Jumps past the row, its entry query and its recordset close; nothing
                            ' has been opened for it at this point.
                            GoTo nevg
                        End If
                        mrsAdj.MoveNext()
                    Loop
                End If

                ' A fresh array for each row, so values from the previous row never carry into
                ' blank cells.
                ReDim report_array(20)
                counter = 0
                report_array(counter) = DateToString(mrsToReport.Fields("Dated").Value)
                counter = counter + 1

                report_array(counter) = mrsToReport.Fields("VchNo").Value.ToString.Trim
                counter = counter + 1
                ' The short name is looked up again only when VchType differs from the previous
                ' row; consecutive rows of the same type reuse VchName.
                If prvVchType <> mrsToReport.Fields("VchType").Value Then
                    VchName = MasterData.Vchtype2ShortName(mrsToReport.Fields("VchType").Value).ToString.Trim()
                End If
                prvVchType = mrsToReport.Fields("VchType").Value
                report_array(counter) = VchName
                counter = counter + 1
                report_array(counter) = mrsToReport.Fields("party_name").Value
                counter = counter + 1
                report_array(counter) = mrsToReport.Fields("item_name").Value

                counter = counter + 1
                report_array(counter) = mrsToReport.Fields("MainQty").Value

                ' The quantity is shown with the currency decimal places, the same setting used
                ' for amounts.
                report_array(counter) = FormatNumeric(report_array(counter), ClientMasterTable.CurrencyDecimalPlace)
                counter = counter + 1

                ' In N mode the Clear Quantity slot at 6 is left blank on a reference row, so
                ' Amount lands at 7 to match its column.
                If ReportFilters(8) = "N" Then
                    counter = counter + 1
                End If

                report_array(counter) = mrsToReport.Fields("Amount").Value
                ' An empty total slot is seeded with 0 so the CDbl below has a number to read.
                If Len(Trim(Throw_Total_Footer(counter))) = 0 Then
                    Throw_Total_Footer(counter) = 0
                End If

                ' The total is kept as a formatted string and read back by CDbl on the next row;
                ' for example, a total of 150 plus an amount of 49.5 is stored as 199.5 at the
                ' currency decimal places. The reference row's Amount is added with its sign as
                ' stored.
                Throw_Total_Footer(counter) = FormatNumeric(CDbl(Throw_Total_Footer(counter)) + CDbl(report_array(counter)), ClientMasterTable.CurrencyDecimalPlace)
                report_array(counter) = FormatNumeric(report_array(counter), ClientMasterTable.CurrencyDecimalPlace)
                counter = counter + 1
                ' The due date goes to index 8 in N mode and index 7 in Y mode, under Due/Adj.
                ' Date or Due Date.
                report_array(counter) = DateToString(mrsToReport.Fields("DueDate").Value)

                ' The entry query is built here but runs only after the reference row has been
                ' added, so the entries list directly beneath it.
                SqlQueryString = " select * from ("
                SqlQueryString += " select  vir.Dated,  vir.VchNo,  vir.ItemCode,"
                SqlQueryString += " (select m1.Name from master1 as m1 where m1.code =  vir.ItemCode) as item_name,  vir.PartyCode,"
                SqlQueryString += "  (select top 1 t2.SeriesCode from tran2 as t2 where t2.vchcode = vir.VchCode) as seriesCode,vir.VchCode, "
                SqlQueryString += " (select m1.Name from master1 as m1 where m1.code =  vir.PartyCode) as party_name,  vir.RefNo,"
                SqlQueryString += " vir.RefCode,  vir.Amount,  vir.VchType,  vir.MainQty "
                ' Entries use the same date range as the references, so an entry dated outside the
                ' range is not shown even in N mode.
                SqlQueryString = SqlQueryString & " from VchItemRef as vir where vir.Method = 2 and vir.Dated  between   " & GetSQLDateCheckString(CDate(ReportFilters(6)), 0, False) & " and " & GetSQLDateCheckString(CDate(ReportFilters(7)), 0, False) & " and  vir.RefCode = " & mrsToReport.Fields("RefCode").Value & "  ) as vv"
                SqlQueryString += " order by vv.Dated, vv.party_name"
                AddRowIntoListView(MastList, report_array, mrsToReport.Fields.Item("Vchcode").Value, 1, 1, 1, mrsToReport.Fields.Item("seriesCode").Value)
                Dim LvItem As New ListViewItem(report_array)
                ' The Tag holds VchCode;VchType;seriesCode for the reference's voucher.
                LvItem.Tag = mrsToReport.Fields("VchCode").Value & ";" & mrsToReport.Fields("VchType").Value & ";" & mrsToReport.Fields("seriesCode").Value
                MastList.Items.Add(LvItem)

                Dim mrsAttribute As New ADODB.Recordset
                ' In Y mode any reference with a Method 2 entry was skipped above, so this query
                ' finds rows only in N mode.
                mrsAttribute = QueryExecutor.RunSqlQueryReturn(SqlQueryString, 1)
                If mrsAttribute.RecordCount > 0 Then
                    Do Until mrsAttribute.EOF
                        ' An entry row leaves date, type, party, item, quantity and amount blank.
                        ' It fills Vch. No at 1, the cleared quantity at 6, the entry date at 8
                        ' and the amount at 9. For example, a stored MainQty of -3 shows as 3, and
                        ' an Amount of -1200 shows as 1200 and adds 1200 to total 9.
                        ReDim report_array(20)
                        counter = 0
                        counter = counter + 1
                        report_array(counter) = mrsAttribute.Fields("VchNo").Value.ToString.Trim
                        counter = counter + 1
                        counter = counter + 1
                        counter = counter + 1
                        counter = counter + 1
                        counter = counter + 1


                        report_array(counter) = mrsAttribute.Fields("MainQty").Value * -1

                        report_array(counter) = FormatNumeric(report_array(counter), ClientMasterTable.CurrencyDecimalPlace)
                        counter = counter + 1
                        counter = counter + 1
                        report_array(counter) = DateToString(mrsAttribute.Fields("Dated").Value)
                        counter = counter + 1
                        report_array(counter) = mrsAttribute.Fields("Amount").Value
                        ' Only negative entry amounts are flipped, so every entry adds a positive
                        ' value to the Ammount total.
                        If CDbl(report_array(counter)) < 0 Then
                            report_array(counter) = CDbl(report_array(counter)) * -1
                        End If
                        If Len(Trim(Throw_Total_Footer(counter))) = 0 Then
                            Throw_Total_Footer(counter) = 0
                        End If

                        Throw_Total_Footer(counter) = FormatNumeric(CDbl(Throw_Total_Footer(counter)) + CDbl(report_array(counter)), ClientMasterTable.CurrencyDecimalPlace)
                        report_array(counter) = FormatNumeric(report_array(counter), ClientMasterTable.CurrencyDecimalPlace)
                        counter = counter + 1

                        AddRowIntoListView(MastList, report_array, mrsToReport.Fields.Item("Vchcode").Value, 1, 1, 1, mrsToReport.Fields.Item("seriesCode").Value)
                        Dim LvItem1 As New ListViewItem(report_array)
                        ' Entry rows carry the parent reference's VchCode, VchType and series
                        ' code, not values of their own.
                        LvItem1.Tag = mrsToReport.Fields("VchCode").Value & ";" & mrsToReport.Fields("VchType").Value & ";" & mrsToReport.Fields("seriesCode").Value
                        ' Blue sets the entries apart from the black reference rows above them.
                        LvItem1.ForeColor = Color.Blue
                        MastList.Items.Add(LvItem1)
                        mrsAttribute.MoveNext()
                    Loop
                End If
                ' Each reference's entry recordset is closed before the next reference is read.
                mrsAttribute.Close()
nevg:
                mrsToReport.MoveNext()
            Loop
        End If
        mrsToReport.Close()
        ' mrsAdj is opened only in Y mode, so it is closed only when open.
        If mrsAdj.State = ADODB.ObjectStateEnum.adStateOpen Then
            mrsAdj.Close()
        End If

' Reached after a normal run and from the early abort. It ends the list update, leaves reportAbort
' set to True and hides the progress bar in both cases.
ReportEnd:
        MastList.EndUpdate()
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()
    End Sub

End Class
