Public Class RecalculateBalance
    Dim sl As String = ""

    ''' <summary>
    ''' Looks up the Nepali date stored for a Gregorian date. It returns "" when the table has no
    ''' row for it.
    ''' </summary>
    Public Function GetNepaliDate(ByVal dated As DateTime) As String
        Dim date1 As String = ""
        ' The # marks make the value a date literal. Its text comes from the current culture's
        ' date format, so a match depends on the database reading that format the same way.
        Dim sql As String = "select NepaliDate from Nepalidate where Romandate = #" & dated & "#"

        Dim rs As ADODB.Recordset = AppContext.QueryExecutor2.RunNepaliSqlQueryReturn(sql)
        If rs.RecordCount > 0 Then
            date1 = rs.Fields("NepaliDate").Value
        End If
        GetNepaliDate = date1
    End Function
    ''' <summary>
    ''' Runs a read-only, forward-only query. DB 0 uses the company connection and any other value
    ''' uses Connection2.
    ''' </summary>
    Public Function RunSqlQueryReturn(ByRef SQLQuery As String, Optional ByRef DB As Integer = 1) As ADODB.Recordset
        On Error GoTo ErrorSub
        Dim rs As ADODB.Recordset

        rs = New ADODB.Recordset
        ' A client-side cursor makes RecordCount hold the real row count, which callers test
        ' before reading fields.
        rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        ' Logging happens before Open, so a query that fails is still written to the testing log.
        If SqlFormatter.IsActive = True Then
            SqlFormatter.WriteTestingLog(SQLQuery)
        End If
        If DB = 0 Then
            rs.Open(SQLQuery, Database.CompanyConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        Else
            rs.Open(SQLQuery, Database.Connection2, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        End If
        ' This is reached only when Open succeeds.
        RunSqlQueryReturn = rs
RunSqlQuery_ExitSub:
        Exit Function
' Any error skips the assignment above, so the caller receives Nothing with no message and must
' check for it before touching RecordCount.
ErrorSub:
        GoTo RunSqlQuery_ExitSub
    End Function
    ''' <summary>
    ''' Converts a Nepali date string in day, month, year order into the Gregorian date stored in
    ''' the Nepalidate table, returned as text.
    ''' </summary>
    Public Function SetNepaliDate_2_RomanDate(ByVal NepaliDate As String) As String
        Dim nepd As Long
        Dim nepm As Long
        Dim nepy As Long
        Dim romrtn As String
        Dim nepdt As String
        Dim splerr As String()
        Dim rs As New ADODB.Recordset

        ' The two added slashes make sure the split gives at least three parts, so index 2 always
        ' exists. For "15/04" the parts are "15", "04", "", "", and CLng of the empty year part
        ' still throws.
        nepdt = NepaliDate & "//"
        'DD/MM/YYYY
        splerr = nepdt.Split(New Char() {"."c, "/"c, "-"c, " "c})
        ' Any of dot, slash, dash or space separates the parts. For example, "15.04.2080" gives
        ' day 15, month 4, year 2080. Two separators in a row leave an empty part, which either
        ' fails the conversion or moves the fields out of place.
        nepy = CLng(splerr(2))
        nepm = CLng(splerr(1))
        nepd = CLng(splerr(0))
        ' Taking the latest RomanDate whose NepaliDay is at or below the given day means a day
        ' past the month's end resolves to the last day stored for that month. For example, day 32
        ' in a month stored up to day 30 gives day 30's date.
        Dim sstr As String = "SELECT top 1 RomanDate FROM Nepalidate where NepaliDay <= " & nepd & " and NepaliMonth = " & nepm & " and NepaliYear = " & nepy & "  order by Romandate desc  "
        rs = AppContext.QueryExecutor2.RunNepaliSqlQueryReturn(sstr)
        If rs.RecordCount > 0 Then
            ' The stored date becomes text through the current culture's date format.
            romrtn = rs.Fields("RomanDate").Value
        Else
            ' When no row matches (unknown month or year, or a day below the first stored day),
            ' the input text comes back unchanged, so the result is text either way.
            romrtn = NepaliDate
        End If
        SetNepaliDate_2_RomanDate = romrtn
    End Function

End Class
