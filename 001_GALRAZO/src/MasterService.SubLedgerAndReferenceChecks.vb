' Looks up single values from the master1 and master2 tables by master code, and answers yes/no
' questions about a master's opening reference amounts and batch quantities. Each function builds
' its SQL by concatenating the code into the text and reads the first field or an aggregate. Most
' open a client-side ADODB recordset on DatabaseHandles.Connection2, close it and return a default
' when no row matches; GetSubAccDet goes through AppGlobals.QueryExecutor.RunSqlQueryReturn
' instead. The functions share no state and need no call order. Option Strict Off lets field
' values be assigned to Long and compared with numbers through late binding.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class MasterService



    ''' <summary>
    ''' Returns ParentGrp of the master1 row with this code, or 0 when no row matches; the
    ''' client-side cursor is what makes RecordCount an accurate row count here.
    ''' </summary>
    Public Function MasterCode2ParGrpCode(ByVal Master_Code As Long) As Long
        Dim rs As ADODB.Recordset
        Dim mcode2ParGrpCode As Long = 0
        Dim strsql As String
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        strsql = "Select ParentGrp  from master1 where [code] = " & Master_Code & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            mcode2ParGrpCode = rs.Fields(0).Value
        End If
        rs.Close()
        Return mcode2ParGrpCode
    End Function

    ''' <summary>
    ''' Both fields start at 0, so an unmatched code or a master2 row whose mastertype is not 2
    ''' yields zeros. If several rows match, the loop leaves the last row's V16 and V17.
    ''' </summary>
    Public Function GetSubAccDet(ByVal MasterCode As Long) As udtSubAccountDet
        Dim SubAccDet As udtSubAccountDet
        Dim rs As ADODB.Recordset
        rs = New ADODB.Recordset
        SubAccDet.AccountType = 0
        SubAccDet.AccountCode = 0
        Dim strsql As String = "Select V16,V17 from Master2 where code=" & MasterCode & " and mastertype=2"
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(strsql, 1)
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                SubAccDet.AccountType = rs.Fields("V16").Value
                SubAccDet.AccountCode = rs.Fields("V17").Value
                rs.MoveNext()
            Loop
        End If
        Return SubAccDet
    End Function

    ''' <summary>
    ''' Maps a master code to its sub-ledger through master2.v17, falling back to the code passed
    ''' in. Example: code 105 with v17 = 240 returns 240, while v17 = 0, a null or no row returns
    ''' 105. Unlike GetSubAccDet, this query has no mastertype filter.
    ''' </summary>
    Public Function MasterCode2SubLedger(ByVal Master_Code As Long) As Long
        Dim rs As ADODB.Recordset
        Dim mcode2SubLed As Long = Master_Code
        Dim strsql As String
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        strsql = "Select v17  from master2 where [code] = " & Master_Code & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            If Not IsDBNull(rs.Fields(0).Value) Then
                If rs.Fields(0).Value > 0 Then
                    mcode2SubLed = rs.Fields(0).Value
                End If
            End If
        End If
        rs.Close()
        Return mcode2SubLed
    End Function

    ''' <summary>
    ''' Returns V1 of the master1 row with this code, or 0 when no row matches.
    ''' </summary>
    Public Function MasterWorkerCode2AccountCode(ByVal Master_Code As Long) As Long
        Dim rs As ADODB.Recordset
        Dim mcode2AcCode As Long = 0
        Dim strsql As String
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        strsql = "Select V1  from master1 where [code] = " & Master_Code & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            mcode2AcCode = rs.Fields(0).Value
        End If
        rs.Close()
        Return mcode2AcCode
    End Function

    ''' <summary>
    ''' Returns V4 of the master1 row with this code, or 0 when no row matches.
    ''' </summary>
    Public Function MasterProcessCode2AccountCode(ByVal Master_Code As Long) As Long
        Dim rs As ADODB.Recordset
        Dim CostCategoryWorkerCode2AccountCode As Long = 0
        Dim strsql As String
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        strsql = "Select V4  from master1 where [code] = " & Master_Code & ""
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            CostCategoryWorkerCode2AccountCode = rs.Fields(0).Value
        End If
        rs.Close()
        Return CostCategoryWorkerCode2AccountCode
    End Function

    ''' <summary>
    ''' For each of the master's MasterOpening rows, the inner query takes the total amount of that
    ''' row's RefCode across all masters, and the outer query adds those totals. "D" keeps dc=2 rows
    ''' and returns True on a negative sum; "C" keeps dc=1 rows and needs a positive one. Example:
    ''' two dc=2 rows whose RefCodes total -500 and 200 give -300, so "D" returns True. Any other
    ''' Nature_Type adds no filter and returns False. Vchcode is not read.
    ''' </summary>
    Public Function CheckAdjustment_Ref(ByVal Master_Code As Long, ByVal Nature_Type As String, Optional ByRef Vchcode As Long = 0) As Boolean
        Dim result As Boolean = False
        Dim rs As ADODB.Recordset
        Dim strsql As String = " select sum(RefAmt1) as  RefAmt from ("
        strsql = strsql + " SELECT RefCode,(select SUM(amount) from MasterOpening as m1 where m1.RefCode =MasterOpening.RefCode   )   as RefAmt1"
        strsql = strsql + " FROM MasterOpening where  masterCode = " & Master_Code & " "
        If Nature_Type = "D" Then
            strsql = strsql & " and dc=2 "
        End If
        If Nature_Type = "C" Then
            strsql = strsql + " and dc=1 "
        End If
        strsql = strsql + " ) as v"
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            ' SUM over no rows still returns one row holding NULL, so RecordCount is 1 and this
            ' IsDBNull test handles a master with no matching rows.
            If Nature_Type = "D" And IsDBNull(rs.Fields("RefAmt").Value) = False Then
                If rs.Fields("RefAmt").Value < 0 Then
                    result = True
                End If
            ElseIf Nature_Type = "C" And IsDBNull(rs.Fields("RefAmt").Value) = False Then

                If rs.Fields("RefAmt").Value > 0 Then
                    result = True
                End If
            End If
        End If
        rs.Close()
        Return result
    End Function

    ''' <summary>
    ''' Sums every MasterOpening amount for the master, with no dc filter. For "C" or "D", any
    ''' non-null sum sets True before the sign test, which assigns the same value, so the result
    ''' only shows that the master has amounts. Other values return False.
    ''' </summary>
    Public Function CheckAppend_Ref(ByVal Master_Code As Long, ByVal Nature_Type As String, Optional ByRef Vchcode As Long = 0) As Boolean
        Dim result As Boolean = False
        Dim rs As ADODB.Recordset
        Dim strsql As String = "SELECT SUM(amount) as RefAmt FROM MasterOpening where  masterCode = " & Master_Code & " "
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            If Nature_Type = "C" And IsDBNull(rs.Fields("RefAmt").Value) = False Then
                result = True
                If rs.Fields("RefAmt").Value > 0 Then
                    result = True
                End If
            ElseIf Nature_Type = "D" And IsDBNull(rs.Fields("RefAmt").Value) = False Then
                result = True
                If rs.Fields("RefAmt").Value < 0 Then
                    result = True
                End If
            End If
        End If
        rs.Close()
        Return result
    End Function

    ''' <summary>
    ''' Totals MainQty per BatchNo over the master's BatchDetails rows and returns True when any
    ''' batch total is positive. Example: batches at 10 and -10 give True; 0 and -5 give False; no
    ''' rows give False.
    ''' </summary>
    Public Function CheckBatchAppend(ByVal Master_Code As Long, Optional ByRef Vchcode As Long = 0) As Boolean
        Dim result As Boolean = False
        Dim rs As ADODB.Recordset
        Dim strsql As String = "SELECT SUM(MainQty) as RefMainQty FROM BatchDetails where  masterCode2 = " & Master_Code & "  group by BatchNo"
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        rs.Open(strsql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, -1)
        If rs.RecordCount > 0 Then
            Do While rs.EOF = False
                If IsDBNull(rs.Fields("RefMainQty").Value) = False Then
                    If rs.Fields("RefMainQty").Value > 0 Then
                        result = True
                    End If
                End If
                rs.MoveNext()
            Loop
        End If
        rs.Close()
        Return result
    End Function

End Class
