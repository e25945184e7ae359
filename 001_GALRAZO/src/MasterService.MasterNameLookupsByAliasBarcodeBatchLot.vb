' Resolves typed text or numeric codes into master records by running single-row ADO lookups,
' mostly against the master1 table and related detail tables over Connection2 and, for users,
' against usercontrol over CompanyConnection. Each method builds its SQL text, opens a client-side
' recordset and reads the first row, falling back to a fixed default (empty string, 0, -1, False,
' True or "97") when the input is empty or no row matches. The name lookups down to
' MasterAlias2Name increment the shared _pendingCount field on every call. Two lookups pass their
' SQL to WriteTestingLog first when IsActive is True.
Partial Public Class MasterService

    ''' <summary>
    ''' Finds a master of the given MasterType whose Name or Alias equals the text and returns its
    ''' Name. The code goes back to the caller through the ByRef MasterCode. When master1 has no
    ''' match, it retries against MasterMultiAlias by name, so an item with several aliases can
    ''' still be resolved. Vchtype is only read, never written, even though it is passed ByRef.
    ''' </summary>
    Public Function MasterNameAlias2Name(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0, Optional ByRef MasterCode As Long = 0) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        ' Empty input returns "" straight away and leaves the caller's MasterCode unchanged.
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        ' A Vchtype of 0 means no v1 filter; any other value also restricts the match to masters
        ' whose v1 column equals it.
        If Vchtype = 0 Then
            ' Single quotes are doubled so the text stays one SQL literal, for example A'B becomes
            ' 'A''B'.
            MS = "Select Name,Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType
        Else
            MS = "Select Name,Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType & " and v1 = " & Vchtype
        End If

        MC_Exec = ""

        RS = New ADODB.Recordset
        ' A client-side cursor makes ADO fetch the rows up front, so RecordCount gives the real
        ' row count rather than -1, and the > 0 checks below depend on that.
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If

        If IsActive = True Then
            WriteTestingLog(MS)
        End If

        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' If several masters share the name or alias, whichever row comes back first wins; there
        ' is no ORDER BY.
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
            MasterCode = RS.Fields(1).Value
        End If

        ' The fallback runs only when the first query found nothing. It matches
        ' MasterMultiAlias.name without any MasterType or v1 filter.
        If D = "" Then
            MS = "SELECT Name,MasterCode  FROM MasterMultiAlias where  name =  '" & Replace(MasterName, "'", "''") & "'"
            If RS.State = 1 Then
                RS.Close()
            End If

            If IsActive = True Then
                WriteTestingLog(MS)
            End If

            RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)


            ' On a hit here, MasterCode is read from the MasterCode column, not from master1.Code.
            If RS.RecordCount > 0 Then
                D = RS.Fields(0).Value
                MasterCode = RS.Fields(1).Value
            End If

        End If

        If RS.State = 1 Then
            RS.Close()
        End If
        Return D
    End Function
    ''' <summary>
    ''' Maps an item serial number to the item's name through ItemSerialNumer.ItemCode.
    ''' </summary>
    Public Function MasterSRNo2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        ' The subquery picks one ItemCode with TOP 1. If no serial matches, it yields NULL, code =
        ' NULL matches no row, and the method returns "".
        MS = "select name from master1 where code = (Select top 1 ItemCode  from ItemSerialNumer where [SerialNo] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Maps a BCN to an item name using ItemParameterDetails.
    ''' </summary>
    Public Function MasterBCN2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        ' Only detail rows with vchtype other than 9 and a positive mainqty count, so a BCN whose
        ' rows all fail those filters resolves to "".
        MS = "select name from master1 where code = (Select top 1 ItemCode  from ItemParameterDetails where vchtype <> 9 and mainqty>0 and [BCN] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Same lookup as MasterBCN2ItemName, but it searches the MRP-wise detail table, with the same
    ''' vchtype and mainqty filters.
    ''' </summary>
    Public Function MasterMRPBCN2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        MS = "select name from master1 where code = (Select top 1 ItemCode  from ItemMRPWiseDetails where vchtype <> 9 and mainqty>0 and [BCN] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Maps a batch number to an item name through ItemParameterDetails. Unlike the BCN lookups, it
    ''' has no vchtype or quantity filter.
    ''' </summary>
    Public Function MasterBatch2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        MS = "select name from master1 where code = (Select top 1 ItemCode  from ItemParameterDetails where [BatchNo] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Resolves a batch number through BatchDetails. The item code there is the mastercode2 column.
    ''' </summary>
    Public Function MasterBatchNumber2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        MS = "select name from master1 where code = (Select top 1 mastercode2  from BatchDetails  where [BatchNo] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Resolves a lot number through the LotNo column of ItemParameterDetails. The TOP 1 choice is
    ''' the same as in the batch lookup.
    ''' </summary>
    Public Function MasterLotNo2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        MS = "select name from master1 where code = (Select top 1 ItemCode  from ItemParameterDetails where [LotNo] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Resolves a bundle's LotUID through BundleUID, taking the item code from its MasterCode1
    ''' column.
    ''' </summary>
    Public Function MasterBundle2ItemName(ByVal MasterName As String) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        MS = "select name from master1 where code = (Select top 1 MasterCode1  from BundleUID where [LotUID] = '" & Replace(MasterName, "'", "''") & "' )"
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Alias-only version of MasterNameAlias2Name: it matches just the Alias column, returns only
    ''' the Name and has no MasterMultiAlias fallback.
    ''' </summary>
    Public Function MasterAlias2Name(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As String
        If _pendingCount > 802 Or _pendingCount > 238 Then
            _pendingCount = _pendingCount
        End If
        _pendingCount += 1

        Dim D As String
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String
        D = ""
        If MasterName = "" Or MasterName = Nothing Then
            Return D
        End If
        If Vchtype = 0 Then
            MS = "Select Name  from master1 where ( [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType
        Else
            MS = "Select Name  from master1 where ( [Alias] = '" & Replace(MasterName, "'", "''") & "') and Mastertype = " & MasterType & " and v1 = " & Vchtype
        End If

        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Returns a two-digit state code for a state name. It gives "97" when the name is empty or no
    ''' state row is found.
    ''' </summary>
    Public Function MasterState2StateCode(ByVal MasterName As String, ByVal MasterType As Integer) As String
        Dim RS As ADODB.Recordset

        Dim MS As String
        Dim D As String
        D = "97"

        If MasterName = "" Then
            Return D
        End If
        ' Reads the V2 column of the master of type 56 whose Name matches exactly; aliases are not
        ' considered here.
        MS = "Select V2  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and Mastertype = " & 56
        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If RS.RecordCount > 0 Then
            ' Format pads to two digits, so a stored 7 becomes "07" and 27 stays "27".
            D = Format(RS.Fields(0).Value, "00")
        End If
        Return D
    End Function
    ''' <summary>
    ''' Finds the code of the series master (mastertype 21) with this name for one voucher type,
    ''' because the same series name may exist under other v1 values.
    ''' </summary>
    Public Function MasterSeriesName2Code(ByVal MasterName As String, ByVal VchType As Integer) As Long
        Dim D As Long
        Dim RS As ADODB.Recordset
        Dim MS As String
        Dim MC_Exec As String

        D = 0
        ' Exit Function returns the Long default, so an empty name yields 0, the same as a name
        ' that is not found.
        If MasterName = "" Then
            Exit Function
        End If

        MS = "Select Code  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and mastertype = 21 and v1 = " & VchType
        MC_Exec = ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Returns the Name of the master1 row with this code, or "" if none exists. The code is
    ''' numeric, so it is concatenated without quotes.
    ''' </summary>
    Public Function MasterCode2Name(ByVal Master_Code As Long) As String
        ' The ErrorHandler label sits inline. A successful Open falls straight through into it, so
        ' the RecordCount check runs on both paths.
        On Error GoTo ErrorHandler
        Dim D As String
        Dim RS As ADODB.Recordset

        Dim MS As String
        D = ""
        MS = "Select Name  from master1 where [code] = " & Master_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If

        If IsActive = True Then
            WriteTestingLog(MS)
        End If

        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Same pattern as MasterCode2Name, but it reads the BlendMaster table instead of master1.
    ''' </summary>
    Public Function BlendMasterCode2Name(ByVal Master_Code As Long) As String
        On Error GoTo ErrorHandler
        Dim D As String
        Dim RS As ADODB.Recordset

        Dim MS As String
        D = ""
        MS = "Select Name  from BlendMaster where [code] = " & Master_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' User names come from usercontrol on CompanyConnection, keyed by srno rather than by a master
    ''' code.
    ''' </summary>
    Public Function UserCode2Name(ByVal User_Code As Long) As String
        On Error GoTo ErrorHandler
        Dim D As String
        Dim RS As ADODB.Recordset

        Dim MS As String
        D = ""
        MS = "select name from usercontrol where srno = " & User_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
' Reached both after a normal Open and when an error jumps here.
ErrorHandler:

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Reverse of UserCode2Name: it matches the name exactly and returns its srno, or 0 if no user
    ''' has that name.
    ''' </summary>
    Public Function UserName2Code(ByVal User_name As String) As Long
        On Error GoTo ErrorHandler
        Dim D As Long
        Dim RS As ADODB.Recordset
        Dim MS As String
        D = 0
        MS = "select srno  from usercontrol where name = '" & Replace(User_name, "'", "''") & "'"

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

ErrorHandler:

        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Returns the b6 flag of the master as a Boolean, False when the code has no row. The field
    ''' value is converted implicitly on assignment.
    ''' </summary>
    Public Function GetCheckItemParameter_Enable(ByVal Master_Code As Long) As Boolean
        On Error GoTo ErrorHandler
        Dim D As Boolean
        Dim RS As ADODB.Recordset
        Dim MS As String
        D = False
        MS = "Select b6  from master1 where [code] = " & Master_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Same shape as GetCheckItemParameter_Enable, but it reads the b7 flag.
    ''' </summary>
    Public Function GetCheckItemSrno_Enable(ByVal Master_Code As Long) As Boolean
        On Error GoTo ErrorHandler
        Dim D As Boolean
        Dim RS As ADODB.Recordset
        Dim MS As String
        D = False
        MS = "Select b7  from master1 where [code] = " & Master_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Reads the b18 flag. The default here is True, so an unknown code counts as maintaining
    ''' stock, unlike the two flag checks above which default to False.
    ''' </summary>
    Public Function ItemMasterMaintainStk(ByVal Master_Code As Long) As Boolean
        On Error GoTo ErrorHandler
        Dim D As Boolean
        Dim RS As ADODB.Recordset
        Dim MS As String
        D = True
        MS = "Select b18  from master1 where [code] = " & Master_Code & ""

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function
    ''' <summary>
    ''' Returns v36 only for masters whose b9 column equals -1. The default of -1 lets callers tell
    ''' a master that is missing or lacks that flag apart from a real category value such as 0.
    ''' </summary>
    Public Function MasterCode2PayeeCategory(ByVal Master_Code As Long) As Long
        On Error GoTo ErrorHandler
        Dim D As Long
        Dim RS As ADODB.Recordset
        Dim MS As String
        D = -1
        MS = "Select v36  from master1 where [code] = " & Master_Code & " and [b9]=-1"

        RS = New ADODB.Recordset
        RS.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If RS.State = 1 Then
            RS.Close()
        End If
        RS.Open(MS, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Dim D1 As String
        D1 = ""
ErrorHandler:
        If RS.RecordCount > 0 Then
            D = RS.Fields(0).Value
        End If
        Return D
    End Function


End Class
