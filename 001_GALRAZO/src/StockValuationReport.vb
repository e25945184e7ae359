Imports ADODB

Partial Module StockValuationReport
    ''' <summary>
    ''' These are module fields, so the whole program has one copy of each. Every report that reads
    ''' or writes VoucherSeriesConfig, InvParameterSetting, StockBalance or ParameterStockBalance
    ''' sees the last value any report stored there.
    ''' </summary>
    Public VoucherSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
    Public InvParameterSetting As GALRAZO.ConfigurationInfo.udtInvParameterSetting
    Public StockBalance As GALRAZO.MasterService.udtStkBalance
    Public ParameterStockBalance As GALRAZO.MasterService.udtParameterStkBalance
    Public DefaultText As String
    ''' <summary>
    ''' All five names are typed Object, because in VB.NET the As clause at the end of a Dim list
    ''' applies to every name in that list. CachedAmount, declared separately, is a Double.
    ''' </summary>
    Public CachedObject1, CachedObject2, CachedObject3, CachedObject4, CachedObject5 As Object
    Public CachedAmount As Double
    ''' <summary>
    ''' Each OptionN and VoucherTypeN constant holds its own number as its value. Code that compares
    ''' with the name and code that compares with the literal therefore behave alike, and
    ''' renumbering a constant changes every comparison that uses it.
    ''' </summary>
    Public Const Option1 As Integer = 1
    Public Const Option2 As Integer = 2
    Public Const Option3 As Integer = 3
    Public Const Option4 As Integer = 4
    Public Const Option5 As Integer = 5
    Public Const Option800 As Integer = 800
    Public Const Option801 As Integer = 801
    Public Const Option802 As Integer = 802
    Public Const Option803 As Integer = 803
    ''' <summary>
    ''' The voucher type series skips 13, 19, 22, 30 and 31, so no constant here names those
    ''' numbers. A comparison needing one of them has to use the literal.
    ''' </summary>
    Public Const VoucherType1 As Integer = 1
    Public Const VoucherType2 As Integer = 2
    Public Const VoucherType3 As Integer = 3
    Public Const VoucherType4 As Integer = 4
    Public Const VoucherType5 As Integer = 5
    Public Const VoucherType6 As Integer = 6
    Public Const VoucherType7 As Integer = 7
    Public Const VoucherType8 As Integer = 8
    Public Const VoucherType9 As Integer = 9
    Public Const VoucherType10 As Integer = 10
    Public Const VoucherType11 As Integer = 11
    Public Const VoucherType12 As Integer = 12
    Public Const VoucherType14 As Integer = 14
    Public Const VoucherType15 As Integer = 15
    Public Const VoucherType16 As Integer = 16
    Public Const VoucherType17 As Integer = 17
    Public Const VoucherType18 As Integer = 18
    Public Const VoucherType20 As Integer = 20
    Public Const VoucherType21 As Integer = 21
    Public Const VoucherType23 As Integer = 23
    Public Const VoucherType24 As Integer = 24
    Public Const VoucherType25 As Integer = 25
    Public Const VoucherType26 As Integer = 26
    Public Const VoucherType27 As Integer = 27
    Public Const VoucherType28 As Integer = 28
    Public Const VoucherType29 As Integer = 29
    Public Const VoucherType32 As Integer = 32
    Public Const VoucherType33 As Integer = 33
    Public Const VoucherType34 As Integer = 34
    Public Const VoucherType35 As Integer = 35
    Public Const VoucherType36 As Integer = 36
    Public Const VoucherType37 As Integer = 37
    Public Const VoucherType38 As Integer = 38
    Public Const VoucherType39 As Integer = 39
    Public Const VoucherType40 As Integer = 40
    Public Const VoucherType41 As Integer = 41
    Public Const VoucherType42 As Integer = 42
    Public Const VoucherType43 As Integer = 43
    Public Const VoucherType44 As Integer = 44
    Public Const VoucherType45 As Integer = 45
    Public Const VoucherType46 As Integer = 46
    Public Const VoucherType47 As Integer = 47
    Public Const VoucherType48 As Integer = 48
    Public Const VoucherType49 As Integer = 49
    Public Const VoucherType50 As Integer = 50
    Public Const VoucherType51 As Integer = 51
    Public Const VoucherType52 As Integer = 52
    Public Const VoucherType53 As Integer = 53
    Public Const VoucherType54 As Integer = 54
    Public Const VoucherType55 As Integer = 55
    Public Const VoucherType56 As Integer = 56
    Public Const VoucherType57 As Integer = 57
    Public Const VoucherType58 As Integer = 58
    Public Const VoucherType59 As Integer = 59
    Public Const VoucherType60 As Integer = 60
    Public Const VoucherType61 As Integer = 61
    Public Const VoucherType62 As Integer = 62
    Public Const VoucherType63 As Integer = 63
    ''' <summary>
    ''' The slot numbers run from 0 to 22 with 2, 8, 9 and 11 to 14 left out. ColumnCount (16) and
    ''' SlotCount (20) fill two places in that run, so they are plain constants like the slots, not
    ''' sizes computed from anything.
    ''' </summary>
    Public Const Slot0 As Integer = 0
    Public Const Slot1 As Integer = 1
    Public Const Slot3 As Integer = 3
    Public Const Slot4 As Integer = 4
    Public Const Slot5 As Integer = 5
    Public Const Slot6 As Integer = 6
    Public Const Slot7 As Integer = 7
    Public Const Slot10 As Integer = 10
    Public Const Slot15 As Integer = 15
    Public Const ColumnCount As Integer = 16
    Public Const Slot17 As Integer = 17
    Public Const Slot18 As Integer = 18
    Public Const Slot19 As Integer = 19
    Public Const SlotCount As Integer = 20
    Public Const Slot21 As Integer = 21
    Public Const Slot22 As Integer = 22
    ''' <summary>
    ''' The array is declared without bounds, so it is Nothing until some caller assigns or ReDims
    ''' it. Reading an element before that throws NullReferenceException.
    ''' </summary>
    Public OptionLabels() As String
    ''' <summary>The Nepali calendar date type (AppGlobals.CompanyDateTypeAD) under the names the reports compare Comp_CompanyDateType with.</summary>
    Public Const DateFormatTag As String = CompanyDateTypeAD
    ''' <summary>
    ''' Every constant from here to gLangFIN, and eDateType and AppDateType further down, is the
    ''' compile-time value CompanyDateTypeAD. Testing Comp_CompanyDateType against any of these
    ''' names is therefore one and the same test, and changing CompanyDateTypeAD changes all of them
    ''' at once.
    ''' </summary>
    Public Const NEPALI_DATE As String = CompanyDateTypeAD
    Public Const DateTypeInterval As String = CompanyDateTypeAD
    Public Const tCompanyDateType As String = CompanyDateTypeAD
    Public Const CompantDateType_English As String = CompanyDateTypeAD
    Public Const CompanyDateType_AccountingDate As String = CompanyDateTypeAD
    Public Const EngCalType As String = CompanyDateTypeAD
    Public Const benglishdate As String = CompanyDateTypeAD
    Public Const DateTypeShortShow As String = CompanyDateTypeAD
    Public Const EngDateFormat As String = CompanyDateTypeAD
    Public Const thisDateType As String = CompanyDateTypeAD
    Public Const GNYMD As String = CompanyDateTypeAD
    Public Const LocCountry As String = CompanyDateTypeAD
    Public Const BS_DateType As String = CompanyDateTypeAD
    Public Const CommonDate As String = CompanyDateTypeAD
    Public Const Comp_As_Financial As String = CompanyDateTypeAD
    Public Const CompanyDateTypeFinancial As String = CompanyDateTypeAD
    Public Const DisplayType_AsOnDateWise As String = CompanyDateTypeAD
    Public Const xBs As String = CompanyDateTypeAD
    Public Const AC As String = CompanyDateTypeAD
    Public Const gcDateTypeTillDate As String = CompanyDateTypeAD
    Public Const ShortCode As String = CompanyDateTypeAD
    Public Const SystemDateType As String = CompanyDateTypeAD
    Public Const CompDtTypeCurrDt As String = CompanyDateTypeAD
    Public Const GREGORIAN_DATE As String = CompanyDateTypeAD
    Public Const CalenderMiti As String = CompanyDateTypeAD
    Public Const CompBsDate As String = CompanyDateTypeAD
    Public Const MonthEndDateType As String = CompanyDateTypeAD
    Public Const gLangFIN As String = CompanyDateTypeAD

#Region "Report helpers"
    ' The names the inventory reports call their helpers by. Each hands on to the one helper that
    ' does the step: AppGlobals' ClearReportLabels, ApplyListViewStyle, LoadColumnWidths, FillListValues,
    ' ShowListTotal, GetBranchSeriesCodes and GetSubGroupCodes, or the group and month helpers
    ' below.

    ''' <summary>
    ''' The report globals of AppGlobals as the report files reach them through this module
    ''' (StockValuationReport.ReportOptions, ReportState, StockValuationReport.ReportVars). Each property reads, and
    ''' the stop flags also write, the AppGlobals field itself, so a stop set here is the one every
    ''' report loop checks and the company values are the ones the open company set.
    ''' </summary>
    Public NotInheritable Class ReportOptions
        ''' <summary>
        ''' The property is Shared, so ReportOptions.reportAbort and the same name reached through
        ''' ReportState or ReportVars are one property. The value itself lives only in
        ''' AppGlobals.reportAbort.
        ''' </summary>
        Public Shared Property reportAbort As Boolean
            Get
                Return AppGlobals.reportAbort
            End Get
            Set(ByVal value As Boolean)
                AppGlobals.reportAbort = value
            End Set
        End Property
        ''' <summary>
        ''' This is the same pass-through as reportAbort, for AppGlobals.tmpentercnt. Nothing here
        ''' resets it, so a value one report sets is still there for the next report until some code
        ''' sets it back.
        ''' </summary>
        Public Shared Property tmpentercnt As Boolean
            Get
                Return AppGlobals.tmpentercnt
            End Get
            Set(ByVal value As Boolean)
                AppGlobals.tmpentercnt = value
            End Set
        End Property
        ''' <summary>
        ''' From here down the properties are ReadOnly. Reports can read the open company's settings
        ''' through ReportOptions, but a change has to be made on the AppGlobals field itself.
        ''' </summary>
        Public Shared ReadOnly Property Comp_CompanyDateType As String
            Get
                Return AppGlobals.Comp_CompanyDateType
            End Get
        End Property
        Public Shared ReadOnly Property Comp_BooksFrom As Date
            Get
                Return AppGlobals.Comp_BooksFrom
            End Get
        End Property
        Public Shared ReadOnly Property Comp_BooksFrom_Roman As Date
            Get
                Return AppGlobals.Comp_BooksFrom_Roman
            End Get
        End Property
        Public Shared ReadOnly Property Comp_FYBegin As Date
            Get
                Return AppGlobals.Comp_FYBegin
            End Get
        End Property
        Public Shared ReadOnly Property Comp_Country As String
            Get
                Return AppGlobals.Comp_Country
            End Get
        End Property
        Public Shared ReadOnly Property Comp_GSTType As String
            Get
                Return AppGlobals.Comp_GSTType
            End Get
        End Property
        Public Shared ReadOnly Property Comp_EnableCess As Boolean
            Get
                Return AppGlobals.Comp_EnableCess
            End Get
        End Property
        Public Shared ReadOnly Property Comp_EnableACess As Boolean
            Get
                Return AppGlobals.Comp_EnableACess
            End Get
        End Property
        Public Shared ReadOnly Property Comp_UTState As Boolean
            Get
                Return AppGlobals.Comp_UTState
            End Get
        End Property
        ''' <summary>
        ''' TempSelectedAccount, TempSelectedItem and TempSelectedMC return AppGlobals' text as it
        ''' stands. GetStockValuation pastes TempSelectedMC straight into SQL IN lists, so it must
        ''' hold comma-separated centre codes whenever the SELECTED centre mode is used.
        ''' </summary>
        Public Shared ReadOnly Property TempSelectedAccount As String
            Get
                Return AppGlobals.TempSelectedAccount
            End Get
        End Property
        Public Shared ReadOnly Property TempSelectedItem As String
            Get
                Return AppGlobals.TempSelectedItem
            End Get
        End Property
        Public Shared ReadOnly Property TempSelectedMC As String
            Get
                Return AppGlobals.TempSelectedMC
            End Get
        End Property
        Public Shared ReadOnly Property ReportBranchName As String
            Get
                Return AppGlobals.ReportBranchName
            End Get
        End Property
        Public Shared ReadOnly Property ReportBranchGroup As String
            Get
                Return AppGlobals.ReportBranchGroup
            End Get
        End Property
    End Class
    ''' <summary>
    ''' New on a class with only Shared members gives an object with no state of its own. Member
    ''' access through ReportState or ReportVars compiles, with VB's instance-access-to-shared
    ''' warning, and reaches exactly the same Shared properties as the class name does.
    ''' </summary>
    Public ReadOnly ReportState As New ReportOptions
    Public ReadOnly ReportVars As New ReportOptions

    ''' <summary>The row counter and the series settings the delivery note register keeps here.</summary>
    Public Bar_StatusNo As Long
    Public udtOptionalWindowControl As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig

    ''' <summary>The decimals the reports read without a settings name.</summary>
    Public ReadOnly Property CurrencyDecimalPlace As Integer
        Get
            ' The value is read from AppGlobals on every access, so a change to the company's
            ' settings shows at once. QtyDecimal below works the same way for the quantity
            ' decimals.
            Return AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace
        End Get
    End Property
    Public ReadOnly Property QtyDecimal As Integer
        Get
            Return AppGlobals.InventorySettings.QtyDecimal
        End Get
    End Property

    ' Amounts and dates as NumberToWords.FormatAmount and SqlFormatter.FormatCompanyDate show them.
    Public Function Format_Decimal(ByVal amount As Double, ByVal decimals As Double) As String
        ' Format_Decimal, f8 and md make the same call, and decimals goes through as the Double it
        ' is given. Each returns FormatAmount's text, so any difference in display between them
        ' can only come from the arguments.
        Return FormatAmount(amount, decimals)
    End Function
    Public Function f8(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function md(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ToDater(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ''' <summary>
    ''' The codes of the groups named in GroupNames (item, material centre, account or cost centre
    ''' groups; several names comma-separated, by name or alias) and of every group under them at
    ''' any depth, each followed by a comma, for an IN list the caller closes with -1. A name no
    ''' group has adds nothing.
    ''' </summary>
    Public Function GroupCodeWithUnderGroup(ByVal GroupNames As String) As String
        ' Each found code is appended followed by one comma. A blank input, or names that match no
        ' group, therefore returns an empty string, and a caller that closes with -1 gets "IN
        ' (-1)".
        Dim Codes As String = ""
        ' Pending works as a first-in, first-out queue: codes are taken from the front and their
        ' children added at the back. A group's code is therefore written before the codes of the
        ' groups under it, level by level.
        Dim Pending As New List(Of Long)
        Dim rs As ADODB.Recordset
        ' Appending "" turns a Nothing argument into an empty string before Split. Split of an
        ' empty string gives one empty element, which the Trim test below skips.
        For Each GroupName As String In Split(GroupNames & "", ",")
            If Trim(GroupName) <> "" Then
                ' The name is bound twice, once against Name and once against Alias, so quotes
                ' inside a group name cannot break the SQL. Every master of types 1, 3, 5 or 10
                ' whose name or alias matches is queued. A group named twice in GroupNames is
                ' queued twice, and its subtree appears twice in the result.
                rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType IN (1, 3, 5, 10) AND (Name = ? OR Alias = ?)", New Object() {Trim(GroupName), Trim(GroupName)})
                Do Until rs.EOF
                    ' Field values are Object and are converted implicitly to Long as they enter
                    ' the List(Of Long).
                    Pending.Add(rs.Fields("Code").Value)
                    rs.MoveNext()
                Loop
            End If
        Next
        ' Each pass writes and removes the front code and queues that code's children. The loop
        ' ends once no queued code has children left to add.
        Do While Pending.Count > 0
            Codes = Codes & Pending(0) & ","
            ' Children are limited to the parent's own MasterType, so items and other masters that
            ' carry the group's code in ParentGrp are left out. For example, group 101 with
            ' sub-groups 205 and 206 and item 900 under it gives "101,205,206," with no 900.
            rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE ParentGrp = ? AND MasterType = (SELECT MasterType FROM Master1 WHERE Code = ?)", New Object() {Pending(0), Pending(0)})
            ' The front code is removed only after the query has used it for both parameters.
            ' Removing it first would bind the next queued code instead.
            Pending.RemoveAt(0)
            Do Until rs.EOF
                Pending.Add(rs.Fields("Code").Value)
                rs.MoveNext()
            Loop
        Loop
        Return Codes
    End Function
    ' The same list without the closing comma, for the callers that close the IN list themselves.
    Public Function GetCommaSeperatedString(ByVal GroupNames As String) As String
        ' TrimEnd removes every trailing comma, and since each code is followed by exactly one,
        ' that is only the last. For example, "101,205," becomes "101,205", and an empty result
        ' stays empty.
        Return GroupCodeWithUnderGroup(GroupNames).TrimEnd(","c)
    End Function
    ''' <summary>
    ''' pFindGroupsmc and MaterialCenterGroupCodes give the same text as GetCommaSeperatedString.
    ''' When no group matches they give an empty string, which a caller must guard against before
    ''' pasting it between the parentheses of an IN list.
    ''' </summary>
    Public Function pFindGroupsmc(ByVal GroupNames As String) As String
        Return GetCommaSeperatedString(GroupNames)
    End Function
    Public Function MaterialCenterGroupCodes(ByVal GroupNames As String) As String
        Return GetCommaSeperatedString(GroupNames)
    End Function
    ' Supplier and party groups are account groups (AppGlobals.GetSubGroupCodes).
    Public Function GroupAllGrpCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' VB picks the overload by arguments. A single string walks Master1 through
    ''' GroupCodeWithUnderGroup and keeps the trailing comma. Adding IsGroup hands the work to
    ''' AppGlobals.GetSubGroupCodes instead.
    ''' </summary>
    Public Function GroupAllGrpCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function AccountsGroupListByQuery(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function ConvertStringToModuleLevelAdv(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ' GroupCodeList and GetGroupCodeList take codes in AppGlobals; here they take group names.
    Private Function GroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Private Function GetGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function

    ''' <summary>
    ''' The first day of a month of the financial year the company is open in (Comp_FYBegin_Roman,
    ''' or the books-from date when that is unset). Month is a month's name ("April", "Apr") or a
    ''' date, whose own month is taken; a month before the year's first month falls in the next
    ''' calendar year.
    ''' </summary>
    Public Function conDate(ByVal Month As Object) As Date
        ' Nothing for a Date is the type's default value, the first day of year 1. An unset
        ' financial-year start is detected by that comparison and replaced with the books-from
        ' date.
        Dim YearStart As Date = AppGlobals.Comp_FYBegin_Roman
        If YearStart = Nothing Then YearStart = AppGlobals.Comp_BooksFrom_Roman
        ' A Date argument reaches GetMonthNo as date text. A result of 0 is treated as "not a
        ' month name", and the argument is then read as a date.
        Dim MonthNo As Integer = GetMonthNo(CStr(Month))
        ' On the date path the date's own year is kept, not the financial year. A date in month 6
        ' of year Y gives the first of month 6 in Y, whatever year the company is open in.
        If MonthNo = 0 Then Return DateSerial(Year(CDate(Month)), Microsoft.VisualBasic.Month(CDate(Month)), 1)
        ' Suppose the year starts in April of year Y. "Jan" gives month 1, which is below 4, so
        ' the result is the first of January in Y+1. "Apr" or any later month stays in Y.
        If MonthNo < Microsoft.VisualBasic.Month(YearStart) Then Return DateSerial(Year(YearStart) + 1, MonthNo, 1)
        Return DateSerial(Year(YearStart), MonthNo, 1)
    End Function
    ''' <summary>The last day of that month.</summary>
    Public Function conToDate(ByVal Month As Object) As Date
        ' AddMonths handles month lengths, so the result is the 30th, the 31st, or for February
        ' the 28th or the 29th in a leap year.
        Return conDate(Month).AddMonths(1).AddDays(-1)
    End Function
    ''' <summary>
    ''' The month's first day, and the first day of the month after it, as dd-MMM-yyyy text (for
    ''' "dated &gt;= #from#" and "dated &lt; #to#"); the first day as a SQL date literal.
    ''' </summary>
    Public Function FilterFromDateGet(ByVal Month As Object) As String
        ' The dd-MMM-yyyy pattern writes the month as an abbreviated name, which VB's Format takes
        ' from the current culture.
        Return Format(conDate(Month), "dd-MMM-yyyy")
    End Function
    Public Function FilterToDateGet(ByVal Month As Object) As String
        ' This gives the first day of the month after Month, for use as a strict "<" bound. Every
        ' row dated on the month's last day, at any time of day, falls inside the range.
        Return Format(conDate(Month).AddMonths(1), "dd-MMM-yyyy")
    End Function
    Public Function FilterStringGet(ByVal Month As Object) As String
        ' This is the same first day, as FormatDateLiteral writes it for pasting into SQL text
        ' such as get_date's condition.
        Return FormatDateLiteral(conDate(Month), 0, False)
    End Function
    ''' <summary>The SQL condition on dated for the months FromMonth to ToMonth, both whole.</summary>
    Public Function get_date(ByVal FromMonth As Object, ByVal ToMonth As Object) As String
        ' With the year starting in April, FromMonth "Apr" and ToMonth "Jun" give "dated >= first
        ' of April and dated < first of July", covering the three months whole. A ToMonth that
        ' falls earlier in the financial year than FromMonth gives an empty range.
        Return "dated >= " & FilterStringGet(FromMonth) & " and dated < " & FormatDateLiteral(conDate(ToMonth).AddMonths(1), 0, False)
    End Function
    ''' <summary>The number of the month a report filter names, and the name of month MonthNo.</summary>
    Public Function get_month(ByVal Month As String) As Integer
        Return GetMonthNo(Month)
    End Function
    Public Function get_month(ByVal MonthNo As Integer, ByVal Abbreviate As Boolean) As String
        Return GetMonthName(MonthNo, Abbreviate)
    End Function

    ''' <summary>A report filter's text as a row's Tag carries it, Nothing as blank.</summary>
    Public Function R14(ByVal Value As String) As String
        Return Value & ""
    End Function

    ''' <summary>
    ''' The material centre codes a stock report is narrowed to, for an IN list: ALL gives every
    ''' centre, ONE the centre MCName, GROUP the centres under the group MCGroup (or MCName when no
    ''' group is given), SELECTED the codes in SelectedMCs; "-1" when none match.
    ''' </summary>
    Private Function StockMCCodes(ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String) As String
        Dim Codes As String = ""
        Dim rs As ADODB.Recordset
        Select Case MCMode
            Case "ONE"
                ' The code is appended exactly as MasterName2Code returns it for master type 11.
                ' What an unknown centre name produces depends on that method.
                Codes = AppGlobals.MasterData.MasterName2Code(MCName, 11, 0) & ","
            Case "GROUP"
                ' A blank MCGroup makes MCName the group name. The group list ends in a comma, so
                ' "-1)" closes it: codes "40,41," become "ParentGrp IN (40,41,-1)", and no match
                ' gives "IN (-1)".
                rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 11 AND ParentGrp IN (" & GroupCodeWithUnderGroup(If(MCGroup = "", MCName, MCGroup)) & "-1)", New Object() {})
                Do Until rs.EOF
                    Codes = Codes & rs.Fields("Code").Value & ","
                    rs.MoveNext()
                Loop
            Case "SELECTED"
                ' Entries that are not numeric, including blanks between commas, are skipped, and
                ' CLng normalises the rest. For example, "7, 9,,x" gives "7,9,", and a fraction is
                ' rounded to a whole code.
                For Each Code As String In Split(SelectedMCs & "", ",")
                    If IsNumeric(Code) Then Codes = Codes & CLng(Code) & ","
                Next
            ' Case Else covers "ALL" and any other mode text, blank included, so an unrecognised
            ' mode lists every centre.
            Case Else
                rs = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 11", New Object() {})
                Do Until rs.EOF
                    Codes = Codes & rs.Fields("Code").Value & ","
                    rs.MoveNext()
                Loop
        End Select
        Return Codes & "-1"
    End Function

    ''' <summary>
    ''' An item's stock in the centres MCCodes, as the stock reports count it: its opening stock and
    ''' its stock lines (tran2 TranType 1) dated from FromDate (Nothing for the start) to ToDate,
    ''' leaving out orders, quotations and the sales and purchases that only adjust a challan.
    ''' Sign gives the lines taken: 0 all of them, 1 the inward, -1 the outward. Returns the main
    ''' quantity and the amount.
    ''' </summary>
    Private Function StockMovement(ByVal ItemCode As Long, ByVal MCCodes As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal Sign As Integer, ByRef Amount As Double) As Double
        Dim Qty As Double = 0
        ' MCCodes is pasted into the SQL as an IN list, so it must be a comma-separated list of
        ' numbers such as StockMCCodes returns. The item code and the dates go in as parameters.
        Dim Sql As String = "SELECT SUM(v145) AS Qty, SUM(v151) AS Amt FROM Tran2 WHERE TranType = 1 AND MasterCode1 = ? AND MasterCode2 IN (" & MCCodes & ")" &
            " AND VchType NOT IN (12,13,26,27,30,31,32,39,36) AND VchCode NOT IN (SELECT VchCode FROM Tran2 WHERE AdjRecType IN (25,8) AND VchType IN (9,2)) AND Dated <= ?"
        ' Parameters bind to the ? marks in order: the item code, then ToDate. FromDate's
        ' condition is appended after the ToDate condition, so its value must be added after
        ' ToDate, as Values.Add does.
        Dim Values As New List(Of Object) From {ItemCode, ToDate}
        ' Nothing means the Date default, so "from the start" is asked for by passing Nothing. In
        ' a single-line If, the statements joined by ':' all belong to the Then, so the condition
        ' and its value are added together or not at all.
        If FromDate <> Nothing Then Sql = Sql & " AND Dated >= ?" : Values.Add(FromDate)
        ' Inward and outward are decided by the sign of the main quantity v145. A line with a
        ' positive quantity is inward and a negative one outward, and a zero line is counted only
        ' when Sign is 0.
        If Sign > 0 Then Sql = Sql & " AND v145 > 0"
        If Sign < 0 Then Sql = Sql & " AND v145 < 0"
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery(Sql, Values.ToArray())
        ' SUM over no rows gives Null. Appending it to "" yields an empty string, which Val reads
        ' as 0, so an item with no lines gives 0 and amount 0.
        Qty = Val("" & rs.Fields("Qty").Value)
        Amount = Val("" & rs.Fields("Amt").Value)
        ' Opening stock from MasterOpnItem is added only for a from-the-start, all-lines request,
        ' that is a closing balance. Period, inward and outward requests count Tran2 lines alone.
        If FromDate = Nothing And Sign = 0 Then
            rs = AccountingVoucherUDT.RunParamQuery("SELECT SUM(v1) AS Qty, SUM(v4) AS Amt FROM MasterOpnItem WHERE MasterCode1 = ? AND MasterCode2 IN (" & MCCodes & ")", New Object() {ItemCode})
            Qty = Qty + Val("" & rs.Fields("Qty").Value)
            Amount = Amount + Val("" & rs.Fields("Amt").Value)
        End If
        Return Qty
    End Function

    ''' <summary>The value at cost (MasterService.ItemCostingValue) of an item's stock in the centres MCCodes on Dated.</summary>
    Private Function StockValue(ByVal ItemCode As Long, ByVal MCCodes As String, ByVal Dated As Date) As Double
        Dim Value As Double = 0
        ' Every code in the list is valued on its own and the values are summed. The "-1" that
        ' StockMCCodes always appends fails the > 0 test, so it adds nothing.
        For Each Code As String In Split(MCCodes, ",")
            If CLng(Code) > 0 Then Value = Value + AppGlobals.MasterData.ItemCostingValue(ItemCode, CLng(Code), Dated)
        Next
        Return Value
    End Function

    ''' <summary>
    ''' An item's stock for the stock status reports, as text split on ";": the closing quantity on
    ''' Dated (the opening plus the stock lines dated then or before) and, with WithAmount "Y", its
    ''' value at cost. With WithMovements, Dated starts a period that ends on ToDate: the closing
    ''' quantity (and value) is on ToDate, and the opening quantity on the day before Dated, the
    ''' inward and the outward quantities of the period follow, then with WithAmount their values.
    ''' MCMode, MCGroup, MCName and SelectedMCs pick the centres (StockMCCodes).
    ''' </summary>
    Public Function StockItemSelect(ByVal ItemCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        Dim MCCodes As String = StockMCCodes(MCMode, MCGroup, MCName, SelectedMCs)
        ' If() evaluates only the branch it returns, so CDate(ToDate) runs only when WithMovements
        ' is True. ToDate may be Nothing otherwise.
        Dim ClosingDate As Date = If(WithMovements, CDate(ToDate), Dated)
        ' Amt receives the amounts of the closing and opening quantity calls, and those amounts
        ' are not used. InAmt and OutAmt take the inward and outward line amounts, and OpnAmt the
        ' opening costing value.
        Dim Amt, OpnAmt, InAmt, OutAmt As Double
        ' The figures come out in a fixed order. With WithAmount "Y" and movements they are:
        ' closing qty; closing value; opening qty; inward qty; outward qty; opening value; inward
        ' amount; outward amount. Without movements the result is 2 figures, or 1 figure without
        ' "Y". Movements without "Y" give 4 figures.
        Dim Result As String = StockMovement(ItemCode, MCCodes, Nothing, ClosingDate, 0, Amt)
        If WithAmount = "Y" Then Result = Result & ";" & StockValue(ItemCode, MCCodes, ClosingDate)
        If WithMovements Then
            ' Outward lines carry negative quantities, so their sum is negated. Lines of -5 and -3
            ' sum to -8 and are reported as 8. The opening quantity is the closing balance on the
            ' day before Dated.
            Result = Result & ";" & StockMovement(ItemCode, MCCodes, Nothing, Dated.AddDays(-1), 0, Amt) & ";" &
                StockMovement(ItemCode, MCCodes, Dated, ClosingDate, 1, InAmt) & ";" & -StockMovement(ItemCode, MCCodes, Dated, ClosingDate, -1, OutAmt)
            ' Opening and closing values come from ItemCostingValue. The inward and outward values
            ' are the summed line amounts (v151), with the outward one made positive.
            OpnAmt = StockValue(ItemCode, MCCodes, Dated.AddDays(-1))
            If WithAmount = "Y" Then Result = Result & ";" & OpnAmt & ";" & InAmt & ";" & Math.Abs(OutAmt)
        End If
        Return Result
    End Function

    ''' <summary>
    ''' The same figures for an item group: the sums over the items (master type 6 that keep stock)
    ''' of the group and of every group under it.
    ''' </summary>
    Public Function StockGroupSelect(ByVal GroupCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        ' Totals is sized from the first item's figure count. Every item in one call is run with
        ' the same flags, so every item returns the same number of figures.
        Dim Totals() As Double = Nothing
        ' The group is found again by its name. Every group of master types 1, 3, 5 or 10 with
        ' that name or alias therefore adds its subtree, and only items with b18 = -1 are summed.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT Code FROM Master1 WHERE MasterType = 6 AND b18 = -1 AND ParentGrp IN (" & GroupCodeWithUnderGroup(AppGlobals.MasterData.MasterCode2Name(GroupCode)) & "-1)", New Object() {})
        Do Until rs.EOF
            ' Each item goes through StockItemSelect, so the centre list is rebuilt for every
            ' item, and each figure is text until CDbl reads it back.
            Dim Figures() As String = Split(StockItemSelect(rs.Fields("Code").Value, Dated, MCMode, MCGroup, MCName, SelectedMCs, WithAmount, WithMovements, ToDate), ";")
            If Totals Is Nothing Then ReDim Totals(Figures.Length - 1)
            For Index As Integer = 0 To Figures.Length - 1
                Totals(Index) = Totals(Index) + CDbl(Figures(Index))
            Next
            rs.MoveNext()
        Loop
        If Totals Is Nothing Then
            ' With no items the total is still a list of zeros of the size callers expect. For
            ' example, "Y" with movements gives 2 × 4 = 8 zeros, and "N" without movements gives
            ' 1.
            Dim Count As Integer = If(WithAmount = "Y", 2, 1) * If(WithMovements, 4, 1)
            ReDim Totals(Count - 1)
        End If
        Return Join(Array.ConvertAll(Totals, Function(Total) CStr(Total)), ";")
    End Function
    ''' <summary>
    ''' ClStock_Item2 and ClosingStockItemOnDateBatchWise take StockItemSelect's arguments and
    ''' return its text unchanged. ClStock_Group2 and ClosingStockLastYear below do the same for
    ''' StockGroupSelect and take a group code.
    ''' </summary>
    Public Function ClStock_Item2(ByVal ItemCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        Return StockItemSelect(ItemCode, Dated, MCMode, MCGroup, MCName, SelectedMCs, WithAmount, WithMovements, ToDate)
    End Function
    Public Function ClosingStockItemOnDateBatchWise(ByVal ItemCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        Return StockItemSelect(ItemCode, Dated, MCMode, MCGroup, MCName, SelectedMCs, WithAmount, WithMovements, ToDate)
    End Function
    Public Function ClStock_Group2(ByVal GroupCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        Return StockGroupSelect(GroupCode, Dated, MCMode, MCGroup, MCName, SelectedMCs, WithAmount, WithMovements, ToDate)
    End Function
    Public Function ClosingStockLastYear(ByVal GroupCode As Long, ByVal Dated As Date, ByVal MCMode As String, ByVal MCGroup As String, ByVal MCName As String, ByVal SelectedMCs As String, ByVal WithAmount As String, ByVal WithMovements As Boolean, ByVal ToDate As Object) As String
        Return StockGroupSelect(GroupCode, Dated, MCMode, MCGroup, MCName, SelectedMCs, WithAmount, WithMovements, ToDate)
    End Function

    ''' <summary>An item's closing stock value in one centre on Dated, at the company's costing method.</summary>
    Public Function ItemClosingStock(ByVal ItemCode As Long, ByVal Dated As Date, ByVal MCCode As Long, ByVal ExceptVchCode As Long) As Double
        Return AppGlobals.MasterData.ItemCostingValue(ItemCode, MCCode, Dated)
    End Function
    ''' <summary>ComputeItemValuation under the name the monthly summary values its closing stock by.</summary>
    Public Function Bal_ItemQtyFD(ByVal fromDate As String, ByVal toDate As String, ByVal valuationMethod As Integer, ByRef filters As System.Collections.ArrayList, Optional ByVal itemCode As Long = 0) As Object
        ' filters is passed on ByRef, so the caller's ArrayList is the one ComputeItemValuation
        ' receives, and any change it makes to the list's contents reaches the caller.
        Return ComputeItemValuation(fromDate, toDate, valuationMethod, filters, itemCode)
    End Function
    ''' <summary>The codes, comma-separated, of the items with stock lines dated from fromDate up to (not on) toDate.</summary>
    Private Function getItems(ByVal fromDate As String, ByVal toDate As String) As String
        Dim Codes As New List(Of String)
        ' DISTINCT lists each item once however many lines it has. fromDate and toDate are strings
        ' turned into dates by CDate, so they must be in a form the current culture's date parsing
        ' accepts. No matching lines returns an empty string.
        Dim rs As ADODB.Recordset = AccountingVoucherUDT.RunParamQuery("SELECT DISTINCT MasterCode1 FROM Tran2 WHERE TranType = 1 AND Dated >= ? AND Dated < ?", New Object() {CDate(fromDate), CDate(toDate)})
        Do Until rs.EOF
            Codes.Add(rs.Fields("MasterCode1").Value)
            rs.MoveNext()
        Loop
        Return Join(Codes.ToArray(), ",")
    End Function

    ''' <summary>The voucher type code of a voucher type a filter names (AppGlobals.GetVoucherTypeCode).</summary>
    Public Function cmd_ledg_nam(ByVal VoucherTypeName As String) As Integer
        Return GetVoucherTypeCode(VoucherTypeName)
    End Function
    ''' <summary>A figure read from a recordset field, Null as 0.</summary>
    Public Function getBundleCommaValueDoubleNew(ByVal Value As Object) As Double
        ' Val reads only the leading numeric part of the text, always with '.' as the decimal
        ' mark, so "12.5 kg" gives 12.5 and Null or text gives 0.
        Return Val("" & Value)
    End Function
    ''' <summary>The master service under the name the stock reports reach it by.</summary>
    Public ReadOnly MS As GALRAZO.MasterService = AppGlobals.MasterData
    ''' <summary>
    ''' The report name goes with the list to LoadColumnWidths, the same call as in the long
    ''' (ReportName, MastList) run further down.
    ''' </summary>
    Public Sub ListViewAlignment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Function BindParameter(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Function HeadAmt(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Function BuildFilterText(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Function BLANK_STRING(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Function getvalueinsql(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Sub Backend_Call_Footer_Header_Labels_Cursor_Clear(ByVal ParamArray Args() As Object)
        ' Args is already an Object array, so it goes to ClearReportLabels as that one array.
        ' Every ParamArray name in this run passes its arguments on in the same way and does
        ' nothing else.
        ClearReportLabels(Args)
    End Sub
    Public Sub BindReportHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Build_Report_Header(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub CLearLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub CMP_HEADER(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Calc_ArrayValue(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearMultiLine(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearReportHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearReportHeader_footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Clear_Report_Headings_Footings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Erase_Header_Footer(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FF3(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FillBlank1(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FillColumnChoicePositionsHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FillReportHeadFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FixHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FooterColumns(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FooterSettings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub GetHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Getresizefromdefault(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub IniTlead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadFooterHedderText(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadMultiHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub LoadReportHeaderFooterLable(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub MakeBlankReportHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ModuleWiseHeaderFooterLoad(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Re_Initialise_Labels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Refresh_Screen(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportFooterClear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportHeaderLableShow(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportHeaderPart(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportHeadingSizeDefault(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetFooterHeading(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetLables(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetReportConfig(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub RptHeadingUpdate(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Throw_Total_Footer_empty(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub initializeFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub loadfooterheader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub pClearHeaderFooterRowOnReportload(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub rfilldetails(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub BlankReportSpace(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportMatterClear(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' ListviewColumnSorter has three overloads. With a single ListView, VB prefers the ListView
    ''' overload over this ParamArray one, and with a report name and a list it picks the
    ''' LoadColumnWidths overload. This overload runs only for other argument lists.
    ''' </summary>
    Public Sub ListviewColumnSorter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    ''' <summary>
    ''' Each name in this run takes only the list and calls ApplyListViewStyle. Whichever name a
    ''' report calls, its list gets the same treatment.
    ''' </summary>
    Public Sub ApplyListviewheader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub BlankColITemFromLVD(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub CurLayout(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub DisableHeaderColumnClick(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub FillColmnHidden(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub FormatListview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub Formlistviewgridlines(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ListViewNumericCol(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ListviewColumnSet(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ListviewColumnSorter(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub MastListViewColumnReDesign(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub MergeRowCol(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub PrepareListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ResizeListview(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub Resize_ListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetCellDesign(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetColumnOrder(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetGridColumnOrder(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetHeads_tolist(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetListViewColor(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub WriteHeader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub disable_sorting(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub formReset(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub lvsetheader(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub typeHeadingUpdate(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' AutoSizeColumn, SetListViewWidth, SetListViewColor and ListviewColumnSorter also have an
    ''' overload that takes the report name first. With a name the call goes to LoadColumnWidths
    ''' instead of ApplyListViewStyle.
    ''' </summary>
    Public Sub SetListViewWidth(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub AutoSizeColumn(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ReportListviewHeight(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub SetListViewStyle(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    ''' <summary>
    ''' Each name in this run passes the report name and the list to LoadColumnWidths. The names
    ''' differ but the call they make does not.
    ''' </summary>
    Public Sub AddColumsToListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub AutoAdjustColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub AutoReadListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub AutoSizeColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub AutoWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub CREATE_LISTVIEW_SELECTED_COLUMNS(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub CreateTemp(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub CreateUserColSelFile(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub DB_ListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub DirAccess1(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub DrAdo(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillColumnHand(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillColumnsStr(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub FillUserColumnChoiceRep(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub GetProcessList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub Get_ListView_ColWidthAndAligenment(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub InitArray(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub Insert_listview_blankitem(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LVSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ListView_ColumnPositionHide_Before_Grid_Load(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ListviewColumnWidthSave(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadAgeingReport_Heading(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadLangCaptions(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListColumnWidths(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListViewSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadListviewcolumnwidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadMyListView(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub MastListData(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub MasterVisibleColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ReportCriteriaCheckStockAll(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub RestColWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SaveLastListViewColumnOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SelectListviewForMultipleGridLines(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetGridImageListOrder(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetListViewColumnOrderArray(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetToolTipForColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub TemplateReportHeaderToScreen(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub TitleRecordCnt(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub UpdateListViewWithCommaSeperatedValues(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub WriteFooterNew(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub getload(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub loadListViewHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub modListViewColumnSorter(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub pAddListHeaderImage(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub prepare_Productpartmast(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub setMasterListCollection(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub setRepTabs(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub setting_BackColorSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub writelog(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetListViewWidth(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetListViewColor(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ListviewColumnSorter(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub AddHeadingTotalColumns(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub colorarry(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetColumnToList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub getColumnSettings(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    ''' <summary>
    ''' Each name in this run hands the list and Cells to FillListValues. Whatever arrives in Flags
    ''' is not passed on.
    ''' </summary>
    Public Sub AddBlankSpaceListRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddDRTR1TomasterList1(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddDataToListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddInGrid(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddItemToListBox(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddItemToListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddLVItem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddListViewItems(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddLvwItemBS(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddRecordToListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddToList(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub AddToListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub Add_RowData(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub BlankParForOtherColm(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub Display(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub FillListviewRowImage(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub FillViewBackColor(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub InsertDataIntoListView(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub InsertItemintoListview(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub Insert_listview_Alternateitem(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub addrowinListviewNew(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub cleanChildItemstoMaster(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub fieldwithtype(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub funcAddMastRowByCode(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub refreshlin(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub PrintListview(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    ''' <summary>
    ''' Each name in this run returns the String array ShowListTotal returns for the list and
    ''' Totals, so a caller that keeps the result gets exactly that helper's output.
    ''' </summary>
    Public Function AddGridTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AddLastLine(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function Add_Grid_Footer_EditMode(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AddingTotal2(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AutoFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function BalanceColummTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function CalcTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function CaluculateTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function Display_TotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function FooterTotalStr(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function GTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function GetListViewTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function GrandTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ListviewTotalCalc(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function LoadTotalInListView(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function MasterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ModuleWiseSubTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function SetFooterValue4View1(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ShowFooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ShowReportTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ShowTotalFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function Store_Last(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function ThrowTotalOnFooterItemFromLVD(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function VISIBLECOLUMNTotalCHANGE(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function VchwiseFooterCalculation(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function WriteFinalFooters(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function WritefooterTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function funcUpdateListByTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function pGetFootervalues(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function printFooterTotals(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function totalingpurchase(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function WindowListviewDataLoadProcessFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' Each name in this run passes the branch name and IsGroup to GetBranchSeriesCodes and returns
    ''' its text unchanged. None of them quotes, trims or reformats the result.
    ''' </summary>
    Public Function ConnectionString_ForSelectedBranch_READONLY(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function GetBranchGrpName(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function GetFormatedString(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function GetRepItemWiseFor(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function QuotedStr(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function SeriesNameListForQuery(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function UnCheckSingleQuote(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function ValueFetchBranchList(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function findnameorcode(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function fn_singlequotes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function qrystring1(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function FormatName(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function BranchName2SeriesCodes(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    ''' <summary>
    ''' Each name in this run returns GroupCodeWithUnderGroup's text with its trailing comma. Group
    ''' 101 with sub-group 205 gives "101,205,", which a caller closes with -1 as "IN (101,205,-1)".
    ''' GetCommaSeperatedString gives the form without the comma.
    ''' </summary>
    Public Function ADOGetGroupList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function AccRemoveComma_set(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function AddQuotesToEachWords(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function BuildGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ClubGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ClubQueryWithSingleQuote(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ConvertArrayIntoString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ConvertMCArrayIntoString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function CreateGroupByList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function FindLeafNode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function FindUnderGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function FormatString_for_sql_In_Clause(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetGroupCodesStr(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetItemGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetItemGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetMCGroupCodes(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetParent(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetParent_2(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GroupCodeWithUnderGroupMC(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ItemGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ItemGrpCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function MCGroupCodeList(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function MCGrpCode(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function MasterGroup1(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function MultipleGroupFiltering(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function MultipleItemGroupFiltering(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function StringToQueryIN(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function ToaddCommasInReport(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funPrepareMCSubGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funPrepareSubGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funcGetGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funcGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funcMCGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function funcMasterGrpValueStore(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function getNewGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function getgrouplist(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function getmclist(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function pFindGroups(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function R8(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' This returns the codes of the named groups and of the groups under them, not the codes of
    ''' the items inside them.
    ''' </summary>
    Public Function ConvertStockGroupToItem(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function filterComma(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function filterCommaGroup(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function Compress(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' This is a second FormatName. With one String argument it walks the groups here, and with a
    ''' Boolean added it goes to GetBranchSeriesCodes instead.
    ''' </summary>
    Public Function FormatName(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function GetCommaSeperatedCodeString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function

    ' What the account, GST and parameter reports reach through StockValuationReport: the names
    ' below hand on to the helpers above and to AppGlobals, NumberToWords and SqlFormatter. Names
    ' those modules declare themselves (ProgressCounter, FormatCompanyDate, FormatQty ...) are
    ' reached without the StockValuationReport qualifier.
    Public Const eDateType As String = CompanyDateTypeAD
    Public Const AppDateType As String = CompanyDateTypeAD

    ''' <summary>The report row counters these reports keep here: AppGlobals.ProgressCounter.</summary>
    Public Property reccnt As Long
        Get
            ' reccnt and ProgressCount both read and write AppGlobals.ProgressCounter, so a count
            ' advanced through one name shows through the other and in AppGlobals.
            Return AppGlobals.ProgressCounter
        End Get
        Set(ByVal value As Long)
            AppGlobals.ProgressCounter = value
        End Set
    End Property
    Public Property ProgressCount As Long
        Get
            Return AppGlobals.ProgressCounter
        End Get
        Set(ByVal value As Long)
            AppGlobals.ProgressCounter = value
        End Set
    End Property

    ''' <summary>
    ''' The GST summary rows dated (voucher date, GSTSummary.Dated) or with an original voucher
    ''' date (GSTSummary.orgvchDate) from FromDate to ToDate, both included, as a condition.
    ''' </summary>
    Public Function VoucherDateFilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        ' Both ends are inclusive here, unlike get_date, which stops before the first day of the
        ' month after ToMonth. The dates are written by FormatDateLiteral with the same arguments
        ' as FilterStringGet.
        Return "Dated >= " & FormatDateLiteral(FromDate, 0, False) & " and Dated <= " & FormatDateLiteral(ToDate, 0, False)
    End Function
    Public Function OrgVoucherDateFilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return "orgvchDate >= " & FormatDateLiteral(FromDate, 0, False) & " and orgvchDate <= " & FormatDateLiteral(ToDate, 0, False)
    End Function
    Public Function cnsting(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>The days of a month, for interest spread over the days of the entry's month.</summary>
    Public Function HowManyDays(ByVal Year As Integer, ByVal Month As Integer) As Integer
        ' Year comes first here. Date.DaysInMonth throws ArgumentOutOfRangeException for a month
        ' outside 1 to 12, so HowManyDays(Y, 2) gives 28 or 29.
        Return Date.DaysInMonth(Year, Month)
    End Function
    ''' <summary>The financial year's first day as dd-MM-yyyy, which the ledgers compare with the books-from date.</summary>
    Public Function CurrentDateString() As String
        ' An unset financial-year start is the Date default, which this formats as "01-01-0001".
        ' The books-from fallback that conDate uses does not apply here.
        Return Format(AppGlobals.Comp_FYBegin_Roman, "dd-MM-yyyy")
    End Function
    ''' <summary>
    ''' These further ParamArray names also pass their arguments as one array to ClearReportLabels,
    ''' and the (ReportName, MastList) names after them go to LoadColumnWidths.
    ''' </summary>
    Public Sub SetHeaderFooterLabels(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ResetFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearTitles(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub setTopHeader(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub fillHeadFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub assignreportLableHeadings(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ReportComnSetup(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub MovHeader1(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Lbl_Visible_With_Text(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub FlushHeadingsandFooters(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub Feed_Column_In_ReportHead(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClearReportFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ClPermitment(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub AccountingPrintHeaderFooter(ByVal ParamArray Args() As Object)
        ClearReportLabels(Args)
    End Sub
    Public Sub ListSizesOnList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub tableformat(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub setlistviewHeadingsreportLables(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub get_liststatus(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub genReportData(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub funcLoadListViewColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub UserPermission(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetSelectedMasterForTempList(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub SetListViewTagValue(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ReportHeaderSub(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub MoveListHead(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ManualHeader(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub LoadReportCustomLabel(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub ListColSetting(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub GetReportLayoutManageColumn(ByVal ReportName As String, ByVal MastList As ListView)
        LoadColumnWidths(ReportName, MastList)
    End Sub
    Public Sub CustomListView(ByVal MastList As ListView)
        ApplyListViewStyle(MastList)
    End Sub
    Public Sub ReportMaxValueCalc(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Sub PrepareReportRow(ByVal MastList As ListView, ByVal Cells As Object, ByVal ParamArray Flags() As Object)
        FillListValues(MastList, Cells)
    End Sub
    Public Function setalign(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function SetMasterFooter(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    Public Function AvgTotal(ByVal MastList As ListView, ByVal Totals() As String) As String()
        Return ShowListTotal(MastList, Totals)
    End Function
    ''' <summary>
    ''' GetNumText, ItemQty, funFromateString and DblToStr return FormatAmount's text with the
    ''' decimals the caller passes. A quantity shown through ItemQty uses QtyDecimal only if the
    ''' caller passes that value.
    ''' </summary>
    Public Function GetNumText(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function ItemQty(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function funFromateString(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    Public Function DblToStr(ByVal amount As Double, ByVal decimals As Double) As String
        Return FormatAmount(amount, decimals)
    End Function
    ''' <summary>
    ''' The amount and the caption label go to FormatBalanceDrCr, and each name here returns that
    ''' text. DisplayAmountinWord and HtmlInrFormat return the same text as FFub.
    ''' </summary>
    Public Function FFub(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function ViewAmt(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function DisplayAmountinWord(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function ConvertToAmountString(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function ADAmt(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    Public Function HtmlInrFormat(ByVal amount As Double, ByVal Caption As Label) As String
        Return FormatBalanceDrCr(amount, Caption)
    End Function
    ''' <summary>
    ''' Each date name here returns FormatCompanyDate's text for the value. ConvertTo_Roman and
    ''' Date2Roman do no conversion of their own.
    ''' </summary>
    Public Function ConvertTo_Roman(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function modify_date_as_word(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2Roman(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CompDateToDisp(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CVarDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToAppDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DisplayFinDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function UDtoEngDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getSystemToFYDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetCurrentdtPeriod(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CVar8(ByVal BranchName As String, ByVal IsGroup As Boolean) As String
        Return GetBranchSeriesCodes(BranchName, IsGroup)
    End Function
    Public Function mlavel(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GetGroupSubGroupCode(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function ClientHierarchyForGroup(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    Public Function GetCode4MastersName2CodeInNBtw(ByVal GroupName As String, ByVal IsGroup As Boolean) As String
        Return GetSubGroupCodes(GroupName, IsGroup)
    End Function
    ''' <summary>
    ''' GCT takes a group code rather than a name and calls GetSubGroupCodes with that code alone.
    ''' </summary>
    Public Function GCT(ByVal GroupCode As Long) As String
        Return GetSubGroupCodes(GroupCode)
    End Function
    Public Function strGetMasterString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    Public Function strGetGroupString(ByVal GroupNames As String) As String
        Return GroupCodeWithUnderGroup(GroupNames)
    End Function
    ''' <summary>
    ''' ReportFilter1, GetVoucherDateFilter, GetVchDatefilter and GetWhereString filter on Dated,
    ''' and ReportFilter2 and the two names after it filter on orgvchDate. The two sets differ only
    ''' in the column compared.
    ''' </summary>
    Public Function ReportFilter1(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function GetVoucherDateFilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function GetVchDatefilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function GetWhereString(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return VoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function ReportFilter2(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return OrgVoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function GetPostingDatefilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return OrgVoucherDateFilter(FromDate, ToDate)
    End Function
    Public Function GetOrgVoucherDateFilter(ByVal FromDate As Date, ByVal ToDate As Date) As String
        Return OrgVoucherDateFilter(FromDate, ToDate)
    End Function
    ''' <summary>
    ''' Month comes first here, the reverse of HowManyDays, though all of them call
    ''' Date.DaysInMonth(Year, Month). Swapping the arguments of a call moves from one order to the
    ''' other, and a year value given as a month throws.
    ''' </summary>
    Public Function DaysInMonth(ByVal Month As Integer, ByVal Year As Integer) As Integer
        Return Date.DaysInMonth(Year, Month)
    End Function
    Public Function GETDAYSINMONTH(ByVal Month As Integer, ByVal Year As Integer) As Integer
        Return Date.DaysInMonth(Year, Month)
    End Function
    Public Function Hdys(ByVal Month As Integer, ByVal Year As Integer) As Integer
        Return Date.DaysInMonth(Year, Month)
    End Function
    ''' <summary>
    ''' This gives the same text as CurrentDateString, the financial year's first day as dd-MM-yyyy,
    ''' not today's date.
    ''' </summary>
    Public Function Get_FB_Main_STR() As String
        Return CurrentDateString()
    End Function
    Public Function Get_BranchAccountGroup(ByVal Value As String) As String
        Return R14(Value)
    End Function
    Public Function GetMonthNumber(ByVal Month As String) As Integer
        Return GetMonthNo(Month)
    End Function
#End Region

    ''' <summary>
    ''' Values an item group's stock. AccountCode is the group code, and ArrayCription is read by
    ''' position: (2) centre mode, (3) centre or centre group name, (4) the date, (5) the item name
    ''' column expression, (8) "N" to leave out MasterBundle rows, (9) the balance caption. ChkFrom
    ''' 0 values costs on the day before the date. Returns the text "quantity,rate,value".
    ''' </summary>
    Public Function GetStockValuation(AccountCode As Double, ChkFrom As Integer, ByRef ArrayCription As ArrayList) As Object
        Dim Dtp As Date
        Dim GTotDebit As Double
        Dim GTotCredit As Double
        Dim BTotDebit As Double
        Dim BTotCredit As Double
        Dim PTotalDebit As Double
        Dim PTotalCredit As Double
        Dim PPTotalDebit As Double
        Dim PPTotalCredit As Double
        ' TQty holds one item's movement quantity, read fresh for each inner row.
        Dim TQty As Double
        Dim Tempcode As Object
        Dim TempMasterName As Object
        Dim TempGrpName As Object
        Dim TempPGrpName As Object

        Dim OPStrTillDate As String
        ' Only the exact caption "Closing Bal." counts lines dated on the date itself. Any other
        ' text, a blank included, gives the strict form, so that balance stops before the date.
        If ArrayCription(9) = "Closing Bal." Then
            OPStrTillDate = " dated <= " & SqlFormatter.FormatDateLiteral(CDate(ArrayCription(4)), 0, False) & ""
        Else
            OPStrTillDate = " dated < " & SqlFormatter.FormatDateLiteral(CDate(ArrayCription(4)), 0, False) & ""
        End If
        If ChkFrom = 0 Then
            ' Dtp is set only here. With any other ChkFrom it stays the Date default and is not
            ' read, because the costing call then uses TNTillDate.
            Dtp = DateAdd(DateInterval.Day, -1, CDate(ArrayCription(4)))
        End If

        ' BTotDebit gathers the total quantity and PTotalCredit the total value. BTotCredit and
        ' PPTotalDebit act as 0/1 markers for whether the first item has been added. GTotDebit and
        ' GTotCredit stay 0 and only seed that first addition.
        GTotDebit = 0.0
        GTotCredit = 0.0
        BTotDebit = 0.0
        BTotCredit = 0.0
        PTotalDebit = 0.0
        PTotalCredit = 0.0
        PPTotalDebit = 0.0
        PPTotalCredit = 0.0
        Dim TempAmount As Double
        Dim TempPG1 As Double

        Dim vstr As String
        ' With the job-work transfer quantity setting on, 39 drops out of the excluded voucher
        ' types, so those lines count in every sum below. vstr is pasted unchanged into each stock
        ' query.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            vstr = "vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            vstr = "vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        'transfer item cost for jobworkin item transfer / jobworkout item transfer 
        Dim TNTillDate As Date
        ' This is the valuation date used for costing when ChkFrom is not 0. The same date from
        ' ArrayCription(4) also bounds the line queries through OPStrTillDate.
        TNTillDate = CDate(ArrayCription(4))

        ' ArrayCription(5) is pasted in as a SQL expression for the ItemName column. It should be
        ' built from the columns in the GROUP BY below, such as M1.Name, M1.alias or M1.printname,
        ' because a non-aggregated column outside the GROUP BY makes the query fail.
        Dim sqlstring As String = "select " & ArrayCription(5) & " as ItemName, code,mastertype,"
        sqlstring = sqlstring + " v25 as MRP ,sum(O1.v1) as MainOpeningStock, sum(O1.v2) as AltOpeningStock, sum(O1.v3) as SubOpeningStock, sum(O1.v4) as OpeningValue,"
        sqlstring = sqlstring + " (select m.name from master1 as m where m.code= M1.parentgrp) as ParentGrp,"
        sqlstring = sqlstring + " (select m.name from master1 as m where m.code= M1.v1) as mainUnit, "
        sqlstring = sqlstring + "(select a.name from master1 as a where a.code= M1.v4) as altUnit, "
        sqlstring = sqlstring + "(select s.name from master1 as s where s.code= M1.v8) as subUnit "
        sqlstring = sqlstring + " from master1 as M1 LEFT JOIN masteropnitem as O1 On M1.code=O1.mastercode1"
        ' The group code is turned into a name and back into the code list of the group and every
        ' group under it. The list's trailing comma is closed by "-1))".
        sqlstring = sqlstring + " where (M1.mastertype=6 and M1.b18=-1 and M1.parentgrp in (" & GetItemGroupCodeList(AppGlobals.MasterData.MasterCode2Name(CLng(AccountCode))) & "-1))"

        ' Only ONE, GROUP and SELECTED narrow the opening rows by centre. "ALL" or any other mode
        ' adds no condition, so openings from every centre are summed.
        If ArrayCription(2) = "ONE" Then
            sqlstring = sqlstring + " and (O1.mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ")"
        ElseIf ArrayCription(2) = "GROUP" Then
            Dim ss As String
            ' GetGroupCodeList here is this module's private one, which takes a centre group name
            ' and returns codes with a trailing comma. "-1" after it closes the list.
            ss = GetGroupCodeList(ArrayCription(3))
            sqlstring = sqlstring + " and (O1.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1))) "
        ElseIf ArrayCription(2) = "SELECTED" Then
            ' TempSelectedMC is pasted in as it stands. It must be a comma-separated list of
            ' centre codes, and an empty value leaves "in ()", which is not valid SQL.
            sqlstring = sqlstring + " and (O1.mastercode2 in (" & ReportOptions.TempSelectedMC & ")) "
        End If
        ' The GROUP BY gives one row per item. The opening sums gather the item's MasterOpnItem
        ' rows across whatever centres the filter kept.
        sqlstring = sqlstring + " group by  M1.Name,M1.code,M1.v25,M1.parentgrp,M1.v1,M1.v4,M1.v8,M1.mastertype,M1.alias,M1.printname"

        Dim TempDataRecorditems1 As ADODB.Recordset
        TempDataRecorditems1 = New ADODB.Recordset
        TempDataRecorditems1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

        ' Each pass handles one item of the group tree. Its movement query is built from the same
        ' centre mode and date bound as the openings.
        Do While Not TempDataRecorditems1.EOF

            Dim TempDataRecorditems As ADODB.Recordset
            Dim sqlstring1 As String
            ' "N" sums Tran2 stock lines only. Any other value also adds MasterBundle rows through
            ' UNION ALL and sums both.
            If ArrayCription(8) = "N" Then
                sqlstring1 = "select mainqty,altqty,subqty,tAmt from ("
                sqlstring1 = sqlstring1 + " select sum(v145) as mainqty, sum(v146) as altqty, sum(v147) as subqty, sum(v151) as tAmt "
                sqlstring1 = sqlstring1 + " from tran2"
                sqlstring1 = sqlstring1 + " where "
                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " mastercode1=" & TempDataRecorditems1("code").Value & ""
                End If
                ' AND binds tighter than OR in SQL. A voucher is left out if one of its rows has
                ' both an AdjRecType and a VchType in the first two lists, or if any of its rows
                ' is in one of the listed series.
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and " & OPStrTillDate & ""
                ' The centre condition here is applied to Tran2's mastercode2, matching the one
                ' applied to the openings, so movements and openings cover the same centres.
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(3))
                    sqlstring1 = sqlstring1 + " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If
                ' The inner select has no GROUP BY, so the derived table v holds exactly one row
                ' of sums. When no line matches, those sums are Null.
                sqlstring1 = sqlstring1 & ") as v"
            Else
                ' The outer SUM adds the Tran2 row and the MasterBundle row. For example, 30 from
                ' Tran2 and 5 from MasterBundle give mainqty 35. A Null on one side is ignored,
                ' and the result is Null only when both sides are Null.
                sqlstring1 = "select sum(mainqty1) as mainqty,sum(altqty1) as altqty,sum(subqty1) as subqty,sum(tAmt1) as tAmt from ("
                sqlstring1 = sqlstring1 + " select sum(v145) as mainqty1, sum(v146) as altqty1, sum(v147) as subqty1, sum(v151) as tAmt1"
                sqlstring1 = sqlstring1 + " from tran2"
                sqlstring1 = sqlstring1 + " where "

                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " mastercode1 in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " mastercode1=" & TempDataRecorditems1("code").Value & ""
                End If
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and trantype=1 and " & OPStrTillDate & ""
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mastercode2=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(3))
                    sqlstring1 = sqlstring1 + " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mastercode2 in (" & ReportOptions.TempSelectedMC & ") "
                End If
                sqlstring1 = sqlstring1 + " union all "
                sqlstring1 = sqlstring1 + " select sum(mainqty) as mainqty1, sum(altqty) as altqty1, sum(subqty) as subqty1, sum(GrdTag_GrdAmount) as tAmt1"
                sqlstring1 = sqlstring1 + " from masterbundle"
                sqlstring1 = sqlstring1 + " where "

                If TempDataRecorditems1("mastertype").Value = 5 Then
                    sqlstring1 = sqlstring1 & " griditemcode in(select code from master1 as m where m.parentgrp=" & TempDataRecorditems1("code").Value & ")"
                Else
                    sqlstring1 = sqlstring1 & " griditemcode=" & TempDataRecorditems1("code").Value & ""
                End If
                ' MasterBundle rows are filtered by the same voucher type, voucher exclusion and
                ' date conditions, but on griditemcode and mccode, and without a TranType
                ' condition.
                sqlstring1 = sqlstring1 & " and " & vstr & " and vchcode not in(select vchcode from tran2  where adjrectype in(25,8,10) and vchtype in(9,2,3,10)or SeriesCode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and " & OPStrTillDate & ""
                If ArrayCription(2) = "ONE" Then
                    sqlstring1 = sqlstring1 & " and mccode=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & ""
                ElseIf ArrayCription(2) = "GROUP" Then
                    Dim ss As String
                    ss = GetGroupCodeList(ArrayCription(3))
                    sqlstring1 = sqlstring1 + " and mccode in (select code from master1 where mastertype=11 and parentgrp in (" + ss & "-1)) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    sqlstring1 = sqlstring1 + " and mccode in (" & ReportOptions.TempSelectedMC & ") "
                End If
                sqlstring1 = sqlstring1 + ") v "
            End If

            TempDataRecorditems = New ADODB.Recordset
            TempDataRecorditems = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring1, 1)
            ' An aggregate with no GROUP BY always returns one row, so this loop runs once per
            ' item. The Null checks below turn empty sums into 0.
            Do While Not TempDataRecorditems.EOF
                'stock no bundle
                TempPG1 = 0.0
                If Not IsDBNull(TempDataRecorditems.Fields("mainqty").Value) Then
                    ' The movement quantity is taken as FormatQuantity gives it at the configured
                    ' quantity decimals.
                    TQty = FormatQuantity(TempDataRecorditems.Fields("mainqty").Value, AppGlobals.InventorySettings.QtyDecimal)
                Else
                    TQty = 0
                End If

                ' D1 and D2 come from the outer item row, so they are the item's opening quantity
                ' and value over the centres the filter kept.
                Dim D1, D2, TB As Double
                Dim CC As Double
                If Not IsDBNull(TempDataRecorditems1.Fields("MainOpeningStock").Value) Then
                    D1 = TempDataRecorditems1.Fields("MainOpeningStock").Value
                Else
                    D1 = 0
                End If

                If Not IsDBNull(TempDataRecorditems1.Fields("OpeningValue").Value) Then
                    D2 = TempDataRecorditems1.Fields("OpeningValue").Value
                Else
                    D2 = 0
                End If

                If Not IsDBNull(TempDataRecorditems.Fields("tAmt").Value) Then
                    TempAmount = NumberToWords.FormatAmount(TempDataRecorditems.Fields("tAmt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    TempAmount = 0
                End If

                ' TB is the item's quantity on hand, for example an opening of 10 plus movements
                ' of 15 gives 25. CC starts as the line amounts plus the opening value.
                TB = D1 + TQty
                CC = TempAmount + D2
                ' TB of 0 makes this a Double division by zero, which gives infinity or NaN rather
                ' than an exception. A negative rate is made positive and rounded to the item
                ' price decimals.
                TempPG1 = CC / TB
                If TempPG1 < 0 Then
                    TempPG1 = NumberToWords.FormatAmount(TempPG1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If

                Dim SqlstrBundle As String
                SqlstrBundle = ""
                ' This lists the centres of master type 11 with b1 = -1, narrowed by the same
                ' centre mode. "ALL" and any other mode keep every such centre.
                SqlstrBundle = "select code from master1 as m where m.mastertype=11 and m.b1=-1"
                If ArrayCription(2) = "ONE" Then
                    SqlstrBundle = SqlstrBundle & " and code=" & AppGlobals.MasterData.MasterName2Code(ArrayCription(3), 11, 0) & " "
                ElseIf ArrayCription(2) = "ALL" Then
                    SqlstrBundle = SqlstrBundle & " "
                ElseIf ArrayCription(2) = "GROUP" Then
                    ' The group list ends in a comma, so "- 1 )" closes it. SQL reads "- 1" as the
                    ' number -1.
                    SqlstrBundle = SqlstrBundle & " and parentgrp in (" & GetGroupCodeList(ArrayCription(3)) & "- 1 ) "
                ElseIf ArrayCription(2) = "SELECTED" Then
                    SqlstrBundle = SqlstrBundle & " and code in (" & ReportOptions.TempSelectedMC & ") "
                End If
                Dim TempBdlName2 As ADODB.Recordset
                TempBdlName2 = New ADODB.Recordset
                TempBdlName2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlstrBundle, 1)
                Dim amtB1 As Double
                Dim ItmB1 As Double
                ' prvCode is reset to -1 for each item, so the first centre below starts ItmB1
                ' afresh and does not add to the previous item's total.
                Dim prvCode As Long
                prvCode = -1
                If TempBdlName2.RecordCount > 0 Then

                    Do While Not TempBdlName2.EOF
                        ' Each listed centre adds its costing value for the item, on the day
                        ' before the date when ChkFrom is 0 and on the date otherwise. Centres 40
                        ' and 41 valued at 1200 and 300 make CC 1500.
                        If ChkFrom = 0 Then
                            amtB1 = AppGlobals.MasterData.ItemCostingValue(TempDataRecorditems1("code").Value, TempBdlName2("code").Value, Dtp)
                        Else
                            amtB1 = AppGlobals.MasterData.ItemCostingValue(TempDataRecorditems1("code").Value, TempBdlName2("code").Value, TNTillDate)
                        End If

                        ' Inside the loop the item code does not change, so after the first centre
                        ' every centre is added to ItmB1. CC always holds the running costing
                        ' total.
                        If prvCode <> TempDataRecorditems1("code").Value Then
                            ItmB1 = amtB1
                        Else
                            ItmB1 = ItmB1 + amtB1
                        End If
                        CC = ItmB1
                        prvCode = TempDataRecorditems1("code").Value
                        TempBdlName2.MoveNext()
                    Loop
                End If
                TempBdlName2.Close()
                ' When at least one centre was listed, the rate is recomputed from the costing
                ' total. With none, CC is still the line amounts plus the opening value.
                TempPG1 = CC / TB
                If TempPG1 < 0 Then
                    TempPG1 = NumberToWords.FormatAmount(TempPG1 * -1, AppGlobals.InventorySettings.ItemPriceDecimal)
                End If
                ' The first item sets the total quantity and the marker, and later items add to
                ' it. Items with quantities 25 and 13 give BTotDebit 38.
                If BTotCredit = 0 Then
                    BTotDebit = GTotDebit + TB
                    BTotCredit = 1
                Else
                    PTotalDebit = BTotDebit + TB
                    BTotDebit = PTotalDebit
                End If
                ' The first item's value starts the total, and each later value is added and the
                ' running total re-rounded to the currency decimals. Values 1500 and 400 give
                ' 1900.
                If PPTotalDebit = 0 Then
                    PTotalCredit = GTotCredit + CC
                    PPTotalDebit = 1
                Else
                    PPTotalCredit = PTotalCredit + CC
                    PTotalCredit = NumberToWords.FormatAmount(PPTotalCredit, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                TempDataRecorditems.MoveNext()
            Loop
            TempDataRecorditems.Close()
            TempDataRecorditems1.MoveNext()
        Loop
        TempDataRecorditems1.Close()
        ' The result is joined with commas as quantity, rate and value. Totals of 38 and 1900 give
        ' "38,50,1900".
        Tempcode = PTotalCredit '' STOCK IN VALUE
        ' With no quantity, the rate is 0.
        TempMasterName = If(BTotDebit <> 0, PTotalCredit / BTotDebit, 0) '' RATE
        TempGrpName = BTotDebit '' STOCK IN Qty
        TempPGrpName = TempGrpName & "," & TempMasterName & "," & Tempcode
        Return TempPGrpName
    End Function

End Module
