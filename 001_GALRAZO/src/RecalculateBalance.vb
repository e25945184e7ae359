Public Class RecalculateBalance
    Dim sl As String = ""

    ''' <summary>
    ''' Looks up the Nepali date stored for a Gregorian date. It returns "" when the table has no
    ''' row for it.
    ''' </summary>
    Public Function GetNepaliDate(ByVal dated As DateTime) As String
        Dim date1 As String = ""
        ' The # marks make the value a date literal; the month is spelled out so that day and
        ' month cannot be swapped.
        Dim sql As String = "select NepaliDate from Nepalidate where Romandate = #" & Format(dated, "dd-MMM-yyyy") & "#"

        Dim rs As ADODB.Recordset = AppGlobals.QueryExecutor.RunNepaliSqlQueryReturn(sql)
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
            rs.Open(SQLQuery, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
        Else
            rs.Open(SQLQuery, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenForwardOnly, ADODB.LockTypeEnum.adLockReadOnly)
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
        rs = AppGlobals.QueryExecutor.RunNepaliSqlQueryReturn(sstr)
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

    ''' <summary>The date of the row each ledger opens with, before any voucher (as an unset date is stored).</summary>
    Friend Shared ReadOnly OpeningDate As Date = AccountingVoucherUDT.ParamDate(Nothing)

    ''' <summary>
    ''' The accounts (tran2 TranType 0) and items (TranType 1) a voucher posts to, each with the
    ''' earliest date it moves on. Into, when given, gains them, keeping the earlier date.
    ''' </summary>
    Public Function LedgerMasters(ByVal VchCode As Long, Optional ByVal Into As Dictionary(Of Long, Date) = Nothing) As Dictionary(Of Long, Date)
        If Into Is Nothing Then Into = New Dictionary(Of Long, Date)
        Dim rs As ADODB.Recordset = Q("SELECT DISTINCT Mastercode1, Dated FROM Tran2 WHERE VchCode = ? AND TranType IN (0, 1)", VchCode)
        While Not rs.EOF
            If Not Into.ContainsKey(CLng(rs.Fields(0).Value)) OrElse rs.Fields(1).Value < Into(CLng(rs.Fields(0).Value)) Then Into(CLng(rs.Fields(0).Value)) = rs.Fields(1).Value
            rs.MoveNext()
        End While
        Return Into
    End Function

    ''' <summary>
    ''' Brings TB_AccountLedger and TB_StockLedger, the day-end balances the reports and the costing
    ''' read, up to date for each account or item of Masters from its date on: the rows from that
    ''' date are written again from tran2, going on from the balance of the last row before it, or
    ''' from an opening row dated OpeningDate. An account has a row a day it moves (MasterCode2 0):
    ''' credits in InAmt and InAmt2, debits in OutAmt (and, negative, in OutAmt2) and the balance
    ''' in BalAmt and BalAmt2, credit positive as tran2.v8; it opens with Master1.V12. An item has a
    ''' row a day per material centre (MasterCode2) and one over all its centres (MasterCode2 0),
    ''' from the lines that count in stock (v65): quantities in and out (v145 to v147), the value
    ''' in (v151) and out (at the average rate), the balances and the rate after them (Price); it
    ''' opens with MasterOpnItem.
    ''' </summary>
    Public Sub UpdateLedgers(ByVal Masters As Dictionary(Of Long, Date))
        For Each M As KeyValuePair(Of Long, Date) In Masters
            UpdateLedger(M.Key, If(M.Value < OpeningDate, OpeningDate, M.Value))
        Next
    End Sub

    Private Sub UpdateLedger(ByVal Code As Long, ByVal FromDate As Date)
        Dim Master As ADODB.Recordset = Q("SELECT MasterType, ParentGrp, V12, V55 FROM Master1 WHERE Code = ?", Code)
        Dim Centres As New List(Of Long) From {0}
        Dim rs As ADODB.Recordset
        Dim Bal(4) As Double, Flow(6) As Double
        Dim k As Integer
        Dim Opening As Boolean
        If Master.EOF Then Exit Sub
        If Master.Fields("MasterType").Value <> 6 Then
            Q("DELETE FROM TB_AccountLedger WHERE MasterCode1 = ? AND [Date] >= ?", Code, FromDate)
            rs = Q("SELECT TOP 1 BalAmt2 FROM TB_AccountLedger WHERE MasterCode1 = ? AND MasterCode2 = 0 AND [Date] < ? ORDER BY [Date] DESC", Code, FromDate)
            If rs.EOF Then
                Bal(0) = Num(Master.Fields("V12").Value)
                AccountRow(Code, Master, OpeningDate, 0, 0, Bal(0))
            Else
                Bal(0) = Num(rs.Fields(0).Value)
            End If
            rs = Q("SELECT Dated, SUM(IIF(V8 > 0, V8, 0)), SUM(IIF(V8 < 0, -V8, 0)) FROM Tran2 WHERE TranType = 0 AND Mastercode1 = ? AND Dated >= ? GROUP BY Dated ORDER BY Dated", Code, FromDate)
            While Not rs.EOF
                Bal(0) = Bal(0) + Num(rs.Fields(1).Value) - Num(rs.Fields(2).Value)
                AccountRow(Code, Master, rs.Fields(0).Value, Num(rs.Fields(1).Value), Num(rs.Fields(2).Value), Bal(0))
                rs.MoveNext()
            End While
            Exit Sub
        End If

        Q("DELETE FROM TB_StockLedger WHERE MasterCode1 = ? AND [Date] >= ?", Code, FromDate)
        rs = Q("SELECT Mastercode2 FROM Tran2 WHERE TranType = 1 AND Mastercode1 = ? UNION SELECT MasterCode2 FROM MasterOpnItem WHERE MasterCode1 = ?", Code, Code)
        While Not rs.EOF
            If Num(rs.Fields(0).Value) <> 0 Then Centres.Add(rs.Fields(0).Value)
            rs.MoveNext()
        End While
        For Each MC As Long In Centres
            ' Bal: quantity, alternate, sub, value, rate.
            rs = Q("SELECT TOP 1 BalQty, BalQtyAlt, BalQtySub, BalAmt, Price FROM TB_StockLedger WHERE MasterCode1 = ? AND MasterCode2 = ? AND [Date] < ? ORDER BY [Date] DESC", Code, MC, FromDate)
            Opening = rs.EOF
            If Opening Then rs = Q("SELECT SUM(V1), SUM(V2), SUM(V3), SUM(V4), IIF(SUM(V1) <> 0, SUM(V4) / SUM(V1), 0) FROM MasterOpnItem WHERE MasterCode1 = ? AND (MasterCode2 = ? OR ? = 0)", Code, MC, MC)
            For k = 0 To 4
                Bal(k) = Num(rs.Fields(k).Value)
            Next
            Array.Clear(Flow, 0, Flow.Length)
            If Opening Then StockRow(Code, MC, Master, OpeningDate, Flow, Bal)
            ' Flow: quantities in (main, alternate, sub), the value in, quantities out.
            rs = Q("SELECT Dated, SUM(IIF(V145 > 0, V145, 0)), SUM(IIF(V146 > 0, V146, 0)), SUM(IIF(V147 > 0, V147, 0)), SUM(IIF(V145 > 0, ABS(V151), 0)), SUM(IIF(V145 < 0, -V145, 0)), SUM(IIF(V146 < 0, -V146, 0)), SUM(IIF(V147 < 0, -V147, 0))" &
                   " FROM Tran2 WHERE TranType = 1 AND V65 <> 0 AND Mastercode1 = ? AND (Mastercode2 = ? OR ? = 0) AND Dated >= ? GROUP BY Dated ORDER BY Dated", Code, MC, MC, FromDate)
            While Not rs.EOF
                For k = 0 To 6
                    Flow(k) = Num(rs.Fields(k + 1).Value)
                Next
                ' Stock goes out at the average rate of what stood and what came in that day.
                If Bal(0) + Flow(0) <> 0 Then Bal(4) = (Bal(3) + Flow(3)) / (Bal(0) + Flow(0))
                For k = 0 To 2
                    Bal(k) = Bal(k) + Flow(k) - Flow(k + 4)
                Next
                Bal(3) = Bal(3) + Flow(3) - Flow(4) * Bal(4)
                StockRow(Code, MC, Master, rs.Fields(0).Value, Flow, Bal)
                If Bal(0) <> 0 Then Bal(4) = Bal(3) / Bal(0)
                rs.MoveNext()
            End While
        Next
    End Sub

    Private Sub AccountRow(ByVal Code As Long, ByVal Master As ADODB.Recordset, ByVal Dated As Date, ByVal Credit As Double, ByVal Debit As Double, ByVal Bal As Double)
        AccountingVoucherUDT.SaveRow("TB_AccountLedger", New Object() {"Date", Dated, "NepaliDate", "", "MonthID", Month(Dated), "MasterType", Master.Fields("MasterType").Value, "MasterCode1", Code, "MasterCode2", 0,
                "ParentCode", Master.Fields("ParentGrp").Value, "InAmt", Credit, "InAmt2", Credit, "OutAmt", Debit, "OutAmt2", -Debit, "BalAmt", Bal, "BalAmt2", Bal,
                "PrimaryGrp", Num(Master.Fields("V55").Value), "SubLedType", 0, "SubLedAcc", 0})
    End Sub

    ''' <summary>One TB_StockLedger row; the value out is the quantity out at the rate Bal(4).</summary>
    Private Sub StockRow(ByVal Code As Long, ByVal MC As Long, ByVal Master As ADODB.Recordset, ByVal Dated As Date, ByVal Flow() As Double, ByVal Bal() As Double)
        AccountingVoucherUDT.SaveRow("TB_StockLedger", New Object() {"Date", Dated, "NepaliDate", "", "MonthID", Month(Dated), "MasterType", 6, "MasterCode1", Code, "MasterCode2", MC, "ParentCode", Master.Fields("ParentGrp").Value,
                "InQty", Flow(0), "InQtyAlt", Flow(1), "InQtySub", Flow(2), "InAmt", Flow(3), "OutQty", Flow(4), "OutQtyAlt", Flow(5), "OutQtySub", Flow(6), "OutAmt", Flow(4) * Bal(4),
                "BalQty", Bal(0), "BalQtyAlt", Bal(1), "BalQtySub", Bal(2), "BalAmt", Bal(3), "Price", If(Bal(0) <> 0, Bal(3) / Bal(0), Bal(4))})
    End Sub

    Private Function Q(ByVal Sql As String, ByVal ParamArray Values() As Object) As ADODB.Recordset
        Return AccountingVoucherUDT.RunParamQuery(Sql, Values)
    End Function

    ''' <summary>A number read from a recordset; Null reads 0.</summary>
    Friend Shared Function Num(ByVal Value As Object) As Double
        If IsDBNull(Value) OrElse Value Is Nothing Then Return 0
        Return CDbl(Value)
    End Function

End Class
