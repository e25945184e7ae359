' Fills a report ListView with blend masters, one row for each distinct code, name and alias in
' blendMaster, and keeps the progress bar and the AppGlobals report flags in step. The caller's
' ReportReload flag, passed by reference, links successive loads: the first load sets it, and a
' later call made while the refresh box is checked stops before touching the list. The rest of the
' class maps many routine names onto a few shared helpers: label clearing, column-width loading,
' amount and date formatting, and group and branch code lookups. It also exposes the AppGlobals
' query, master and configuration objects under several field and property names, so code written
' against any of those names reaches the same objects.
Partial Public Class ProdRepModule

    ''' <summary>
    ''' Clears and rebuilds MastList from the database each time it runs, unless it is a repeated
    ''' call with the refresh box checked. The labels and the footer array go to initial, which
    ''' hands them on to ClearReportLabels. The row's code is kept in each item's Tag, so a caller
    ''' can read the selected master's code without parsing the visible text.
    ''' </summary>
    Public Sub LoadBlendMasterlist(ByRef LableHading As Label, _
    ByRef PrgressBar As ProgressBar, _
    ByRef MastList As ListView, _
    ByRef ReportFilters As ArrayList, _
    ByRef Throw_Total_Footer() As String, _
    ByRef Lbl_Header2 As Label, _
    ByRef Lbl_Header3 As Label, _
    ByRef Lbl_Header4 As Label, _
    ByRef Lbl_Header5 As Label, _
    ByRef Lbl_Footer1 As Label, _
    ByRef Lbl_Footer2 As Label, _
    ByRef Lbl_Footer3 As Label, _
    ByRef Lbl_Footer4 As Label, _
    ByRef SelectedMaster() As String, _
    ByRef RefreshReport As CheckBox, _
    ByRef ReportReload As Boolean)
        Dim cnt As Long


        ' Both conditions must hold to skip the reload: RefreshReport must be checked and an
        ' earlier call must already have set the caller's ReportReload. This path sets the same
        ' AppGlobals flags and hides the progress bar as a full load does, so a caller sees the
        ' same end state either way.
        If (RefreshReport.Checked And ReportReload = True) Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Because ReportReload is ByRef, this marks the caller's own variable. The next call with
        ' RefreshReport checked then takes the early exit above.
        ReportReload = True

        LableHading.Text = "Blend Production List"
        ' Items and columns are both cleared before new columns are added. Without that, a list
        ' left by another report would keep its old columns, and the two columns added below would
        ' be appended after them.
        MastList.Items.Clear()

        '~~~~~ remove all Columns
        MastList.Columns.Clear()
        ' Refresh repaints the emptied list at once, before the query runs and the list fills.
        MastList.Refresh()

        ' The four header labels, the four footer labels and the footer string array are packed
        ' into one ParamArray and passed on to ClearReportLabels.
        initial(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
        Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, _
        Throw_Total_Footer)

        '~~~~~~ set masters listview headers
        MastList.Columns.Add("Name", 380, HorizontalAlignment.Left)
        MastList.Columns.Add("Alias", 380, HorizontalAlignment.Left)

        ' Five slots, indexes 0 to 4. Slot 0 becomes the item text and the rest become subitems.
        ' Only slot 1 has a column to show in, so slots 2 to 4 are carried as empty subitems with
        ' no column.
        Dim detailedH(4) As String

        ' Details view is needed for the columns to show. FullRowSelect lets a click on the Alias
        ' cell select the whole master row.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Cursor.Current = Cursors.WaitCursor
        Dim Lvt As ListViewItem
        Dim tip As New ToolTip
        Dim dbRec As New ADODB.Recordset
        With AppGlobals.QueryExecutor
            ' GROUP BY on code, Name and alias returns each distinct combination once, and ORDER
            ' BY name sorts the list alphabetically. The list shows rows in query order because
            ' nothing sorts it afterwards.
            dbRec = .RunSqlQueryReturn(" select code,Name,alias from blendMaster group by code,Name,alias order by name ", 1)
        End With

        Dim OldMasterCode As String = ""
        ' cnt starts at 1 so the first row already shows progress. It is counted before the
        ' increment, so the last row reaches exactly 100 percent.
        cnt = 1
        Try
        Do Until dbRec.EOF
            ' Progress is the 1-based row number over the total row count. With 3 rows the values
            ' are 1/3*100 = 33.3, then 66.7, then 100, which the integer Value property takes as
            ' 33, 67 and 100. On an empty result the loop never runs and no division happens.
            PrgressBar.Value = (cnt / dbRec.RecordCount) * 100
            PrgressBar.Visible = True
            cnt = cnt + 1
            ' The same array is reused for every row, so each slot is reset first. A value from
            ' the previous row cannot carry into the next item.
            detailedH(0) = ""
            detailedH(1) = ""
            detailedH(2) = ""
            detailedH(3) = ""
            detailedH(4) = ""

            '~~~~~~~~~~~~~~     Master Name
            detailedH(0) = Convert.ToString(dbRec.Fields("Name").Value)

            detailedH(1) = Convert.ToString(dbRec.Fields("alias").Value)
            Lvt = New ListViewItem(detailedH)
            ' The raw field value is stored as the Tag object, not converted to text. Whatever
            ' type the code column returns is what readers of Tag receive.
            Lvt.Tag = dbRec.Fields("code").Value ' store the listviewItem Tag getfromDB

            MastList.Items.Add(Lvt)
            ' MoveNext advances to the next row, which is what eventually ends the loop at EOF.
            ' Leaving it out would add the same row again and again.
            dbRec.MoveNext()
        Loop
        Finally
            ' The Finally block closes the recordset whether the loop finishes or throws. Any
            ' exception from the fill still reaches the caller after the close. The State check
            ' avoids calling Close on a recordset that is not open.
            If dbRec.State = ADODB.ObjectStateEnum.adStateOpen Then dbRec.Close()
        End Try

        ' These are the same flags as on the early-exit path. DoEvents then lets the form repaint
        ' the finished list and the hidden progress bar before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

#Region "Helpers under the names this report class calls them"
    ' Each hands on to the one helper or instance that does the step: the MasterService, query,
    ' master and configuration instances and the settings of AppGlobals, its ClearReportLabels,
    ' ApplyListViewStyle, LoadColumnWidths, FillListValues, ShowListTotal, GetGroupMemberCodes and
    ' GetBranchSeriesCodes, NumberToWords.FormatAmount, SqlFormatter's FormatDateLiteral,
    ' FormatCompanyDate, GetMonthNo and GetMonthName, or StockValuationReport.GroupCodeWithUnderGroup.
    Private ReadOnly as_MasterCache As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' Each of these ReadOnly fields is set when the instance is built, from AppGlobals.MasterData
    ''' as it is at that moment. All of them then refer to one and the same MasterService object.
    ''' </summary>
    Private ReadOnly C_STM As MasterService = AppGlobals.MasterData
    Private ReadOnly g_MasterService As MasterService = AppGlobals.MasterData
    Private ReadOnly gblMasterService As MasterService = AppGlobals.MasterData
    Private ReadOnly objMasterFunc As MasterService = AppGlobals.MasterData
    Private ReadOnly VchTypeHelper As MasterService = AppGlobals.MasterData
    Private ReadOnly VoucherTypes As MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' These are aliases of AppGlobals.QueryExecutor, taken at construction. A query run through
    ''' any of them goes through the same executor that LoadBlendMasterlist uses through AppGlobals
    ''' directly.
    ''' </summary>
    Private ReadOnly apstrCon As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly C_Query As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly gblExecuteQuery As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly objGPack As ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly RsQuery As ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' These are aliases of AppGlobals.MasterSettings, captured once per instance like the fields
    ''' above.
    ''' </summary>
    Private ReadOnly as_CoreInitiate As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly C_MasterITM As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly gblMasterConfig As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterConfigServ As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly MasterParameter As MasterConfig = AppGlobals.MasterSettings
    Private ReadOnly ProdMaster As MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' These are aliases of AppGlobals.Configuration, captured once per instance.
    ''' </summary>
    Private ReadOnly as_ParaConfig As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly C_MasterGRP As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly ConfigParameterServ As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly GlobalDBL As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly objConfig As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly objSeriesConfigService As ConfigurationInfo = AppGlobals.Configuration
    Private ReadOnly ProdConfig As ConfigurationInfo = AppGlobals.Configuration
    ''' <summary>
    ''' Unlike the fields above, each of these properties reads AppGlobals.InventorySettings again
    ''' on every access. A change to that global setting is therefore seen on the next read.
    ''' </summary>
    Private ReadOnly Property _Company_ConfigSetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property bc As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property CommonFeaturePresent As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property Comp_Conf As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property gst As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property objInvSetting As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property OWNER As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property RepOrderBy As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    Private ReadOnly Property udtCompanyFeatures As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Every routine from here to show_ReportHeadersAndFooters accepts any number of arguments and
    ''' passes the whole packed array to ClearReportLabels. The routine name chosen makes no
    ''' difference to the result.
    ''' </summary>
    Private Sub Blank_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub blankValue2HeadFoot(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ClearHeadingAndFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Department_Company_header_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub FilLabelBox(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub HeadingFooting_CaptionClear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub initial(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LabelsHide(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadPrintHeaderDet(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub LoadReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Make_Label_Visiple_Invisible(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub MakeReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub RemoveGridFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub rep_Heading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub reportHeadingFooting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub ReportSetting(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub Set_Label_Text(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetHeaderLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub SetReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub setReportHedingLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Private Sub show_ReportHeadersAndFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Every routine from here to TitleShow_Column passes the report name and list straight to
    ''' LoadColumnWidths. Each one loads column widths for the named report and list, whatever its
    ''' own name suggests.
    ''' </summary>
    Private Sub AddRowSelectedColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub AddTitleStringArrayToList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub columnViewSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub CustomGrid(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub DateHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub FieldsVisibility(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub funcAddProgramRecord(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub generateMasterColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadColumnLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub LoadColumnSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub loadReportHeadingFromDataBase(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub MastListColTitles(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ProcessEmployeesReturnToListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub ProcessWisePendency(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SaveReportPrinterCodename(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetColumnAlignment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setGridHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setINIParameters(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetListViewHeaderFont(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub setListViewProperty(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub SetReportWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub Show_Coulmn_Report_From_Tag(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TitleReport(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Private Sub TitleShow_Column(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Each of these functions returns FormatAmount's string for the amount with the given number
    ''' of decimals. No rounding or formatting happens here.
    ''' </summary>
    Private Function as_ar(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function curformat(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function funcFormatAmount(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetAdaptedValue(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GetPrintableNumString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function GTSTQ(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function PubToRound(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Private Function Rnd2(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' These wrappers pass the date, the style and the includeTime flag through unchanged, so their
    ''' defaults match FormatDateLiteral's own defaults of style 0 and no time.
    ''' </summary>
    Private Function as_DvpToDbp(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function aStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function dateconstr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FDQ(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FinYearSplitAsString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FirstDayFinYYYYMMDD(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function FormatDateVB2ADO(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcCDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funcSaveDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function funMakeDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function get_datestring(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function GetSeprated_Date(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SetDateFormatForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Private Function SqlDateStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' This takes only a date, so FormatDateLiteral runs with its own default style and time
    ''' settings.
    ''' </summary>
    Private Function GetSelDtQS(ByVal value As Date) As String
        Return FormatDateLiteral(value)
    End Function
    ''' <summary>
    ''' Every wrapper from here to SetDateFormatAsLocale returns FormatCompanyDate's text for the
    ''' date it is given.
    ''' </summary>
    Private Function ADBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ADToBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_ADStoBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function as_DvpToOth(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function AssignBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function DateFormatConversionE_B(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function eCDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatBaseDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function FormatSysDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funcDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funcGetArabicDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function funFromDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function getdatebyCode(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function GetIndianDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function indFromFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function PrimaryToCompany(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ProgramCDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function ReverseDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Private Function SetDateFormatAsLocale(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' Only GroupNames reaches GroupCodeWithUnderGroup. Whatever these wrappers return is that
    ''' helper's code string for the named groups and the groups under them.
    ''' </summary>
    Private Function as_RetriveGroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function CH_identical(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ConvertToStringRep(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function ConvertToStringRep1(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function MakeGroupCode(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function SubMaster(ByVal GroupNames As String, Optional ByVal IsGroup As Boolean = False) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' This wrapper passes both the branch name and IsGroup on to GetBranchSeriesCodes.
    ''' </summary>
    Private Function Multi_CodeNameCollection(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ' The instances, settings and helper objects the production reports reach by these names.
    Private ReadOnly MasterService As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' The field shares its name with the ExecuteQuery type, so the type is written with the
    ''' GALRAZO namespace. Inside this class, the bare name ExecuteQuery means this field, not the
    ''' type.
    ''' </summary>
    Private ReadOnly ExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' GlobalObjects returns this instance. A call written as GlobalObjects.SomeHelper therefore
    ''' runs the helper on this same object.
    ''' </summary>
    Private ReadOnly Property GlobalObjects As ProdRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' These are further aliases of the shared MasterService, ExecuteQuery and MasterConfig
    ''' objects, captured at construction like the ones above.
    ''' </summary>
    Private ReadOnly ObjMasterService As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly ObjExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    Private ReadOnly ObjMasterConfig As MasterConfig = AppGlobals.MasterSettings
    ''' <summary>
    ''' g returns Me as well, so g.FormatAmount and a plain FormatAmount call reach the same method.
    ''' </summary>
    Private ReadOnly Property g As ProdRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' MasterSvc and QueryExec are two more construction-time aliases of the shared service and
    ''' query executor.
    ''' </summary>
    Private ReadOnly MasterSvc As GALRAZO.MasterService = AppGlobals.MasterData
    Private ReadOnly QueryExec As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
    ''' <summary>
    ''' CompanySetup reads AppGlobals.InventorySettings on each access, like the other configuration
    ''' properties.
    ''' </summary>
    Private ReadOnly Property CompanySetup As ConfigurationInfo.udtInventoryConfiguration
        Get
            Return AppGlobals.InventorySettings
        End Get
    End Property
    ''' <summary>
    ''' Common_Procedures and modRnd both return Me, so calls qualified with either name resolve on
    ''' this instance.
    ''' </summary>
    Private ReadOnly Property Common_Procedures As ProdRepModule
        Get
            Return Me
        End Get
    End Property
    Private ReadOnly Property modRnd As ProdRepModule
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' FindReportFooterFooterText is one more name that passes its packed arguments to
    ''' ClearReportLabels.
    ''' </summary>
    Private Sub FindReportFooterFooterText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Each ProdRepModule instance creates its own ReportOptions object. ReadOnly fixes this
    ''' reference, but the object's own members can still be set.
    ''' </summary>
    Private ReadOnly udtCompany As New StockValuationReport.ReportOptions
    ''' <summary>
    ''' This property returns the udtInvParameterDet member of the current
    ''' AppGlobals.InventorySettings, read again on each access.
    ''' </summary>
    Private ReadOnly Property udtInvParameterDet As ConfigurationInfo.udtInvParameter
        Get
            Return AppGlobals.InventorySettings.udtInvParameterDet
        End Get
    End Property
    ''' <summary>
    ''' AltUnit and SubUnit read their flags from the current inventory settings on every access, so
    ''' a settings change is seen at once.
    ''' </summary>
    Private ReadOnly Property AltUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.AltUnit
        End Get
    End Property
    Private ReadOnly Property SubUnit As Boolean
        Get
            Return AppGlobals.InventorySettings.SubUnit
        End Get
    End Property
    ''' <summary>
    ''' AppOptions returns AppGlobals.UserRights as it stands at the moment of each read.
    ''' </summary>
    Private ReadOnly Property AppOptions As UserControl.udtUserControl
        Get
            Return AppGlobals.UserRights
        End Get
    End Property
    ''' <summary>
    ''' r is a short name for FormatAmount with the same amount and decimals arguments.
    ''' </summary>
    Private Function r(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' setListViewHeader loads column widths through LoadColumnWidths, like the other layout names
    ''' above.
    ''' </summary>
    Private Sub setListViewHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>The voucher type of a production sheet: the production voucher's.</summary>
    Private Enum enmVchType
        ''' <summary>
        ''' An enum member needs a constant value, so ProductionSheet is fixed at compile time to
        ''' the PRODUCTION constant and compares equal to it.
        ''' </summary>
        ProductionSheet = GlobalConstant.PRODUCTION
    End Enum
    ''' <summary>A parameter whose values are typed in, not taken from PreDefineParameter.</summary>
    Private Enum Predefined
        ''' <summary>
        ''' NA is the zero value, so a newly declared Predefined variable starts as NA.
        ''' </summary>
        NA = 0
    End Enum
    ''' <summary>An item group whose parameters follow the common configuration (group -1).</summary>
    Private Enum ItemParameterConfigType
        ''' <summary>
        ''' NoParameter takes the value of MasterConfig's DefaultConfig group category, so comparing
        ''' a category against it is a check for the common configuration.
        ''' </summary>
        NoParameter = MasterConfig.EnumGrpCategory.DefaultConfig
    End Enum
    ''' <summary>The master type of the bill of material a production variance names.</summary>
    Private Enum MasterMinorType
        ''' <summary>
        ''' Dept has the same value as MasterConfig's Item_BOM master type, whatever its own name
        ''' suggests.
        ''' </summary>
        Dept = MasterConfig.eMasterType.Item_BOM
    End Enum
#End Region
End Class
