' Looks up address lines, credit days and a credit limit from MASTER1 for the party or account
' tied to a voucher, and returns each one as a string for printing. Every function builds a SQL
' string, closes the shared CacheRecordset if it is open, and reopens it on CacheConnection. Each
' call therefore replaces whatever the previous call left in that recordset, so a caller must use
' a result before making the next call. The address functions take one of two routes: a nonzero
' voucher code finds the master code through TRAN1 or TRAN2, while a zero voucher code reads
' ItemCode from BulkUBCPrint by serial number and looks that code up in MASTER1. Only the first
' returned row is read, and a missing row or a null first column gives an empty string.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' First party address line, built by joining MASTER1 columns t2 and t3 with one space. The
    ''' voucher code chooses the source: a nonzero code goes through TRAN1, and zero goes through
    ''' BulkUBCPrint using TMPSRNO.
    ''' </summary>
    Public Function Party_Add_2Line_Line1(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            ' The subquery returns V1 from every TRAN1 row of the voucher. If that yields several
            ' codes, only whichever MASTER1 row comes first is used below.
            CN = "SELECT t2,t3 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            ' Closing first is needed because ADO raises an error when Open is called on a
            ' recordset that is already open. It also discards the result of any earlier lookup
            ' that shared this recordset.
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            ' Only the first column is tested for null, so a row whose t2 is null returns "" even
            ' when t3 holds text. Example: t2 "Block A" and t3 "Sector 5" give "Block A Sector 5".
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
            Return ""
        Else
            Dim ItemCode As Long
            ' With no voucher, the BulkUBCPrint row for this serial number supplies the master
            ' code instead.
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ' ItemCode stays 0 when BulkUBCPrint has no row for the serial number or its ItemCode
            ' is null, so the next query then looks up CODE 0.
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' Example: TMPSRNO 7, whose BulkUBCPrint row holds ItemCode 15, produces "SELECT t2,t3
            ' FROM MASTER1 WHERE CODE IN (15) ".
            CN = "SELECT t2,t3 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' Same first-row, first-column rule as the voucher route, so both routes return "" in
            ' the same cases.
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Second party address line. It takes the same two routes as Party_Add_2Line_Line1 but joins
    ''' t4 and t5 with one space.
    ''' </summary>
    Public Function Party_Add_2Line_Line2(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t4,t5 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' The fallback keeps the 0 code when no item is found, which matches the behaviour of
            ' the first-line function.
            CN = "SELECT t4,t5 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value & " " & CacheRecordset.Fields(1).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns t4 alone, the same value that forms the first half of Party_Add_2Line_Line2.
    ''' </summary>
    Public Function Party_Add_Line3(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            ' The field value is returned directly and converted to the String return type. A null
            ' t4 is caught before this and gives "".
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            CN = "SELECT t4 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns t5 alone, the value that forms the second half of Party_Add_2Line_Line2. Both routes
    ''' and the empty-string cases match Party_Add_Line3.
    ''' </summary>
    Public Function Party_Add_Line4(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            CN = "SELECT t5 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' The account address lines read the master through TRAN2 instead of TRAN1. A row counts only
    ''' if its trantype is 0 and it matches both the voucher code and the serial number, so TMPSRNO
    ''' picks one detail line of the voucher. Line1 to Line4 return t2, t3, t4 and t5 respectively,
    ''' each on its own.
    ''' </summary>
    Public Function Account_Add_Line1(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            ' Example: voucher 120 with srno 3 gives the subquery "SELECT mastercode1 FROM TRAN2
            ' WHERE trantype=0 and VCHCODE=120 and srno=3".
            CN = "SELECT t2 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            ' When the voucher code is zero, the fallback is identical to the party functions. A
            ' party line and an account line for the same serial number then read the same MASTER1
            ' row.
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' Under the fallback the serial number is used only to find ItemCode. The trantype and
            ' srno filters of the voucher route do not apply here.
            CN = "SELECT t2 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns t3 of the TRAN2 account, found by the same trantype 0, voucher and serial-number
    ''' filter as Account_Add_Line1.
    ''' </summary>
    Public Function Account_Add_Line2(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t3 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' Example: ItemCode 15 queries "SELECT t3 FROM MASTER1 WHERE CODE IN (15) ". A null t3
            ' gives "".
            CN = "SELECT t3 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""

        End If
    End Function
    ''' <summary>
    ''' Returns t4 of the TRAN2 account, using the same two routes as the other account lines.
    ''' </summary>
    Public Function Account_Add_Line3(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t4 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and  VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' If no BulkUBCPrint row is found, this looks up CODE 0 and returns "" unless such a
            ' master row exists.
            CN = "SELECT t4 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns t5 of the TRAN2 account, the last of the four single-column account lines.
    ''' </summary>
    Public Function Account_Add_Line4(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        If TMPVCHCODE <> 0 Then
            CN = "SELECT t5 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and VCHCODE=" & TMPVCHCODE & " and srno=" & TMPSRNO & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Dim CN1 As String = ""
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        Else
            Dim ItemCode As Long
            CN = "select ItemCode from BulkUBCPrint where SrNo=" & TMPSRNO & ""
            Dim tmplrs As ADODB.Recordset
            tmplrs = New ADODB.Recordset
            tmplrs = QueryExecutor.RunTmpSqlQueryReturn(CN, 1)
            ItemCode = 0
            If tmplrs.RecordCount > 0 Then
                If Not IsDBNull(tmplrs.Fields("ItemCode").Value) Then
                    ItemCode = tmplrs.Fields("ItemCode").Value
                End If
            End If
            ' The lookup is the same as the voucher route's outer query but with a literal code in
            ' place of the TRAN2 subquery.
            CN = "SELECT t5 FROM MASTER1 WHERE CODE IN (" & ItemCode & ") "
            If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
            CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If CacheRecordset.RecordCount > 0 Then If Not IsDBNull(CacheRecordset.Fields(0).Value) Then Return CacheRecordset.Fields(0).Value
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Sale credit days: reads V4 of the party linked through TRAN1 and passes it to
    ''' NumberToWords.FormatAmount with the argument 2. Unlike the address functions, there is no
    ''' zero-voucher route, so a zero code simply runs the TRAN1 query for voucher 0.
    ''' </summary>
    Public Function Party_Credit_Days_Sale(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String

        ' VAL stays "" unless a row with a non-null V4 is found, so a missing party gives an empty
        ' string rather than a formatted zero.
        Dim VAL As String = ""
        CN = "SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CN1 As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' CDbl raises an InvalidCastException if V4 holds text that cannot be read as a
                ' number. Null was excluded by the check above.
                VAL = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return VAL
    End Function
    ''' <summary>
    ''' Account version of the sale credit days: V4 comes from the master on TRAN2 rows with
    ''' trantype 0 that match both the serial number and the voucher.
    ''' </summary>
    Public Function Account_Credit_Days_Sale(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        Dim VAL As String = ""

        CN = "SELECT V4 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CN1 As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The formatting is the same as in the party version, so party and account values
                ' print in the same form.
                VAL = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return VAL
    End Function
    ''' <summary>
    ''' Purchase credit days follow the same path as Party_Credit_Days_Sale but read V3 instead of
    ''' V4.
    ''' </summary>
    Public Function Party_Credit_Days_Purchase(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        Dim VAL As String = ""
        CN = "SELECT V3 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CN1 As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' A null V3 or no matching TRAN1 row leaves VAL as "".
                VAL = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return VAL
    End Function
    ''' <summary>
    ''' Account purchase credit days: reads V3 through the same TRAN2 filter as
    ''' Account_Credit_Days_Sale.
    ''' </summary>
    Public Function Account_Credit_Days_Purchase(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        Dim VAL As String = ""
        CN = "SELECT V3 FROM MASTER1 WHERE CODE IN (SELECT mastercode1 FROM TRAN2 WHERE trantype=0 and srno=" & TMPSRNO & " and VCHCODE=" & TMPVCHCODE & ") "

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CN1 As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                VAL = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return VAL
    End Function
    ''' <summary>
    ''' Credit limit: reads V24 of the TRAN1 party and formats it the same way as the credit days.
    ''' It returns "" when there is no row or the value is null.
    ''' </summary>
    Public Function Party_Credit_Limit(ByVal TMPVCHCODE As Long, TMPSRNO As Long) As String
        Dim CN As String
        Dim VAL As String = ""
        CN = "SELECT V24 FROM MASTER1 WHERE CODE IN (SELECT V1 FROM TRAN1 WHERE  VCHCODE=" & TMPVCHCODE & ") "

        If CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then CacheRecordset.Close()
        CacheRecordset.Open(CN, CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim CN1 As String = ""
        If CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(CacheRecordset.Fields(0).Value) Then
                ' The limit is converted with CDbl before formatting, so a non-numeric V24 raises
                ' an error instead of returning "".
                VAL = NumberToWords.FormatAmount(CDbl(CacheRecordset.Fields(0).Value), 2)
            End If
        End If
        Return VAL
    End Function

End Class
