Public Module AppGlobals
    Public SequenceNumber As Integer
    Public IsReadyFlag As Boolean
    ''' <summary>
    ''' Code01 to Code36 all hold different values: 2 to 19, 26 to 36, then 39 to 44 and 700. The
    ''' values 20 to 25, 37 and 38 do not occur in this group.
    ''' </summary>
    Public Const Code01 As Integer = 12

    '------------------------------------------
    ' MODULE CONSTANTS
    '------------------------------------------
    Public Const Code02 As Integer = 18
    Public Const Code03 As Integer = 34
    Public Const Code04 As Integer = 33
    Public Const Code05 As Integer = 32
    Public Const Code06 As Integer = 31
    Public Const Code07 As Integer = 30
    Public Const Code08 As Integer = 29
    Public Const Code09 As Integer = 28
    Public Const Code10 As Integer = 27
    Public Const Code11 As Integer = 26
    Public Const Code12 As Integer = 19
    Public Const Code13 As Integer = 35
    Public Const Code14 As Integer = 9
    Public Const Code15 As Integer = 2
    Public Const Code16 As Integer = 3
    Public Const Code17 As Integer = 4
    Public Const Code18 As Integer = 5
    Public Const Code19 As Integer = 6
    Public Const Code20 As Integer = 14
    Public Const Code21 As Integer = 8
    Public Const Code22 As Integer = 17
    Public Const Code23 As Integer = 10
    Public Const Code24 As Integer = 11
    Public Const Code25 As Integer = 36
    Public Const Code26 As Integer = 13
    Public Const Code27 As Integer = 15
    Public Const Code28 As Integer = 16
    Public Const Code29 As Integer = 7
    Public Const Code30 As Integer = 39
    Public Const Code31 As Integer = 40
    Public Const Code32 As Integer = 41
    Public Const Code33 As Integer = 42
    Public Const Code34 As Integer = 43
    Public Const Code35 As Integer = 44
    Public Const Code36 As Integer = 700

    '------------------------------------------
    ' MODULE VARIABLES
    '------------------------------------------
    'Hold the major version number
    Public MajorVersion As Long = My.Application.Info.Version.Major

    'Hold the minor version number
    Public MinorVersion As Long = My.Application.Info.Version.Minor

    'Hold the build number
    Public BuildVersion As Long = My.Application.Info.Version.Build

    'Hold the revision number
    Public RevisionVersion As Long = My.Application.Info.Version.Revision

    ''' <summary>
    ''' The report state and the open company's values every report reads; ReportUDT's
    ''' udtReportUDT saves and restores them.
    ''' </summary>
    Public tmpentercnt As Boolean
    Public reportAbort As Boolean
    Public TempSelectedAccount As String
    Public TempSelectedItem As String
    Public TempSelectedMC As String
    Public Comp_BooksFrom As Date
    Public Comp_FirstFYDate As Date
    Public Comp_FYBegin As Date
    Public Comp_FYBegin_Roman As Date
    Public Comp_BooksFrom_Roman As Date
    Public Comp_CompanyDateType As String
    Public Comp_Country As String
    Public Comp_GSTType As String
    Public Comp_EnableCess As Boolean
    Public Comp_EnableACess As Boolean
    Public Comp_UTState As Boolean
    Public Comp_NepaliCompany As Boolean
    Public CurrentCompOpen As Boolean
    Public LastCheckDate As String
    Public Comp_EnableGST As Boolean
    Public CurrentEdition As Integer
    Public Comp_GSTIN As String
    Public Comp_Name As String
    Public Comp_State As String
    Public Comp_Add1 As String
    Public Comp_Add2 As String
    Public Comp_Add3 As String
    Public Comp_Add4 As String
    Public Comp_StateCode As String
    Public EwayEinvDet_Vchcode As String
    Public LastReportsColumns As Integer
    Public LastOpenReportFormatName As String
    Public LastOpenReportID As String
    Public Comp_PAN As String
    Public UdtGenerateEwayCount As Long
    Public DateSettingRomanout As Boolean
    Public ReportBranchName As String
    Public ReportBranchGroup As String
    ''' <summary>The row count every report's progress bar is driven by.</summary>
    Public ProgressCounter As Long

    ''' <summary>
    ''' These New objects are built once, on the module's first use, and every caller reads the same
    ''' module-level field.
    ''' </summary>
    Public Configuration As New GALRAZO.ConfigurationInfo()
    Public MasterData As New GALRAZO.MasterService
    Public Company As New GALRAZO.CompanyInfo
    Public Const DefaultSecret As String = "YOUR_SECRET_HERE"
    ''' <summary>
    ''' UserPermissions is a class instance shared by reference. UserRights below is a structure, so
    ''' it is never Nothing, and assigning it copies every flag.
    ''' </summary>
    Public UserPermissions As New GALRAZO.UserControl()
    Public MasterSettings As New GALRAZO.MasterConfig
    Public NewMasterData As New GALRAZO.NewMasterService()
    Public VoucherSeries As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
    Public AccountSettings As New GALRAZO.ConfigurationInfo.udtAccountConfiguration
    Public DefaultInfoSettings As New GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration
    Public GeneralSettings As New GALRAZO.ConfigurationInfo.udtGeneralConfiguration
    Public GstInfoSettings As New GALRAZO.ConfigurationInfo.udtGSTInfoConfiguration
    Public TdsTcsSettings As New GALRAZO.ConfigurationInfo.udtTDSTCSConfiguration
    Public InventorySettings As New GALRAZO.ConfigurationInfo.udtInventoryConfiguration
    Public WarningAlarmSettings As New GALRAZO.ConfigurationInfo.udtWarningAlarm
    Public AccountMasterFieldConfig As New GALRAZO.ConfigurationInfo.udtAccountMasterOpFldConfig
    Public ItemMasterFieldConfig As New GALRAZO.ConfigurationInfo.udtItemMasterOpFldConfig
    Public McMasterFieldConfig As New GALRAZO.ConfigurationInfo.udtMCMasterOpFldConfig
    Public ContactMasterFieldConfig As New GALRAZO.ConfigurationInfo.udtContactMasterOpFldConfig
    Public HardwareSettings As New GALRAZO.ConfigurationInfo.udtHardwareConfig
    Public AccountSlabSettings As New GALRAZO.ConfigurationInfo.udtConfigAccountSlab
    Public ItemSlabSettings As New GALRAZO.ConfigurationInfo.udtConfigItemSlab
    Public ReportFontSizeSettings As New GALRAZO.ConfigurationInfo.udtConfigReportFontSize
    Public LoyaltyPointsSettings As New GALRAZO.ConfigurationInfo.udtLoyalityPoints
    ''' <summary>
    ''' Starts with every transaction flag False. A local copy of it does not change this field
    ''' until it is assigned back.
    ''' </summary>
    Public UserRights As GALRAZO.UserControl.udtUserControl
    Public CompanyDbCreator As New GALRAZO.CreateCompDB()
    Public QueryExecutor As New GALRAZO.ExecuteQuery
    Public BalanceRecalculator As New GALRAZO.RecalculateBalance()
    Public LongValueE As Long

    ''' <summary>
    ''' Code38 to Code51 run from 1 to 15 in steps of one, except that 12 is skipped between Code48
    ''' and Code49.
    ''' </summary>
    Public Const Code38 As Integer = 1
    Public Const Code39 As Integer = 2
    Public Const Code40 As Integer = 3
    Public Const Code41 As Integer = 4
    Public Const Code42 As Integer = 5
    Public Const Code43 As Integer = 6
    Public Const Code44 As Integer = 7
    Public Const Code45 As Integer = 8
    Public Const Code46 As Integer = 9
    Public Const Code47 As Integer = 10
    Public Const Code48 As Integer = 11
    Public Const Code49 As Integer = 13
    Public Const Code50 As Integer = 14
    Public Const Code51 As Integer = 15

    Public Const Code52 As Integer = 19
    Public Const Code53 As Integer = 23
    Public Const Code54 As Integer = 24
    Public Const Code55 As Integer = 25
    Public Const Code56 As Integer = 26

    Public Const Code57 As Integer = 30
    Public Const Code58 As Integer = 31
    Public Const Code59 As Integer = 32

    Public Const Code60 As Integer = 51
    ''' <summary>
    ''' Code61 and Code62 are both 55, and Code63 and Code64 are both 56. Comparisons cannot tell
    ''' either pair apart, and a Select Case takes the first branch that matches.
    ''' </summary>
    Public Const Code61 As Integer = 55
    Public Const Code62 As Integer = 55
    Public Const Code63 As Integer = 56
    Public Const Code64 As Integer = 56
    Public Const Code65 As Integer = 70
    Public Const Code66 As Integer = 101
    Public Const Code67 As Integer = 109
    Public Const Code68 As Integer = 110
    Public Const Code69 As Integer = 111
    Public Const Code70 As Integer = 112
    Public Const Code71 As Integer = 113
    Public Const Code72 As Integer = 114
    Public Const Code73 As Integer = 115
    Public Const Code74 As Integer = 116
    Public Const Code75 As Integer = 117
    Public Const Code76 As Integer = 118
    Public Const Code77 As Integer = 119
    Public Const Code78 As Integer = 121
    Public Const Code79 As Integer = 130
    Public Const Code80 As Integer = 131
    Public Const Code81 As Integer = 172
    Public Const Code82 As Integer = 173
    Public Const Code83 As Integer = 174

    Public Const Code84 As Integer = 201
    Public Const Code85 As Integer = 206
    Public Const Code86 As Integer = 207
    Public Const Code87 As Integer = 208
    Public Const Code88 As Integer = 209
    Public Const Code89 As Integer = 210
    Public Const Code90 As Integer = 211
    Public Const Code91 As Integer = 212
    Public Const Code92 As Integer = 213
    Public Const Code93 As Integer = 214
    Public Const Code94 As Integer = 215
    Public Const Code95 As Integer = 216
    Public Const Code96 As Integer = 217
    Public Const Code97 As Integer = 218
    Public Const Code98 As Integer = 219
    Public Const Code99 As Integer = 220
    Public Const Code100 As Integer = 221

    Public Const Code101 As Integer = -123

    Public Const Code102 As Integer = 1000

    ''' <summary>
    ''' Values repeat in this run. 0 appears for Code103, Code105, Code117 and Code121. 1 appears
    ''' for Code104, Code106, Code118 to Code120 and Code122.
    ''' </summary>
    Public Const Code103 As Integer = 0
    Public Const Code104 As Integer = 1
    Public Const Code105 As Integer = 0
    Public Const Code106 As Integer = 1
    Public Const Code107 As Integer = 2
    Public Const Code108 As Integer = 3
    Public Const Code109 As Integer = 4
    Public Const Code110 As Integer = 5
    ''' <summary>
    ''' Code110 and Code111 are both 5, and Code112 and Code113 are both 6.
    ''' </summary>
    Public Const Code111 As Integer = 5
    Public Const Code112 As Integer = 6
    Public Const Code113 As Integer = 6
    Public Const Code114 As Integer = 7
    Public Const Code115 As Integer = 8
    Public Const Code116 As Integer = 9
    Public Const Code117 As Integer = 0
    Public Const Code118 As Integer = 1
    Public Const Code119 As Integer = 1
    Public Const Code120 As Integer = 1
    Public Const Code121 As Integer = 0
    Public Const Code122 As Integer = 1
    Public Const Code123 As Integer = 2
    Public Const Code124 As Integer = 3
    Public Const Code125 As Integer = 4
    Public Const Code126 As Integer = 5

    Public Const Code127 As Integer = 0
    Public Const Code128 As Integer = 1
    Public Const Code129 As Integer = 2
    Public Const Code130 As Integer = 3
    Public Const Code131 As Integer = 4
    Public Const Code132 As Integer = 5
    Public Const Code133 As Integer = 6
    Public DefaultText As String
    ''' <summary>
    ''' These are variables, not Const, so any code can reassign them. Index01 to Index03 run from 0
    ''' to 2, and Index04 to Index25 run from 0 to 21.
    ''' </summary>
    Public Index01 As Integer = 0
    Public Index02 As Integer = 1
    Public Index03 As Integer = 2
    Public Index04 As Integer = 0
    Public Index05 As Integer = 1
    Public Index06 As Integer = 2
    Public Index07 As Integer = 3
    Public Index08 As Integer = 4
    Public Index09 As Integer = 5
    Public Index10 As Integer = 6
    Public Index11 As Integer = 7
    Public Index12 As Integer = 8
    Public Index13 As Integer = 9
    Public Index14 As Integer = 10
    Public Index15 As Integer = 11
    Public Index16 As Integer = 12
    Public Index17 As Integer = 13
    Public Index18 As Integer = 14
    Public Index19 As Integer = 15
    Public Index20 As Integer = 16
    Public Index21 As Integer = 17
    Public Index22 As Integer = 18
    Public Index23 As Integer = 19
    Public Index24 As Integer = 20
    Public Index25 As Integer = 21


    ''' <summary>
    ''' Index26 to Index33 run from 0 to 7, and Index34 restarts at 0.
    ''' </summary>
    Public Index26 As Integer = 0
    Public Index27 As Integer = 1
    Public Index28 As Integer = 2
    Public Index29 As Integer = 3
    Public Index30 As Integer = 4
    Public Index31 As Integer = 5
    Public Index32 As Integer = 6
    Public Index33 As Integer = 7
    Public Index34 As Integer = 0

    '------------------------------------------
    ' MODULE FUNCTIONS
    '------------------------------------------
    ''' <summary>
    ''' The query and master lookups as reports call them without naming the instance.
    ''' </summary>
    Public Function RunSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        Return QueryExecutor.RunSqlQueryReturn(SQLQuery, DB)
    End Function
    Public Function MasterName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As Long
        Return MasterData.MasterName2Code(MasterName, MasterType, Vchtype)
    End Function
    Public Function MasterSeriesName2Code(ByVal MasterName As String, ByVal VchType As Integer) As Long
        Return MasterData.MasterSeriesName2Code(MasterName, VchType)
    End Function
    Public Function MasterParameterCode2Name(ByVal Master_Code As String) As String
        Return MasterData.MasterParameterCode2Name(Master_Code)
    End Function
    Public Function MasterCode2Name(ByVal Master_Code As Long) As String
        Return MasterData.MasterCode2Name(Master_Code)
    End Function
    Public Function Vchtype2ShortName(ByVal Vchtype_Code As Long) As String
        Return MasterData.Vchtype2ShortName(Vchtype_Code)
    End Function

    'Convert a string into any numeric data type
    Public Function ParseDoubleSafe(ByVal text As String, Optional ByVal decimalPlaces As Integer = 0) As Double
        ' Returns 0 for empty text, Nothing, "NaN" or anything CDbl cannot convert, so a bad entry
        ' looks the same as a real zero. For example, "1234.567" with decimalPlaces 2 gives
        ' 1234.57.
        Try
            ' Nothing also passes this test, because VB string comparison treats Nothing as an
            ' empty string.
            If (text = "" _
             Or text = "NaN" Or Len(text) = 0) Then
                text = CStr(0)
            End If
            If decimalPlaces = 0 Then
                Return CDbl(text)
            Else
                ' FormatNumber rounds and adds the current culture's digit grouping, for example
                ' "1,234.57", which CDbl then reads back under the same culture.
                Return CDbl(FormatNumber(text, decimalPlaces))
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ParseLongSafe(ByVal text As String) As Long
        ' Nothing and empty text both become 0. Any exception, including a value outside the Long
        ' range, also returns 0.
        Try
            If (text = "" Or Len(text) = 0) Then
                text = CStr(0)
            End If
            ' Val reads only the leading number and always uses "." as the decimal point: "12abc"
            ' gives 12, "1,234" gives 1, and "abc" gives 0. CLng then rounds halves to even, so
            ' "2.5" gives 2 and "3.5" gives 4.
            Return CLng(Val(text))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function ParseYesFlag(ByVal text As String) As Integer
        ' Only "y" or "Y" gives -1, the integer value of True in VB. "Yes", empty text and Nothing
        ' give 0.
        If UCase(text) = "Y" Then
            Return -1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' The Comp_CompanyDateType of a company that keeps its dates in the Nepali calendar (the
    ''' DateType CompanyInfo reads as "Nepali Date"). Reports compare the date type with it, under
    ''' the names below, and then show dates through the company date functions; other companies
    ''' get dd-MM-yyyy. A name some file also calls as a date function (BSDate, BS, EngDate, AD) is
    ''' declared where it is compared: Const BSDate As String = CompanyDateTypeAD in that procedure.
    ''' </summary>
    Public Const CompanyDateTypeAD As String = "Nepali Date"
    Public Const AltDateTypeName As String = CompanyDateTypeAD
    Public Const DateType_AD As String = CompanyDateTypeAD
    Public Const DateTypeAD As String = CompanyDateTypeAD
    Public Const AltCalendarType As String = CompanyDateTypeAD
    Public Const CompanyDateType_BS As String = CompanyDateTypeAD
    Public Const CompanyDateTypeEnglish As String = CompanyDateTypeAD
    Public Const RomanDateType As String = CompanyDateTypeAD
    Public Const AltDateType As String = CompanyDateTypeAD
    Public Const CustomDateType As String = CompanyDateTypeAD
    Public Const CompanyDateType_AD As String = CompanyDateTypeAD
    Public Const bkx As String = CompanyDateTypeAD
    Public Const EnglishDate As String = CompanyDateTypeAD
    Public Const Eng As String = CompanyDateTypeAD
    Public Const FinancialDateType As String = CompanyDateTypeAD
    Public Const AltCalendarDateType As String = CompanyDateTypeAD
    Public Const BSDateType As String = CompanyDateTypeAD
    Public Const EngDateType As String = CompanyDateTypeAD
    Public Const SpecialDateType As String = CompanyDateTypeAD
    Public Const LocalDateType As String = CompanyDateTypeAD
    Public Const English As String = CompanyDateTypeAD
    Public Const DMY As String = CompanyDateTypeAD
    Public Const FiscalYear As String = CompanyDateTypeAD
    Public Const AdDateType As String = CompanyDateTypeAD
    Public Const ADBS As String = CompanyDateTypeAD
    Public Const DateTypeLocal As String = CompanyDateTypeAD
    Public Const NepaliDateType As String = CompanyDateTypeAD
    Public Const CompanyDateTypeBS As String = CompanyDateTypeAD
    Public Const IndianDateType As String = CompanyDateTypeAD
    Public Const CompanyDateType_Financial As String = CompanyDateTypeAD
    Public Const CompanyDateType_Accounting As String = CompanyDateTypeAD
    Public Const gEnglishDateType As String = CompanyDateTypeAD
    Public Const ENGLISH_DATE As String = CompanyDateTypeAD
    Public Const DateTypeBS As String = CompanyDateTypeAD
    Public Const AlternateDateType As String = CompanyDateTypeAD
    Public Const CompDateType As String = CompanyDateTypeAD
    Public Const BS_Date As String = CompanyDateTypeAD
    Public Const EnglishDateType As String = CompanyDateTypeAD
    Public Const DefaultDateType As String = CompanyDateTypeAD
    Public Const CompDateEnglish As String = CompanyDateTypeAD
    Public Const DD_MM_YYYY As String = CompanyDateTypeAD
    Public Const DateTypeEnglish As String = CompanyDateTypeAD
    Public Const CompanyDateType As String = CompanyDateTypeAD
    Public Const Date_English As String = CompanyDateTypeAD
    Public Const StandardDateType As String = CompanyDateTypeAD
    Public ReadOnly Property Comp_QtyDecimal As Integer
        Get
            Return InventorySettings.QtyDecimal
        End Get
    End Property

    '------------------------------------------
    ' REPORT HELPERS
    '------------------------------------------

    ''' <summary>
    ''' Blanks the heading and footer labels and the footer totals a report is handed, before the
    ''' report fills them. Any other argument (a report name, the list) is left as it is.
    ''' </summary>
    Public Sub ClearReportLabels(ByVal ParamArray Args() As Object)
        For Each Arg As Object In Args
            If TypeOf Arg Is Label Then
                CType(Arg, Label).Text = ""
            ElseIf TypeOf Arg Is String() Then
                Dim Totals() As String = Arg
                For Index As Integer = 0 To Totals.Length - 1
                    Totals(Index) = ""
                Next
            End If
        Next
    End Sub
    ' The names the report files call ClearReportLabels by.
    Public Sub Clear_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub fill_header_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub funShowHeaderTitle(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadDosColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub loadHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetReportLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub CreateHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearReportHeaders(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FillHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub setHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub

    ''' <summary>Shows a report's list as whole-row lines under its column headings.</summary>
    Public Sub ApplyListViewStyle(ByVal MastList As ListView)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
    End Sub
    ' The names the report files call ApplyListViewStyle by.
    Public Sub grd(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetGridTable(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetListViewItem(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub

    ''' <summary>
    ''' Puts back the column widths a user saved for the report named ReportName. The company file
    ''' holds no saved report layout (CreateCompDB makes no table for one), so the columns stay as
    ''' the report added them.
    ''' </summary>
    Public Sub LoadColumnWidths(ByVal ReportName As String, ByVal MastList As ListView)
    End Sub
    ' The names the report files call LoadColumnWidths by.
    Public Sub FilterCrt_fill(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub fillRepLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub Get_Column_Width(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub GridHeaderInitialise(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetOrigFrm(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ShowMastColoums(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub GetColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub

    ''' <summary>
    ''' Readies a row's cells (Cells, a string array) before the report adds the row to MastList:
    ''' a cell the report left unset shows blank. The voucher code and flags that follow are the
    ''' report's own and stay with it.
    ''' </summary>
    Public Sub FillListValues(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        Dim Row As Array = Cells
        For Index As Integer = Row.GetLowerBound(0) To Row.GetUpperBound(0)
            If Row.GetValue(Index) Is Nothing Then Row.SetValue("", Index)
        Next
    End Sub
    ' The names the report files call FillListValues by.
    Public Sub LoadColumn2List(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub PlLoadDN(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub showDBrow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub

    ''' <summary>
    ''' The footer totals as a report shows them: each figure in the company's currency decimals,
    ''' a total the report never set blank, any other text (a Dr/Cr balance) as the report left it.
    ''' </summary>
    Public Function ShowListTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        For Index As Integer = 0 To Totals.Length - 1
            If Totals(Index) Is Nothing Then
                Totals(Index) = ""
            ElseIf IsNumeric(Totals(Index)) Then
                Totals(Index) = NumberToWords.FormatAmount(CDbl(Totals(Index)), DefaultInfoSettings.CurrencyDecimalPlace)
            End If
        Next
        Return Totals
    End Function
    ' The names the report files call ShowListTotal by.
    Public Function footer_total(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function LoadTotalIntoLastFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function set_Footer_Total_List(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function

    ''' <summary>
    ''' The code of account group GroupCode and of every group under it at any depth, each followed
    ''' by a comma, for an IN list the caller closes with -1.
    ''' </summary>
    Public Function GetSubGroupCodes(ByVal GroupCode As Long) As String
        Dim Codes As String = ""
        Dim Pending As New List(Of Long)
        Dim rs As ADODB.Recordset
        Pending.Add(GroupCode)
        Do While Pending.Count > 0
            Codes = Codes & Pending(0) & ","
            rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 1 AND ParentGrp = ?", New Object() {Pending(0)})
            Pending.RemoveAt(0)
            Do Until rs.EOF
                Pending.Add(rs.Fields("Code").Value)
                rs.MoveNext()
            Loop
        Loop
        Return Codes
    End Function
    ''' <summary>
    ''' The same list for the account group named GroupName; "" when no group has that name or
    ''' alias. IsGroup is the callers' flag for a name that stands for a group, as it does here.
    ''' </summary>
    Public Function GetSubGroupCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Dim GroupCode As Long = MasterData.MasterName2Code(GroupName, 1, 0)
        If GroupCode = 0 Then Return ""
        Return GetSubGroupCodes(GroupCode)
    End Function
    ' The names the report files call GetSubGroupCodes by.
    Public Function GetGroupCodeList(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Public Function GetChildGroupCodes(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Public Function GetChildGroupCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GroupCodeList(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function Cate2Codes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function ConvStr2List(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GroupFilterString(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function

    ''' <summary>
    ''' The codes of the accounts in account group GroupName or in any group under it, each
    ''' followed by a comma, for an IN list the caller closes with -1.
    ''' </summary>
    Public Function GetGroupMemberCodes(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Dim Codes As String = ""
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 2 AND ParentGrp IN (" & GetSubGroupCodes(GroupName, IsGroup) & "-1)", New Object() {})
        Do Until rs.EOF
            Codes = Codes & rs.Fields("Code").Value & ","
            rs.MoveNext()
        Loop
        Return Codes
    End Function

    ''' <summary>
    ''' The codes of the voucher series a report is narrowed to by branch, each followed by a
    ''' comma: the series named BranchName, or with IsGroup every series under the group of that
    ''' name. Series are master1 rows of master type 21.
    ''' </summary>
    Public Function GetBranchSeriesCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Dim Codes As String = ""
        Dim rs As ADODB.Recordset
        If IsGroup Then
            rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 21 AND ParentGrp IN (SELECT Code FROM Master1 WHERE Name = ?)", New Object() {BranchName})
        Else
            rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 21 AND Name = ?", New Object() {BranchName})
        End If
        Do Until rs.EOF
            Codes = Codes & rs.Fields("Code").Value & ","
            rs.MoveNext()
        Loop
        Return Codes & "-1"
    End Function
    Public Function FilterString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function

    ''' <summary>
    ''' The voucher type code of a voucher type as the report filters name it ("Sales",
    ''' "Payment"...); 0, which no voucher has, for any other name.
    ''' </summary>
    Public Function GetVoucherTypeCode(ByVal VoucherTypeName As String) As Integer
        Select Case VoucherTypeName
            Case "Sales", "Sale" : Return SALE
            Case "Purchase" : Return PURCHASE
            Case "Sales Return", "Sale Return" : Return SALE_RETURN
            Case "Purchase Return" : Return PURCHASE_RETURN
            Case "Payment" : Return PAYMENT
            Case "Receipt" : Return RECEIPT
            Case "Contra" : Return CONTRA
            Case "Journal" : Return JOURNAL
            Case "Debit Note" : Return DR_NOTE
            Case "Credit Note" : Return CR_NOTE
            Case "Sale Order" : Return SALE_ORDER
            Case "Purchase Order" : Return PURCHASE_ORDER
            Case "Delivery Note" : Return MATERIAL_ISSUE
            Case "Material Receipt Note" : Return MATERIAL_RECEIPT
            Case "Stock Transfer" : Return STOCK_TRANSFER
            Case "Stock Journal" : Return STOCK_JOURNAL
            Case "Production" : Return PRODUCTION
        End Select
        Return 0
    End Function
    ''' <summary>
    ''' The ageing slabs (in days) the stock and outstanding ageing reports divide balances into:
    ''' NoOfSlab of them, from StartSlab1-EndSlab1 up to StartSlab5-EndSlab5, as the report window
    ''' sets them from the company's ageing time slabs.
    ''' </summary>
    Public NoOfSlab As Integer
    Public StartSlab1 As Integer
    Public EndSlab1 As Integer
    Public StartSlab2 As Integer
    Public EndSlab2 As Integer
    Public StartSlab3 As Integer
    Public EndSlab3 As Integer
    Public StartSlab4 As Integer
    Public EndSlab4 As Integer
    Public StartSlab5 As Integer
    Public EndSlab5 As Integer

    ''' <summary>
    ''' Reads the open company's record into the Comp_ values and its settings groups into the
    ''' settings above, as every report expects of an open company (StockValuationReport.DefaultText
    ''' the stock vouchers' types, as the other stock reports choose them by the job work setting);
    ''' CompanyInfo.ActiveDatase calls it once both files are open. The TDS and TCS switches are those of the company record.
    ''' </summary>
    Public Sub LoadCompanySettings()
        Dim Info As GALRAZO.CompanyInfo.udtCompanyInfo = Company.LoadCompanyInfo("")
        Comp_Name = Info.Name
        Comp_Country = Info.Country
        Comp_State = Info.State
        Comp_Add1 = Info.Add1
        Comp_Add2 = Info.Add2
        Comp_Add3 = Info.Add3
        Comp_Add4 = Info.Add4
        Comp_GSTIN = Info.GSTIN
        Comp_PAN = Info.PAN
        Comp_GSTType = Info.GSTType
        Comp_EnableGST = Info.EnableGST
        Comp_EnableCess = Info.EnableCess
        Comp_EnableACess = Info.EnableACess
        Comp_UTState = Info.UTState
        Comp_FYBegin = Info.FYBegin
        Comp_FYBegin_Roman = Info.FYBegin_Roman
        Comp_FirstFYDate = Info.FirstFYDate
        Comp_BooksFrom = Info.BooksFrom
        Comp_BooksFrom_Roman = Info.BooksFrom_Roman
        Comp_CompanyDateType = Info.CompanyDateType
        Comp_NepaliCompany = Info.NepaliCompany
        AccountSettings = Configuration.LoadConfigAccount()
        DefaultInfoSettings = Configuration.LoadConfigDefaultInfo()
        GstInfoSettings = Configuration.LoadConfigGSTInfo()
        InventorySettings = Configuration.LoadConfigInventory()
        StockValuationReport.DefaultText = IIf(InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty, "vchtype not in(12,13,26,27,30,31,32,36)", "vchtype not in(12,13,26,27,30,31,32,39,36)")
        HardwareSettings = Configuration.LoadConfigHardware()
        TdsTcsSettings.EnableTDS = Info.EnableTDS
        TdsTcsSettings.EnableTCS = Info.EnableTCS
        CurrentCompOpen = True
    End Sub
    Public Sub loadReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadColumnWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillColumnHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ApplyColumnLayout(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ProcessHeadersAndFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub RemoveExtraColumns(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Const Comp_CompDateType_AD As String = CompanyDateTypeAD
    ''' <summary>NumberToWords.FormatAmount as MixReport.loadonclickItemWiseGrpDateRangeSaleAnalysis reaches it through this module.</summary>
    Public Function xformatnumber(ByVal amount As Double, ByVal decimals As Double) As String
        Return NumberToWords.FormatAmount(amount, decimals)
    End Function
    ''' <summary>The row counter MixReport.loadPurchasePartyGroupWiseColumnarAutoconfigured steps its progress bar by.</summary>
    Public ReportSerialNo As Long
    ''' <summary>
    ''' The report flags and company values of this module as an object, the way the report files
    ''' reach them through it (AppGlobals.Session, AppGlobals.gv).
    ''' </summary>
    Friend ReadOnly Session As New StockValuationReport.ReportOptions
    Friend ReadOnly gv As StockValuationReport.ReportOptions = Session
    Public Function SaveDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>The parameter captions of the item group the sales quotation report (MixReport2.loadSalesQuotationdet) lists.</summary>
    Public parameter_BL As GALRAZO.ConfigurationInfo.udtInvParameterSetting
    ' The date type MixReport2 compares Comp_CompanyDateType with.
    Public Const RealDateType As String = CompanyDateTypeAD
End Module
