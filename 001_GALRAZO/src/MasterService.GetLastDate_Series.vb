' Finds the date of the latest voucher in tran1 that matches a voucher type, series and voucher
' number, and returns it as text in one of nine day/month/year layouts. It returns the marker
' "NOVchFound" when nothing matches. With a books-from date, the lookup is limited to the one-year
' window starting on that date, and a short year label is written into DatabaseHandles.TextValue8.
' When the caller and the company both select Nepali dates, the stored NepaliDate text is sliced
' and reordered instead of formatting the Roman date.
Imports ADODB

Partial Public Class MasterService

    ''' <summary>
    ''' DDMMType 0/1/2 picks day-first, month-first or year-first, and DDMMSeprator 0/1/2 picks '-',
    ''' '/' or '.'. Any other value leaves the marker in place even when a row is found. The ByRef
    ''' parameters are only read here.
    ''' </summary>
    Public Function GetLastDate_Series(ByVal MasterVchType As Integer, ByVal SeriesCode As Long, ByVal VchNo As String, Optional ByRef DDMMType As Integer = 0, Optional ByRef DDMMSeprator As Integer = 0, Optional ByRef NepaliDate As Boolean = False, Optional ByRef CompanyDateType As String = "Roman Date", Optional ByRef BooksFromDate As Date = Nothing) As String

        ' This marker is returned as-is when the series code is zero, when no row matches, or when
        ' the format codes fall outside 0–2.
        Dim strRefresh As String = "NOVchFound"
        ' Returning here, before any recordset exists, keeps the final Close from running against
        ' an unassigned rs.
        If SeriesCode = 0 Then Return strRefresh
        Dim rs As ADODB.Recordset
        ' Nothing for a Date is DateTime.MinValue, so leaving the optional argument out selects
        ' the unfiltered lookup.
        If BooksFromDate = Nothing Then
            rs = New ADODB.Recordset
            rs.CursorLocation = CursorLocationEnum.adUseClient
            ' TOP 1 with ORDER BY vchcode DESC takes the highest vchcode among matching rows.
            ' Single quotes in VchNo are doubled so the value stays inside the literal, e.g.
            ' O'Neil becomes 'O''Neil'.
            Dim strSQL As String = "Select top 1 dated ,NepaliDate  from tran1 where [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'   order by vchcode desc"
            If rs.State = 1 Then rs.Close()
            ' A client-side cursor is requested before opening, which lets RecordCount report the
            ' fetched row count.
            rs.Open(strSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rs.RecordCount > 0 Then
                Dim TodaysDate As Date
                TodaysDate = rs.Fields(0).Value
                ' Quoted separators are emitted literally rather than as the culture's date
                ' separator, e.g. 5 April 2023 with type 0 and separator 1 gives "05/04/2023".
                If DDMMType = 0 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("dd'-'MM'-'yyyy")
                If DDMMType = 0 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("dd'/'MM'/'yyyy")
                If DDMMType = 0 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("dd'.'MM'.'yyyy")
                If DDMMType = 1 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("MM'-'dd'-'yyyy")
                If DDMMType = 1 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("MM'/'dd'/'yyyy")
                If DDMMType = 1 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("MM'.'dd'.'yyyy")
                If DDMMType = 2 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("yyyy'-'MM'-'dd")
                If DDMMType = 2 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("yyyy'/'MM'/'dd")
                If DDMMType = 2 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("yyyy'.'MM'.'dd")
                ' This branch overwrites the Roman result. It assumes NepaliDate text holds the
                ' year at characters 1–4, the month at 6–7 and the day at 9–10, so "2080-01-15"
                ' with type 0 and separator 0 gives "15-01-2080". The comparison with "Nepali
                ' Date" is exact.
                If NepaliDate = True And CompanyDateType = "Nepali Date" Then
                    If DDMMType = 0 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "-" & Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 0 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "/" & Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 0 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "." & Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 9, 2) & "-" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 9, 2) & "/" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 9, 2) & "." & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 2 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "-" & Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 9, 2)
                    If DDMMType = 2 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "/" & Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 9, 2)
                    If DDMMType = 2 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "." & Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 9, 2)
                End If
            End If

        Else
            ' Because + binds tighter than &, the second two-digit year is added to 1 numerically
            ' before joining. A 2023 start gives "23-24", and 2099 gives "99-100".
            DatabaseHandles.TextValue8 = Mid$(Microsoft.VisualBasic.Year(BooksFromDate), 3, 2) & "-" & Mid$(Microsoft.VisualBasic.Year(BooksFromDate), 3, 2) + 1
            ' This is one year on, less a day: a 1 April 2023 start ends on 31 March 2024.
            Dim BooksFromtoDate As Date = DateAdd("d", -1, DateAdd("yyyy", 1, BooksFromDate))
            rs = New ADODB.Recordset
            rs.CursorLocation = CursorLocationEnum.adUseClient

            ' Both bounds are inclusive. The date literals come from SqlFormatter with the same
            ' arguments for start and end.
            Dim strSQL As String = "Select top 1 dated ,NepaliDate  from tran1 where [VchType] = " & MasterVchType & " and  [SeriesCode] = " & SeriesCode & "  and VchNo = '" & Replace(VchNo, "'", "''") & "'  and Dated >= " & SqlFormatter.FormatDateLiteral(BooksFromDate, 0, False) & " and Dated <= " & SqlFormatter.FormatDateLiteral(BooksFromtoDate, 0, False) & " order by vchcode desc"


            If rs.State = 1 Then rs.Close()
            rs.Open(strSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            ' Formatting from here is identical to the unfiltered branch; only the row selection
            ' differs.
            If rs.RecordCount > 0 Then
                Dim TodaysDate As Date
                TodaysDate = rs.Fields(0).Value
                If DDMMType = 0 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("dd'-'MM'-'yyyy")
                If DDMMType = 0 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("dd'/'MM'/'yyyy")
                If DDMMType = 0 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("dd'.'MM'.'yyyy")
                If DDMMType = 1 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("MM'-'dd'-'yyyy")
                If DDMMType = 1 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("MM'/'dd'/'yyyy")
                If DDMMType = 1 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("MM'.'dd'.'yyyy")
                If DDMMType = 2 And DDMMSeprator = 0 Then strRefresh = TodaysDate.ToString("yyyy'-'MM'-'dd")
                If DDMMType = 2 And DDMMSeprator = 1 Then strRefresh = TodaysDate.ToString("yyyy'/'MM'/'dd")
                If DDMMType = 2 And DDMMSeprator = 2 Then strRefresh = TodaysDate.ToString("yyyy'.'MM'.'dd")

                ' This uses the same character positions in NepaliDate as the unfiltered branch,
                ' and also replaces the Roman result.
                If NepaliDate = True And CompanyDateType = "Nepali Date" Then
                    If DDMMType = 0 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "-" & Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 0 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "/" & Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 0 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 9, 2) & "." & Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 9, 2) & "-" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 9, 2) & "/" & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 1 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 9, 2) & "." & Mid$(rs.Fields(1).Value, 1, 4)
                    If DDMMType = 2 And DDMMSeprator = 0 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "-" & Mid$(rs.Fields(1).Value, 6, 2) & "-" & Mid$(rs.Fields(1).Value, 9, 2)
                    If DDMMType = 2 And DDMMSeprator = 1 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "/" & Mid$(rs.Fields(1).Value, 6, 2) & "/" & Mid$(rs.Fields(1).Value, 9, 2)
                    If DDMMType = 2 And DDMMSeprator = 2 Then strRefresh = Mid$(rs.Fields(1).Value, 1, 4) & "." & Mid$(rs.Fields(1).Value, 6, 2) & "." & Mid$(rs.Fields(1).Value, 9, 2)
                End If
            End If
        End If
        ' rs has been assigned in both branches by this point, so the recordset is closed whether
        ' or not a row was found.
        If rs.State = 1 Then rs.Close()
        Return strRefresh
    End Function
End Class
