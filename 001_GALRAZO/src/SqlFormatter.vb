' Builds date text two ways: FormatDateLiteral turns a Date into a delimited literal to join into
' query text, and FormatCompanyDate turns it into the text a report shows. Nearly every other
' function forwards to one of these two under the names other files use. Where a name here is
' overloaded, the call's arguments decide: the three-argument form returns a query literal and the
' date-only form returns display text. FormatDateLiteral reads DatabaseHandles.TextValue9 to
' choose its delimiter, and FormatCompanyDate reads AppGlobals.Comp_NepaliCompany, so both depend
' on those being set before the first call. QuoteSqlString quotes text values for queries, and
' WriteTestingLog appends a query to a text file beside the program.
Imports System.IO

Module SqlFormatter
    ''' <summary>
    ''' A Structure value, so assigning Offset copies both bounds; as a module field it starts with
    ''' both at 0.
    ''' </summary>
    Public Offset As DoubleRange
    Public IsActive As Boolean

    ''' <summary>
    ''' Maps True to -1 and False to 0, the same values CInt gives for Visual Basic Booleans.
    ''' </summary>
    Public Function BooleanToInt(ByVal flag As Boolean) As Integer
        Dim result As Integer = 0
        If flag = True Then
            result = -1
        End If
        If flag = False Then
            result = 0
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns the date as a literal with a space on each side, ready to be joined into query text.
    ''' It is wrapped in # when DatabaseHandles.TextValue9 is "Acc_Model" and in single quotes
    ''' otherwise. The branches depend only on includeTime, that setting and the time of day in
    ''' value. Without includeTime only the day is written; with it, the time is written too.
    ''' </summary>
    Public Function FormatDateLiteral(ByRef value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Dim result As String = ""
        ' value is ByRef, so a direct caller's unset Date (DateTime.MinValue) is replaced with the
        ' date parsed from the literal below. The wrappers pass their own ByVal copy, so their
        ' callers keep MinValue.
        If DateTime.Compare(value, DateTime.MinValue) = 0 Then
            value = CDate("01-Apr-1900")
        End If
        If includeTime = False Then
            If DatabaseHandles.TextValue9 = "Acc_Model" Then
                ' dd-MMM-yyyy writes the month as a name abbreviation, so the literal does not
                ' depend on day-month order; the abbreviation comes from the current culture.
                result = " #" & Format(value, "dd-MMM-yyyy") & "# "
            Else
                result = " '" & Format(value, "dd-MMM-yyyy") & "' "
            End If

        ElseIf includeTime = True Then
            ' Each two-digit field is read as a number to test for any nonzero hour, minute or
            ' second; one second past midnight already counts as a time of day.
            If ((CDbl(Format(value, "HH")) > 0) Or (CDbl(Format(value, "mm")) > 0) Or (CDbl(Format(value, "ss")) > 0)) Then
                If DatabaseHandles.TextValue9 = "Acc_Model" Then
                    ' General Date writes the current culture's short date followed by the time.
                    result = " #" & Format(value, "General Date") & "# "
                Else
                    result = " '" & Format(value, "General Date") & "' "
                End If
            Else
                If DatabaseHandles.TextValue9 = "Acc_Model" Then
                    ' At exactly midnight, joining value with & turns the Date into text that CStr
                    ' writes without a time. The current clock time from Now, on a 12-hour clock
                    ' with AM/PM, is appended before Format runs, so the literal carries the time
                    ' the query was built.
                    result = " #" & Format(value & Format(Now, " hh:mm:ss tt"), "General Date") & "# "
                Else
                    result = " '" & Format(value & Format(Now, " hh:mm:ss tt"), "General Date") & "' "
                End If
            End If
        End If
        Return result
    End Function

    ' The names the report files call FormatDateLiteral by. Those also called with the date alone
    ' show it, as FormatCompanyDate does.
    Public Function as_date(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        ' The three-argument overloads have no defaults for style and includeTime, so a call with
        ' the date and one more argument matches neither overload of such a name; pass all three
        ' arguments to get the literal.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function as_date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function BuildDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function BuildDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CDate1(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDate1(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CDate2(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDate2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CDateFld(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' From here on, some names take style and includeTime as optional and have no date-only
        ' overload, so CDateFld(d) returns a query literal, not display text.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDateFmt(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDateToString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvDateDMY(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvDateDMY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDateValue(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvDateValue(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDateForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDateToString(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDateToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2Str(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Date2Str(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2String(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Date2String(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2StrQ(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Date2StrQuery(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateConversion(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateConversion(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateConvert(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateConvert(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' With includeTime left False, the hour, minute and second of value are dropped, and only the
    ''' day appears in the literal.
    ''' </summary>
    Public Function DateForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateSetting(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToSqlString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToSqlText(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToSqlValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToString(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateToStringFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToStringFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Format2SqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Format_Date(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Format_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateField(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateForDatabase(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateForQuery(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateReport(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateReport(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' includeTime defaults to False here as well, so the time is written only when the caller
    ''' passes True.
    ''' </summary>
    Public Function FormatDBDateTime(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatedDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatedDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatSqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function funcDateValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcFormatDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function funcGetDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcGetStartDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funGetDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function getDateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function getDateStr(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function getDateStr(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateString(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetSQLDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetSqlDate1(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetSQLDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetSysFormatDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetSysFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function LocalDate(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function LocalDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function MyDateFormat(ByVal value As Date, ByVal style As Integer, ByVal includeTime As Boolean) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function MyDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Save_Date(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDateFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDateText(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDateValue(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function

    ''' <summary>
    ''' A date as the company shows it: a Nepali company gets the Nepali date that NepaliDate.dds
    ''' holds for the day; other companies, and days it holds none for, get dd-MM-yyyy.
    ''' </summary>
    Public Function FormatCompanyDate(ByVal value As Date) As String
        Dim result As String = ""
        If AppGlobals.Comp_NepaliCompany Then
            ' The call reaches the member of a new RecalculateBalance instance, not the date-only
            ' GetNepaliDate wrapper later in this module, so it does not come back into
            ' FormatCompanyDate.
            result = New RecalculateBalance().GetNepaliDate(value)
        End If
        If result = "" Then
            ' In this pattern "-" is written literally, whatever the culture's date separator is.
            result = Format(value, "dd-MM-yyyy")
        End If
        Return result
    End Function

    ''' <summary>
    ''' The names come from MonthName, so they follow the current culture; abbreviate picks the
    ''' short form.
    ''' </summary>
    Public Function GetMonthName(ByVal month As Integer, Optional ByVal abbreviate As Boolean = False) As String
        Return MonthName(month, abbreviate)
    End Function

    ''' <summary>
    ''' The number of a month given by its name, full or short ("April" or "Apr"); 0 for any other
    ''' text.
    ''' </summary>
    Public Function GetMonthNo(ByVal name As String) As Integer
        For index As Integer = 1 To 12
            ' CompareMethod.Text ignores case, so "apr" matches as well. The names come from the
            ' current culture, so English text matches only under a culture with English month
            ' names; the first month whose full or short name equals the text wins.
            If StrComp(name, MonthName(index), CompareMethod.Text) = 0 Or StrComp(name, MonthName(index, True), CompareMethod.Text) = 0 Then
                Return index
            End If
        Next
        Return 0
    End Function

    ' The names the report files call FormatCompanyDate by.
    Public Function AD2BS(ByVal value As Date) As String
        ' These names take the date alone and return display text, which carries no quotes or #
        ' delimiters.
        Return FormatCompanyDate(value)
    End Function
    Public Function AD_date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ADDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function AltDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function as_bs(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function BritishDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ChangeDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CompDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertADToBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateToText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function EngToDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function fd(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FinancialDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatAltDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatCustomDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateEnglish(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatEnglishDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatLongDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatReportDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetAdDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetBSdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getDateForReport(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetEnglishDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetNepaliDate(ByVal value As Date) As String
        ' This module-level name returns FormatCompanyDate's text, so a non-Nepali company gets
        ' dd-MM-yyyy from it too.
        Return FormatCompanyDate(value)
    End Function
    Public Function GetReportDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Mydate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function NepaliDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function PrintDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ProperDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToAltDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToAltDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToAltDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToAlternateDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToCompanyDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToLocalDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function

    ''' <summary>
    ''' Wraps text in single quotes and doubles every apostrophe inside, so it's becomes 'it''s' and
    ''' each apostrophe in the value is read as part of the string.
    ''' </summary>
    Public Function QuoteSqlString(ByVal text As String) As String
        On Error GoTo ErrorHandler

        ' In Visual Basic a Nothing string compares equal to vbNullString and "", so this test
        ' holds for both, and the result is '' for either.
        If text = vbNullString Or Len(text) = 0 Then
            text = ""
        End If
        Return "'" & Replace(text, "'", "''") & "'"

' Reached only when an error is raised above, because the Return before it leaves the function
' first; the caller then gets "" rather than a quoted value.
ErrorHandler:
        Return ""
    End Function

    ''' <summary>
    ''' Appends one line to TestingQuery.txt in the program's folder: the current date and time as
    ''' CStr writes them, then " :" and the query. The file is created if missing, and any exception
    ''' is caught here, so a failed write raises nothing to the caller.
    ''' </summary>
    Public Sub WriteTestingLog(ByRef query As String)
        Try
            Dim writer As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(My.Application.Info.DirectoryPath & "\TestingQuery.txt", True)
            writer.WriteLine(Now & " :" & query)
            writer.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Two Double bounds; as a Structure it is copied on assignment, and a new one has both at 0.
    ''' </summary>
    Public Structure DoubleRange
        Dim Minimum As Double
        Dim Maximum As Double
    End Structure

    ''' <summary>
    ''' A text key and a text value, set together by the constructor; both properties can still be
    ''' reassigned afterwards.
    ''' </summary>
    Public Class StringPair
        Public Property Key As String
        Public Property Value As String

        ''' <summary>
        ''' A Sub in a class with no access modifier is Public in Visual Basic, so other files can
        ''' construct a pair directly.
        ''' </summary>
        Sub New(keyText As String, valueText As String)
            Key = keyText
            Value = valueText
        End Sub
    End Class
    Public Function funDateConvert(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' These names, declared after the helper types, return the quoted literal as well; where
        ' it matters, DatabaseHandles.TextValue9 picks # or quotes, not the name.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToDbFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcDateForQuery(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateForReports(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function trndate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvDateForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateSel(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function QueryDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateTimeSerial(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' style is handed on like every other argument; FormatDateLiteral picks its branches from
        ' includeTime, the delimiter setting and the time of day.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SQLFormatDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDateStringFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function EntryDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateConvert(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateConversion(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Getdate4Master(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatedSysDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function GetSQLDateTime(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Passing True for includeTime writes the time too, and a midnight value gets the current
        ' clock time instead.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDateToStrQuote(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function pGetDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDATEFUNC(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funEncloseDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvDateValForSQL(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Datesave(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcDateValueStore(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToLongString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ToSqlDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateQuote(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FB_HashSign(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' The delimiter is still chosen by DatabaseHandles.TextValue9 inside FormatDateLiteral, so
        ' this name gives single quotes whenever that setting is not "Acc_Model".
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' More names the account reports call FormatCompanyDate by.
    Public Function FormatDateFN(ByVal value As Date) As String
        ' The result is whatever FormatCompanyDate returns for the day; no name in this run adds a
        ' time or a delimiter.
        Return FormatCompanyDate(value)
    End Function
    Public Function Uae2IndDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function tmTrnDtTime(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetReportCentreDateFormate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateForDisp(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Format_Financial_Year(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FinancialYear(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function AccountingFinDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateDMY2MDY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CalDateMask(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function appDspl(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FinYearDateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2Text(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatViewDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ap(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateInFullStringFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatIndianDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertTextDateToFromDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CalenderDateToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvForeignDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date1ToString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetSmallDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ShDsp(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ReportFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getdatefrom(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date_Rsource(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getDateinStrBS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateToString2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function funcGetCompanyStartDateFY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertFormatDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertstringtoDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateAsShortDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function EntryDateDisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Convert_AD_2_BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function funcConvertSysDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FFD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function funcDateasperFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateFromate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function MonthEndDate_Text(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function EN21AD2BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToRomanDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateInAccountDisplayFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertToBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDateddmmyyyy2Human(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function VB6ADDateFormater(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function presentationAD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function as_old(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function AsOnDatePickers(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' FormatCompanyDate as the reports call it to show a date. The date type they compare
    ''' Comp_CompanyDateType with under this name is AppGlobals.CompanyDateTypeAD, declared in the
    ''' procedure that compares (Const BSDate As String = CompanyDateTypeAD).
    ''' </summary>
    Public Function BSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>
    ''' FormatDateLiteral under the names the reports build their date conditions with; being in
    ''' this module, FormatDateTime and [Date] are found before Visual Basic's own FormatDateTime and
    ''' the Date type.
    ''' </summary>
    Public Function FormatDateTime(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' style and includeTime default as in FormatDateLiteral, so a call with the date alone
        ' gives the day in dd-MMM-yyyy inside # or quotes.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ''' <summary>
    ''' Brackets let the keyword Date serve as this function's name; an unqualified call must
    ''' bracket it too.
    ''' </summary>
    Public Function [Date](ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ASDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FromDateFormat4SQL(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DTFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Roman2Eng(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>FormatDateLiteral called on the date itself (d.ToSqlDateString(0, False)).</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToSqlDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Visual Basic accepts extension methods only in a Module; the Date the method is called
        ' on arrives here as value.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DBFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' The names the pending order, challan and job work reports (MixReport2) build their date
    ' conditions with (funChangeDateFromat also with the date alone).
    Public Function DateToSqlNum(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Because style and includeTime are optional here, MixReport2 calls that pass the date
        ' alone still get a quoted literal from these names.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function pub_GetDateConditionString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funChangeDateFromat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FindBetweenDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcjulianstartdate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ISODateTime(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Convert2YMD(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDateSQL(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateConvFunction(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvServerDateToBDEDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDateToStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcToGetDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function convertdatevariable(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateScript(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function universalDateFun(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Cdate2SqlDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function cDateNum2(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function toLongDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CalFromDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Date2StringInvCommaY(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDateSt(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function SqlDateFunc(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatTextForSql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateSaveFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function by_DateClause(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateSeperator(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' The names the pending order, challan and job work reports (MixReport2) show a date by.
    Public Function DateMitiSetup(ByVal value As Date) As String
        ' Each of these names is a direct FormatCompanyDate call, so for the same date they all
        ' give the same text.
        Return FormatCompanyDate(value)
    End Function
    Public Function StrDateFunc(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Anni2Bsdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ASharp(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function mGetDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetCustomDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertToAltDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function datefinyear(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Convert2Dmy(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CDateMDY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDateForDisplay(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvServerDateTimeToDisplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function BsToEn(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ADDateToBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function StartOf(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function gobjInitMain(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateToCompanyFormat(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Date2StrDMY(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDateG2N(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getMisDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvGregorianToTamil(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function pub_GetDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ' The names MixReport2's pending job work, order, quotation and returnable reports call FormatDateLiteral by.
    Public Function dateDBformat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Names in this run alternate between the two targets: those with optional style and
        ' includeTime build query literals, and those with the date alone show it.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funConvertADBSDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateSQLServer(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function change_ACC_Date(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateToText(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function StrFromDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDateMtoC(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertToCompanyDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDate2SqlStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function as_ConvertToRegionalDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ADJustDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Format2Local(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Get_DateForDB(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateToCalendarString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function LTF_wide_format(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CBGDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ENG2INTDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DisplayDate2(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CreateDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Convert_AD2BS(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Format_Date_MDY(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateDMY(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function Date2Sql(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateTimeForQry(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDateToSqlFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateFilter(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function PlainSQLDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function AmtStrDBFormat(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' Takes a Date, not an amount, and returns FormatDateLiteral's delimited text.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FindDateClauseNew(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function ConvertDate2VoucherDate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CalendarColumn2(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function vchknowDateStr(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function funcStringForDBDateSR(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FormatDateQid(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function CDDate1(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function DateString2FullAccessDateString(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    Public Function FromDateStore(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        Return FormatDateLiteral(value, style, includeTime)
    End Function
    ' The names those reports call FormatCompanyDate by.
    Public Function ENG2DMY(ByVal value As Date) As String
        ' As display text, the results of these names do not depend on DatabaseHandles.TextValue9.
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDatecToM(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToLocalDateText(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertDate2Str(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function get_DateINYMD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FormatDateVAT(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function AD2MD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getDateVal(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function getDateConversion(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToCustomDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetFinancialDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GreToFy(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function gGregorianToPersian(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateFromulate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateEngBs(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToBsDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Ch_Year(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvertD2BK(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GetDateFormatString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function Ent_Dt(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function CTODATE(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function FININGdate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function OnlyDateEnglish(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function GRegDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DateString2FormatedMixDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ConvDateDMY_AD(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function DiplayDate(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    Public Function ToDateString(ByVal value As Date) As String
        Return FormatCompanyDate(value)
    End Function
    ''' <summary>A filter's date text as the date it names, for FormatDateLiteral (AmtStrDBFormat).</summary>
    Public Function AmtStrMDY(ByVal value As Object) As Date
        ' CDate reads text under the current culture, so the order of day and month follows that
        ' culture; text it cannot read raises InvalidCastException.
        Return CDate(value)
    End Function
    Public Function DBDateFormate(ByVal value As Date, Optional ByVal style As Integer = 0, Optional ByVal includeTime As Boolean = False) As String
        ' The module's last query-literal name only forwards, so every rule for date literals is
        ' kept in FormatDateLiteral.
        Return FormatDateLiteral(value, style, includeTime)
    End Function
End Module
