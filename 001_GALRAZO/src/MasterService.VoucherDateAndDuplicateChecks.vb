' Looks up vouchers in tran1 by voucher type, series code and voucher number through the cache
' connection. The results give the date of the latest matching voucher, confirm that a voucher
' exists on a given date, or build a warning about a duplicate number. Each function opens a
' client-side ADO recordset over a TOP 1 query ordered by vchcode descending, so the newest match
' wins, then reads it and closes it. The date-range checks use a one-year window that starts at
' BooksFromDate and ends the day before its anniversary. A SeriesCode of 0 makes every function
' return its default at once, without querying.
Imports ADODB

Partial Public Class MasterService


    ''' <summary>
    ''' Returns the dated value of the newest voucher matching type, series and number. When no
    ''' books start date is given the search spans all dates; otherwise it is limited to that book
    ''' year. If nothing matches, the function returns the default Date value. DDMMType and
    ''' DDMMSeprator only matter on the unrestricted path with Nepali dates enabled.
    ''' </summary>
    Public Function GetLastDate_Series_D(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, ByVal VchNo As String, Optional ByRef DDMMType As Integer = 0, Optional ByRef DDMMSeprator As Integer = 0, Optional ByRef NepaliDate As Boolean = False, Optional ByRef CompanyDateType As String = "Roman Date", Optional ByRef BooksFromDate As Date = #12:00:00 AM#) As Date
        Dim tmpRs As RecordSet
        Dim tmpQry As String
        Dim tmpPostDate As Date
        ' A zero series code returns the default Date before any recordset is created, so the
        ' Close at the end is never reached with tmpRs unset.
        If SeriesCode = 0 Then Exit Function
        ' The default parameter value marks that no book year was supplied, so the search is not
        ' limited by date.
        If BooksFromDate = #12:00:00 AM# Then
            Dim tmpDttp As System.Guid
            tmpDttp = System.Guid.Parse("00000535-0000-0010-8000-00AA006D2EA4")
            tmpRs = New ADODB.Recordset
            ' A client-side cursor makes RecordCount report the real row count, which the check
            ' after Open relies on.
            tmpRs.CursorLocation = CursorLocationEnum.adUseClient
            ' Single quotes in VchNo are doubled so a number such as A'1 stays inside the SQL
            ' string literal. TOP 1 with vchcode descending keeps only the most recently coded
            ' match.
            tmpQry = "Select top 1 dated ,NepaliDate  from tran1 where [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'   order by vchcode desc"
            If tmpRs.State = 1 Then tmpRs.Close()
            tmpRs.Open(tmpQry, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If tmpRs.RecordCount > 0 Then
                tmpPostDate = tmpRs.Fields(0).Value


                GetLastDate_Series_D = tmpPostDate
                ' Both conditions must hold for the stored NepaliDate text to replace the
                ' Gregorian date. Otherwise the dated value set above is returned.
                If NepaliDate = True And CompanyDateType = "Nepali Date" Then

                    ' The NepaliDate column is read as text in year-month-day order, with
                    ' separators at positions 5 and 8. For 2080-05-12 the slices give day 12,
                    ' month 05 and year 2080, so this case yields 12-05-2080, which is implicitly
                    ' converted to the Date return type. Combinations outside 0 to 2 leave the
                    ' dated value in place.
                    If DDMMType = 0 And DDMMSeprator = 0 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 0 And DDMMSeprator = 1 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 9, 2) & "/" & Mid(tmpRs.Fields(1).Value, 6, 2) & "/" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 0 And DDMMSeprator = 2 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 9, 2) & "." & Mid(tmpRs.Fields(1).Value, 6, 2) & "." & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If

                    ' DDMMType 1 and 2 both place the month first, e.g. 05/12/2080 with separator
                    ' 1. Separators 0, 1 and 2 choose dash, slash and dot.
                    If DDMMType = 1 And DDMMSeprator = 0 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 1 And DDMMSeprator = 1 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "/" & Mid(tmpRs.Fields(1).Value, 9, 2) & "/" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 1 And DDMMSeprator = 2 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "." & Mid(tmpRs.Fields(1).Value, 9, 2) & "." & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If

                    If DDMMType = 2 And DDMMSeprator = 0 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 2 And DDMMSeprator = 1 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "/" & Mid(tmpRs.Fields(1).Value, 9, 2) & "/" & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If
                    If DDMMType = 2 And DDMMSeprator = 2 Then
                        GetLastDate_Series_D = Mid(tmpRs.Fields(1).Value, 6, 2) & "." & Mid(tmpRs.Fields(1).Value, 9, 2) & "." & Mid(tmpRs.Fields(1).Value, 1, 4)
                    End If


                End If
            End If
        Else
            ' Publishes the book year as two-digit years joined by a dash: a start year of 2023
            ' gives 23 and CDbl(23)+1, so 23-24.
            DatabaseHandles.TextValue8 = Mid(Year(BooksFromDate), 3, 2) & "-" & CDbl(Mid(Year(BooksFromDate), 3, 2)) + 1
            Dim tmpDttp As System.Guid
            Dim BooksEndDate As Date
            ' The book year ends one day before the anniversary of its start, e.g. 1 Apr 2023
            ' gives 31 Mar 2024. Both bounds are inclusive in the query.
            BooksEndDate = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))
            tmpDttp = System.Guid.Parse("00000535-0000-0010-8000-00AA006D2EA4")
            tmpRs = New ADODB.Recordset
            tmpRs.CursorLocation = CursorLocationEnum.adUseClient
            tmpQry = "Select top 1 dated ,NepaliDate  from tran1 where [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(BooksEndDate, 0, False) & " order by vchcode desc"
            If tmpRs.State = 1 Then tmpRs.Close()
            tmpRs.Open(tmpQry, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            ' Only the dated value is returned on this path; the date-format arguments are not
            ' consulted.
            If tmpRs.RecordCount > 0 Then
                tmpPostDate = tmpRs.Fields(0).Value
                GetLastDate_Series_D = tmpPostDate
            End If

        End If
        tmpRs.Close()


    End Function

    ''' <summary>
    ''' Checks whether a voucher with this type, series and number exists on exactly tmpDate. It
    ''' returns that voucher's date converted to text, or the literal NOVchFound when nothing
    ''' matches or SeriesCode is 0. Callers tell the two outcomes apart by comparing against that
    ''' sentinel.
    ''' </summary>
    Public Function GetCheckValidDate_ForModify(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, ByVal VchNo As String, Optional ByVal tmpDate As Date = #12:00:00 AM#) As String
        Dim tmpRs As RecordSet
        Dim tmpQry As String

        GetCheckValidDate_ForModify = "NOVchFound"

        If SeriesCode = 0 Then Exit Function

        Dim tmpDttp As System.Guid
        tmpDttp = System.Guid.Parse("00000535-0000-0010-8000-00AA006D2EA4")
        tmpRs = New ADODB.Recordset
        tmpRs.CursorLocation = CursorLocationEnum.adUseClient
        ' The date filter compares against a single literal produced by SqlFormatter, so the match
        ' is on one date rather than within the book year.
        tmpQry = "Select top 1 dated ,NepaliDate  from tran1 where [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "' and Dated = " & SqlFormatter.FormatDateLiteral(tmpDate, 0, False) & "  order by vchcode desc"
        If tmpRs.State = 1 Then tmpRs.Close()
        tmpRs.Open(tmpQry, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If tmpRs.RecordCount > 0 Then
            GetCheckValidDate_ForModify = tmpRs.Fields(0).Value

        End If
        tmpRs.Close()


    End Function
    ''' <summary>
    ''' Builds a warning when another voucher in the same book year already uses this type, series
    ''' and number. It returns an empty string when none does, when SeriesCode is 0, or when
    ''' TempDontallow is neither 0 nor 1. TempDontallow 0 phrases the message as a question asking
    ''' whether to continue; 1 states it flatly.
    ''' </summary>
    Public Function GetCheckDuplicateVch(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, ByVal VchNo As String, Optional ByRef ModVchcode As Long = 0, Optional ByRef TempDontallow As Long = 0, Optional ByVal BooksFromDate As Date = #12:00:00 AM#, Optional ByRef NepaliDate As Boolean = False) As String
        Dim tmpRs As RecordSet
        Dim tmpQry As String

        GetCheckDuplicateVch = ""


        If SeriesCode = 0 Then Exit Function
        Dim BooksEndDate As Date
        Dim tmpDttp As System.Guid
        tmpDttp = System.Guid.Parse("00000535-0000-0010-8000-00AA006D2EA4")
        tmpRs = New ADODB.Recordset
        tmpRs.CursorLocation = CursorLocationEnum.adUseClient
        ' Same inclusive one-year window as GetLastDate_Series_D: the start date plus a year,
        ' minus a day.
        BooksEndDate = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))
        ' Vchcode <> ModVchcode keeps the voucher being modified from counting as its own
        ' duplicate. The subquery fetches the party name from master1 for the voucher's v1 code
        ' and yields NULL when no row matches.
        tmpQry = "Select top 1 dated,NepaliDate ,(select name from master1 where code = tran1.v1) as VchParty ,vchno from tran1 where Vchcode <> " & ModVchcode & " and [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(BooksEndDate, 0, False) & "    order by vchcode desc"
        If tmpRs.State = 1 Then tmpRs.Close()
        tmpRs.Open(tmpQry, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If tmpRs.RecordCount > 0 Then
            If NepaliDate = False Then
                ' For voucher types 30, 36, 5 and 42 the message omits the party name, whether or
                ' not one was found.
                If MasterVchType = 30 Or MasterVchType = 36 Or MasterVchType = 5 Or MasterVchType = 42 Then
                    If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & " already exist. Do you want to Continue ?"
                    If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & " already exist."
                Else
                    ' A NULL party falls back to the message without a party clause, which differs
                    ' only by an extra space before the closing words.
                    If IsDBNull(tmpRs.Fields("VchParty").Value) = False Then
                        If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & " with Party : " & Trim(tmpRs.Fields("VchParty").Value) & " already exist. Do you want to Continue ?"
                        If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & " with Party : " & Trim(tmpRs.Fields("VchParty").Value) & " already exist."
                    Else
                        If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & "  already exist. Do you want to Continue ?"
                        If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy") & "  already exist."
                    End If
                End If
            ElseIf NepaliDate = True Then
                If MasterVchType = 30 Or MasterVchType = 36 Or MasterVchType = 5 Or MasterVchType = 42 Then
                    ' In Nepali mode the date shown is the NepaliDate text (field 1) rearranged to
                    ' day-month-year, so 2080-05-12 appears as 12-05-2080, instead of the
                    ' formatted dated column.
                    If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & " already exist. Do you want to Continue ?"
                    If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & " already exist."
                Else
                    If IsDBNull(tmpRs.Fields("VchParty").Value) = False Then
                        If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & " with Party : " & Trim(tmpRs.Fields("VchParty").Value) & " already exist. Do you want to Continue ?"
                        If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & " with Party : " & Trim(tmpRs.Fields("VchParty").Value) & " already exist."
                    Else
                        If TempDontallow = 0 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & "  already exist. Do you want to Continue ?"
                        If TempDontallow = 1 Then GetCheckDuplicateVch = "This Voucher No. : " & Trim(tmpRs.Fields("vchno").Value) & " , Dated : " & Mid(tmpRs.Fields(1).Value, 9, 2) & "-" & Mid(tmpRs.Fields(1).Value, 6, 2) & "-" & Mid(tmpRs.Fields(1).Value, 1, 4) & "  already exist."
                    End If
                End If
            End If


        End If
        ' Closes the recordset on every path past the series check, including when no duplicate
        ' was found.
        tmpRs.Close()


    End Function

End Class
