' Looks up master codes and names, voucher-type names, print defaults and account balances through
' the ADODB connection DatabaseHandles.Connection2. Almost every method has the same shape: it
' builds a SQL string by concatenation, opens a client-side recordset, reads the first field of
' the first row if there is one, and otherwise keeps a fixed default such as 0, an empty string or
' a formatted placeholder. Text arguments are put inside quoted literals with their apostrophes
' doubled, and numeric arguments are appended as written. Most name/code lookups add one to the
' class field _pendingCount on each call. The two master-name lookups also store their final code
' in _lastItemCode.
Imports ADODB
Partial Public Class MasterService

    ''' <summary>
    ''' Adds up, for each master1 row whose parentgrp is MasterPrntCode, its v12 value (a) and the
    ''' sum of v3 over its tran2 rows (b). Null a or b values are skipped, so a child with no
    ''' transactions adds only its v12. Example: children with v12 of 100 and -40 and tran2 sums of
    ''' 25 and none give 100 + 25 - 40 = 85. Returns 0 when the group has no children.
    ''' </summary>
    Public Function GetAccountGrpBalance(ByVal MasterPrntCode As Long, ByVal RepDate As Date) As Double

        GetAccountGrpBalance = 0
        Dim Rs As Recordset

        ' Stays False unless the OtherConfig row of type 1 has a non-null b3 that converts to
        ' True. When it is False, the tran2 sum ignores RepDate.
        Dim m_BalwithDate As Boolean
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient

        If Rs.State = 1 Then Rs.Close()
        ' Reads the switch that decides whether the balance stops at RepDate.
        Rs.Open("SELECT * FROM OtherConfig where type = 1", DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Not IsDBNull(Rs.Fields("b3").Value) Then m_BalwithDate = CBool(Rs.Fields("b3").Value)
        End If

        Dim SqlStr As String
        ' Both branches build the same query. The first one only adds a dated <= RepDate limit to
        ' the correlated tran2 subquery, which leaves out postings after the report date.
        If m_BalwithDate = True Then
            SqlStr = "select code,sum(v12)  as a "
            SqlStr = SqlStr & " , (Select sum(tran2.v3)  from tran2 where tran2.Mastercode1 = m.code and  tran2.dated <= " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ") as b "
            SqlStr = SqlStr & " from master1 as m where m.parentgrp= " & CStr(MasterPrntCode) & " "
            SqlStr = SqlStr & " group by code "
        Else
            SqlStr = "select code,sum(v12)  as a "
            SqlStr = SqlStr & " , (Select sum(tran2.v3)  from tran2 where tran2.Mastercode1 = m.code ) as b "
            SqlStr = SqlStr & " from master1 as m where m.parentgrp= " & CStr(MasterPrntCode) & " "
            SqlStr = SqlStr & " group by code "
        End If
        ' The same recordset object is reused for the balance query, so it must be closed after
        ' the config read before it can be opened again.
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)

        Dim m_Total As Double = 0
        If Rs.RecordCount > 0 Then
            Do Until Rs.EOF = True
                If Not IsDBNull(Rs.Fields("a").Value) Then
                    m_Total = m_Total + Rs.Fields("a").Value
                End If
                If Not IsDBNull(Rs.Fields("b").Value) Then
                    m_Total = m_Total + Rs.Fields("b").Value
                End If
                Rs.MoveNext()
            Loop
        End If
        Rs.Close()
        GetAccountGrpBalance = m_Total
    End Function

    ''' <summary>
    ''' Returns t1 from the tran1 row with the highest vchcode for this voucher type, which is the
    ''' most recently numbered voucher. Returns an empty string when the type has no vouchers or t1
    ''' is null.
    ''' </summary>
    Public Function GetGatePassPartyDoc(ByVal MasterVchType As Integer) As String
        GetGatePassPartyDoc = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim SqlStr As String = "Select top 1 t1  from tran1 where [VchType] = " & MasterVchType & "   order by vchcode desc"
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Not IsDBNull(Rs.Fields(0).Value) Then
                GetGatePassPartyDoc = Rs.Fields(0).Value
            Else
                GetGatePassPartyDoc = ""
            End If
        End If
        Rs.Close()
    End Function
    ''' <summary>
    ''' Works like GetGatePassPartyDoc but reads Narration1 from the newest tran1 row of the voucher
    ''' type.
    ''' </summary>
    Public Function GetLongNarration1(ByVal MasterVchType As Integer) As String
        GetLongNarration1 = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim SqlStr As String = "Select top 1 Narration1  from tran1 where [VchType] = " & MasterVchType & "   order by vchcode desc"
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Not IsDBNull(Rs.Fields(0).Value) Then
                GetLongNarration1 = Rs.Fields(0).Value
            Else
                GetLongNarration1 = ""
            End If
        End If
        Rs.Close()
    End Function
    ''' <summary>
    ''' Works like GetGatePassPartyDoc but reads Narration2 from the newest tran1 row of the voucher
    ''' type.
    ''' </summary>
    Public Function GetLongNarration2(ByVal MasterVchType As Integer) As String
        GetLongNarration2 = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim SqlStr As String = "Select top 1 Narration2  from tran1 where [VchType] = " & MasterVchType & "   order by vchcode desc"
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Not IsDBNull(Rs.Fields(0).Value) Then
                GetLongNarration2 = Rs.Fields(0).Value
            Else
                GetLongNarration2 = ""
            End If
        End If
        Rs.Close()
    End Function
    ''' <summary>
    ''' Works like GetGatePassPartyDoc but reads ItemDesc from VchGatePassRef instead of tran1,
    ''' still taking the row with the highest vchcode for the type.
    ''' </summary>
    Public Function GetGatePassItemDescription(ByVal MasterVchType As Integer) As String
        GetGatePassItemDescription = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim SqlStr As String = "Select top 1 ItemDesc  from VchGatePassRef where [VchType] = " & MasterVchType & "   order by vchcode desc"
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            If Not IsDBNull(Rs.Fields(0).Value) Then
                GetGatePassItemDescription = Rs.Fields(0).Value
            Else
                GetGatePassItemDescription = ""
            End If
        End If
        Rs.Close()
    End Function

    ''' <summary>
    ''' Returns the V3 column of the master1 row with this code, converted to Integer on return, or
    ''' 0 when no row matches.
    ''' </summary>
    Public Function GetVchNo_Type(ByVal Master_Code As Long) As Integer
        GetVchNo_Type = 0
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Dim SqlStr As String = "Select V3  from master1 where [code] = " & Master_Code & ""
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            GetVchNo_Type = Rs.Fields(0).Value
        End If

    End Function
    ''' <summary>
    ''' Codes 0 and 1300 map to fixed abbreviations without a query. Any other code is looked up as
    ''' the Alias of the master1 row with mastertype 21 whose v1 holds the code. Returns an empty
    ''' string when no row matches or Alias is null.
    ''' </summary>
    Public Function Vchtype2ShortName(ByVal Vchtype_Code As Long) As String
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Vchtype2ShortName = ""
        If Vchtype_Code = 0 Then
            Vchtype2ShortName = "Opng"
        ElseIf Vchtype_Code = 1300 Then
            Vchtype2ShortName = "RSCL"
        Else

            Dim SqlStr1 As String = "Select Alias  from master1 where  v1 = " & Vchtype_Code & " and mastertype=21"
            Dim VchType As String = ""
            If Rs.State = 1 Then Rs.Close()
            Rs.Open(SqlStr1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                If Not IsDBNull(Rs.Fields(0).Value) Then Vchtype2ShortName = Rs.Fields(0).Value
            End If
            Rs.Close()
        End If
    End Function
    ''' <summary>
    ''' Long-name counterpart of Vchtype2ShortName. The same two fixed codes get fixed text, and
    ''' other codes return printname from the matching mastertype 21 row, or an empty string when
    ''' there is none.
    ''' </summary>
    Public Function Vchtype2LongName(ByVal Vchtype_Code As Long) As String
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        Vchtype2LongName = ""
        If Vchtype_Code = 0 Then
            Vchtype2LongName = "Opening"
        ElseIf Vchtype_Code = 1300 Then
            Vchtype2LongName = "Ref. Short Close"
        Else

            Dim SqlStr1 As String = "Select printname from master1 where  v1 = " & Vchtype_Code & " and mastertype=21"
            If Rs.State = 1 Then Rs.Close()
            Rs.Open(SqlStr1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                Vchtype2LongName = Rs.Fields(0).Value
            End If
            Rs.Close()
        End If
    End Function
    ''' <summary>
    ''' Returns the DefaultValue stored in PrintCategory for this field name. When the name is empty
    ''' or no row matches, the result stays as a placeholder built from the name; for example, Party
    ''' gives {Party,40,L}.
    ''' </summary>
    Public Function MasterPrintFld2DefaultValue(ByVal MasterName As String) As String
        MasterPrintFld2DefaultValue = "{" & MasterName & ",40,L}"
        If MasterName = "" Then Exit Function
        ' Apostrophes are doubled so that a name such as Men's Wear stays inside the SQL string
        ' literal.
        Dim SqlStr As String = "Select DefaultValue  from PrintCategory where ([FieldName] = '" & Replace(MasterName, "'", "''") & "') "
        Dim Result As String = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            MasterPrintFld2DefaultValue = Rs.Fields(0).Value
        End If
        Rs.Close()
    End Function

    ''' <summary>
    ''' Returns v12 of the master1 row with this code. A code of 0 returns 0 without any query, and
    ''' so does a code that has no row.
    ''' </summary>
    Public Function GetAccOpnBal(ByVal MasterCode As Long) As Double
        If MasterCode = 0 Or MasterCode = 0 Then Exit Function
        GetAccOpnBal = 0
        Dim SqlStr1 As String = "Select v12  from master1 where code=" & MasterCode & ""
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            GetAccOpnBal = Rs.Fields(0).Value
        End If
        Rs.Close()
    End Function
    ''' <summary>
    ''' Same as GetAccOpnBal but reads the v13 column.
    ''' </summary>
    Public Function GetAccPrevBal(ByVal MasterCode As Long) As Double
        If MasterCode = 0 Or MasterCode = 0 Then Exit Function
        GetAccPrevBal = 0
        Dim SqlStr1 As String = "Select v13  from master1 where code=" & MasterCode & ""
        Dim Rs As New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            GetAccPrevBal = Rs.Fields(0).Value
        End If
        Rs.Close()
    End Function

    ''' <summary>
    ''' Finds the code of the master1 row whose Name equals MasterName exactly, with no trimming and
    ''' no Alias match, for the given MasterType. When Vchtype is nonzero, the row must also have v1
    ''' equal to Vchtype.
    ''' </summary>
    Public Function BlankMasterName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As Long
        ' Any error jumps to err1 and ends the function with whatever code has been set so far,
        ' starting from 0. In that case _lastItemCode is left unchanged.
        On Error GoTo err1

        If _pendingCount > 802 Or _pendingCount > 238 Then _pendingCount = _pendingCount
        ' Counts this call in the shared _pendingCount field.
        _pendingCount = _pendingCount + 1
        BlankMasterName2Code = 0
        Dim SqlStr As String
        If Vchtype = 0 Then
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType
        Else
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType & " and v1 = " & Vchtype
        End If
        Dim Rs As Recordset
        Dim SqlStr1 As String = ""
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            BlankMasterName2Code = Rs.Fields(0).Value
        End If
        Rs.Close()
        ' For MasterType 6, a name not found in master1 is looked up in MasterMultiAlias, and its
        ' MasterCode becomes the result when a row exists.
        If MasterType = 6 And BlankMasterName2Code = 0 Then
            SqlStr = "Select MasterCode  from MasterMultiAlias where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and Mastertype = " & MasterType & " "
        End If
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            BlankMasterName2Code = Rs.Fields(0).Value
        End If
        Rs.Close()
        ' MasterType 121 runs a wider search across types 103, 104 and 121. When that search finds
        ' a row, its code replaces any code found above.
        If MasterType = 121 Then
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and (Mastertype = 103 or Mastertype = 104 or Mastertype = 121)  "
            If Rs.State = 1 Then Rs.Close()
            Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                BlankMasterName2Code = Rs.Fields(0).Value
            End If
            Rs.Close()
        End If
        ' Records the final code in the shared field _lastItemCode, overwriting the value left by
        ' the previous lookup.
        _lastItemCode = BlankMasterName2Code
        Exit Function
err1:

    End Function

    ''' <summary>
    ''' Trims the name and returns the mastercode of the Costingsheet row whose t1 matches it.
    ''' Returns 0 for an empty name, for no match, or for any error caught at Err1.
    ''' </summary>
    Public Function CostingSheetName2Code(ByVal MasterName As String) As Long
        MasterName = Trim(MasterName)
        On Error GoTo Err1

        If _pendingCount > 802 Or _pendingCount > 238 Then _pendingCount = _pendingCount
        _pendingCount = _pendingCount + 1
        CostingSheetName2Code = 0
        If MasterName = "" Or MasterName Is Nothing Then Exit Function
        Dim SqlStr As String = "Select mastercode  from Costingsheet where [t1] = '" & Replace(MasterName, "'", "''") & "'"
        Dim Rs As Recordset
        Dim SqlStr1 As String = ""
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            CostingSheetName2Code = Rs.Fields(0).Value
        End If
        Rs.Close()
        Exit Function
Err1:

    End Function
    ''' <summary>
    ''' Reverse of CostingSheetName2Code: returns t1 for the given mastercode. Returns an empty
    ''' string when no row matches or an error occurs.
    ''' </summary>
    Public Function CostingSheetCode2Name(ByVal MasterCode As Long) As String
        On Error GoTo Err1
        If _pendingCount > 802 Or _pendingCount > 238 Then _pendingCount = _pendingCount
        _pendingCount = _pendingCount + 1
        CostingSheetCode2Name = ""
        Dim SqlStr As String = "Select t1  from Costingsheet where mastercode = " & MasterCode & ""
        Dim Rs As Recordset
        Dim SqlStr1 As String = ""
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            CostingSheetCode2Name = Rs.Fields(0).Value
        End If
        Rs.Close()
        Exit Function
Err1:

    End Function
    ''' <summary>
    ''' Returns the master1 code whose Name or Alias equals the trimmed name, for the given
    ''' MasterType, where v3 also equals Mastercode. Returns 0 for an empty name, for no match, or
    ''' for an error. Mastercode is passed ByRef but is only read here.
    ''' </summary>
    Public Function TestCertificateName2Code(ByVal MasterName As String, ByVal MasterType As Integer, ByRef Mastercode As Long) As Long
        MasterName = Trim(MasterName)
        On Error GoTo Err1

        If _pendingCount > 802 Or _pendingCount > 238 Then _pendingCount = _pendingCount
        _pendingCount = _pendingCount + 1
        TestCertificateName2Code = 0
        If MasterName = "" Or MasterName Is Nothing Then Exit Function
        Dim SqlStr As String = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType & " and v3 = " & Mastercode
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            TestCertificateName2Code = Rs.Fields(0).Value
        End If
        Rs.Close()

        Exit Function
Err1:

    End Function
    ''' <summary>
    ''' Like BlankMasterName2Code, but it trims the name first and also matches on Alias. Returns 0
    ''' at once for an empty name. Errors jump to err1 and return the code set so far, leaving
    ''' _lastItemCode unchanged.
    ''' </summary>
    Public Function MasterName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As Long
        MasterName = Trim(MasterName)
        On Error GoTo err1

        If _pendingCount > 802 Or _pendingCount > 238 Then _pendingCount = _pendingCount
        _pendingCount = _pendingCount + 1
        MasterName2Code = 0
        If MasterName = "" Or MasterName Is Nothing Then Exit Function
        Dim SqlStr As String
        If Vchtype = 0 Then
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType
        Else
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType & " and v1 = " & Vchtype
        End If

        ' Types 105 and 106 replace the query above with a Name-only match, so an alias never
        ' resolves for them. For these types, v1 is filtered only when Vchtype is positive.
        If MasterType = 105 Or MasterType = 106 Then
            If Vchtype > 0 Then
                SqlStr = "Select Code  from master1 where [Name] = '" & Replace(MasterName, "'", "''") & "' and Mastertype = " & MasterType & " and v1 = " & Vchtype
            Else
                SqlStr = "Select Code  from master1 where [Name] = '" & Replace(MasterName, "'", "''") & "' and Mastertype = " & MasterType & "  "
            End If
        End If
        Dim SqlStr1 As String = ""
        Dim Rs As Recordset
        Rs = New ADODB.Recordset
        Rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If Rs.State = 1 Then Rs.Close()
        ' When SqlFormatter is active, the query text is written to its testing log before the
        ' query runs.
        If SqlFormatter.IsActive Then SqlFormatter.WriteTestingLog(SqlStr)
        Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Rs.RecordCount > 0 Then
            MasterName2Code = Rs.Fields(0).Value
        End If
        Rs.Close()
        ' This fallback runs only when the first lookup found nothing. For MasterType 6 it
        ' switches to MasterMultiAlias so that alternative names resolve to their master code.
        If MasterName2Code = 0 Then
            If MasterType = 6 And MasterName2Code = 0 Then
                SqlStr = "Select MasterCode  from MasterMultiAlias where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and Mastertype = " & MasterType & " "
            End If
            If Rs.State = 1 Then Rs.Close()
            Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                MasterName2Code = Rs.Fields(0).Value
            End If
            Rs.Close()
        End If
        ' For MasterType 121 this search across types 103, 104 and 121 runs every time. When it
        ' finds a match, it overrides the code found above.
        If MasterType = 121 Then
            SqlStr = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and (Mastertype = 103 or Mastertype = 104 or Mastertype = 121)  "
            If Rs.State = 1 Then Rs.Close()
            Rs.Open(SqlStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If Rs.RecordCount > 0 Then
                MasterName2Code = Rs.Fields(0).Value
            End If
            Rs.Close()
        End If

        ' Records the final code in the shared field _lastItemCode, replacing the value left by
        ' the previous lookup.
        _lastItemCode = MasterName2Code
        Exit Function
err1:

    End Function


End Class
