' Resolves names to numeric codes, and codes to attributes, for blend masters, predefined
' parameters, BOM masters and multi-alias entries. It also checks whether a parameter is in use
' and can delete one. Every method builds SQL text and reads it through a client-side ADODB
' recordset on DatabaseHandles.CacheConnection. Lookups return 0, "" or False for an empty name or
' a zero code, and for no match; methods with On Error GoTo ERR1 return the same on any error. The
' name lookups also update the shared _pendingCount field, while GetParameterUsed, DeleteParameter
' and MultiItemAlias2Code let database errors reach their callers.
Option Strict Off
Option Explicit On
Imports GALRAZO
Imports ADODB
Partial Public Class MasterService
	
	Public Function BlendMasterName2Code(ByVal MasterName As String) As Long
		On Error GoTo ERR1
		
		' _pendingCount rises by one per call while it is 238 or less; once past 238 this line
		' leaves it unchanged.
		_pendingCount = _pendingCount + IIf(_pendingCount > 802 Or _pendingCount > 238, 0, 1)
		If _pendingCount > 802 Then
			_pendingCount = _pendingCount
		End If
		
		BlendMasterName2Code = 0
		If MasterName = "" Or MasterName = vbNullString Then Exit Function
		
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		Dim sBlendMasterName As String
		
		
		' Each apostrophe in the name is doubled so it stays inside the SQL literal, e.g. Rock's
		' becomes 'Rock''s'; the name may match either Name or Alias, limited to rows with type 0.
		sSql = "Select Code  from BlendMaster where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and type = 0"
		sBlendMasterName = ""
		rstData = New ADODB.Recordset
		' A client-side cursor makes RecordCount report the real row count, which the > 0 test
		' below relies on; a server-side cursor can report -1.
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If rstData.RecordCount > 0 Then
			' If several rows match by Name or Alias, only the first row's Code is returned.
			BlendMasterName2Code = rstData.Fields(0).Value
		End If
		rstData.Close()
' Any runtime error jumps here, so the result is whatever was assigned before it: 0, unless the
' code had already been read before the error.
ERR1: 
	End Function
	
	''' <summary>
	''' Looks up MasterCode in PreDefineParameter by name or alias for parameter slot MasterType and
	''' item group GrpCode. GrpCode defaults to -1 and is always compared, so calls without it match
	''' only rows whose ItemGrpCode is -1. Vchtype and GrpCode are ByRef but never modified.
	''' </summary>
	Public Function MasterParaName2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0, Optional ByRef GrpCode As Long = -1) As Long
		On Error GoTo ERR1
		
		_pendingCount = _pendingCount + IIf(_pendingCount > 802 Or _pendingCount > 238, 0, 1)
		If _pendingCount > 802 Then
			_pendingCount = _pendingCount
		End If
		
		MasterParaName2Code = 0
		If MasterName = "" Or MasterName = vbNullString Then Exit Function
		
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		Dim sMasterName As String
		
		' Vchtype 0 omits the v1 filter; e.g. MasterType 2, Vchtype 5, GrpCode 10 produces
		' 'ParameterSrno = 2 and v1 = 5 and ItemGrpCode = 10'.
		If Vchtype = 0 Then
			sSql = "Select MasterCode  from PreDefineParameter where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and ParameterSrno = " & MasterType & " and ItemGrpCode = " & GrpCode & ""
		Else
			sSql = "Select MasterCode  from PreDefineParameter where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and ParameterSrno = " & MasterType & " and v1 = " & Vchtype & " and ItemGrpCode = " & GrpCode & ""
		End If
		sMasterName = ""
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If rstData.RecordCount > 0 Then
			MasterParaName2Code = rstData.Fields(0).Value
		End If
		rstData.Close()
		rstData = Nothing
ERR1: 
	End Function
	
	''' <summary>
	''' Returns "" for code 0, when no row matches or its hsncode is Null, or on any error.
	''' </summary>
	Public Function MasterParaCode2HSN(ByVal ParameterCode As Long) As String
		On Error GoTo ERR1
		
		MasterParaCode2HSN = ""
		If ParameterCode = 0 Then Exit Function
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		
		' MasterCode is appended as a bare number, and only the first returned row's hsncode is
		' read.
		sSql = "select hsncode from PreDefineParameter where MasterCode=" & ParameterCode & ""
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If rstData.RecordCount > 0 Then
			If Not IsDBNull(rstData.Fields(0).Value) Then MasterParaCode2HSN = rstData.Fields(0).Value
		End If
		rstData.Close()
		rstData = Nothing
ERR1: 
	End Function
	
	''' <summary>
	''' Returns 0 for code 0, when no row matches or its AltConFac is Null, or on any error.
	''' </summary>
	Public Function MasterParaCode2DefValue(ByVal ParameterCode As Long) As Double
		On Error GoTo ERR1
		
		MasterParaCode2DefValue = 0
		If ParameterCode = 0 Then Exit Function
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		
		' Same lookup as MasterParaCode2HSN, but reads AltConFac and converts it to Double on
		' assignment.
		sSql = "select AltConFac from PreDefineParameter where MasterCode=" & ParameterCode & ""
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If rstData.RecordCount > 0 Then
			If Not IsDBNull(rstData.Fields(0).Value) Then MasterParaCode2DefValue = rstData.Fields(0).Value
		End If
		rstData.Close()
		rstData = Nothing
ERR1: 
	End Function
	
	''' <summary>
	''' MasterType is an output: on a match it receives the row's mastertype, one of 15, 208 or 215
	''' per the query; with no match or on error it keeps the caller's value.
	''' </summary>
	Public Function MasterBOMName2Code(ByVal MasterName As String, Optional ByRef MasterType As Long = 0) As Long
		On Error GoTo ERR1
		
		_pendingCount = _pendingCount + IIf(_pendingCount > 802 Or _pendingCount > 238, 0, 1)
		If _pendingCount > 802 Then
			_pendingCount = _pendingCount
		End If
		
		MasterBOMName2Code = 0
		If MasterName = "" Or MasterName = vbNullString Then Exit Function
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		
		sSql = "Select code,Mastertype  from Master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and mastertype in (15,208,215)  "
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If rstData.RecordCount > 0 Then
			MasterBOMName2Code = rstData.Fields(0).Value
			MasterType = rstData.Fields(1).Value
		End If
		rstData.Close()
		rstData = Nothing
ERR1: 
	End Function
	
	''' <summary>
	''' Reports whether a parameter code appears in slot ParamNo of ItemParameterDetails or
	''' ProcessBomParameter, where references are stored as text with the '@#@#@#' prefix, e.g. code
	''' 57 in slot 2 is matched as para2 and p2 = '@#@#@#57'. GrpCode is not used.
	''' </summary>
	Public Function GetParameterUsed(ByVal MasterCode As Long, ByVal ParamNo As Integer, Optional ByRef GrpCode As Long = -1) As Boolean
		GetParameterUsed = False
		If MasterCode = 0 Or MasterCode = 0 Then Exit Function
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		
		sSql = ""
		' A ParamNo outside 1 to 5 leaves sSql empty, so Open fails and, with no handler here, the
		' error reaches the caller.
		If ParamNo = 1 Then
			sSql = "  select top 1 para1 from ItemParameterDetails where  para1='@#@#@#" & MasterCode & "'"
			sSql = sSql & " union all select top 1 p1 from ProcessBomParameter where  p1='@#@#@#" & MasterCode & "'"
		ElseIf ParamNo = 2 Then 
			sSql = "  select top 1 para2 from ItemParameterDetails where  para2='@#@#@#" & MasterCode & "'"
			sSql = sSql & " union all select top 1 p2 from ProcessBomParameter where  p2='@#@#@#" & MasterCode & "'"
		ElseIf ParamNo = 3 Then 
			sSql = "  select top 1 para3 from ItemParameterDetails where  para3='@#@#@#" & MasterCode & "'"
			sSql = sSql & " union all select top 1 p3 from ProcessBomParameter where  p3='@#@#@#" & MasterCode & "'"
		ElseIf ParamNo = 4 Then 
			sSql = "  select top 1 para4 from ItemParameterDetails where  para4='@#@#@#" & MasterCode & "'"
			sSql = sSql & " union all select top 1 p4 from ProcessBomParameter where  p4='@#@#@#" & MasterCode & "'"
		ElseIf ParamNo = 5 Then 
			sSql = "  select top 1 para5 from ItemParameterDetails where  para5='@#@#@#" & MasterCode & "'"
			sSql = sSql & " union all select top 1 p5 from ProcessBomParameter where  p5='@#@#@#" & MasterCode & "'"
		End If
		
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		' The union all of two top 1 queries yields 0, 1 or 2 rows; any row means the code is in
		' use somewhere.
		If rstData.RecordCount > 0 Then
			GetParameterUsed = True
		End If
		rstData.Close()
		rstData = Nothing
	End Function
	
	''' <summary>
	''' Deletes every PreDefineParameter row with this MasterCode. Returns True whenever the
	''' statement runs, even if nothing matched, and False for code 0; database errors propagate
	''' since there is no handler.
	''' </summary>
	Public Function DeleteParameter(ByVal MasterCode As Long) As Boolean
		DeleteParameter = False
		If MasterCode = 0 Or MasterCode = 0 Then Exit Function
		Dim rstData As ADODB.Recordset
		Dim sSql As String
		
		sSql = ""
		sSql = "  delete from PreDefineParameter where  MasterCode=" & MasterCode & ""
		
		rstData = New ADODB.Recordset
		rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
		If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
		' The delete statement is run by opening it as the recordset source.
		rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		DeleteParameter = True
	End Function
	
	Public Function MultiItemAlias2Code(ByVal MasterName As String, ByVal MasterType As Integer, Optional ByRef Vchtype As Long = 0) As Long
		If _pendingCount > 802 Or _pendingCount > 238 Then
			_pendingCount = _pendingCount
		End If
		' Unlike the other name lookups, _pendingCount is incremented on every call here, with no
		' cap.
		_pendingCount = _pendingCount + 1
		Dim rstData As ADODB.Recordset
		
		MultiItemAlias2Code = 0
		
		' An empty name skips the query and returns 0.
		If MasterName = "" Or MasterName = vbNullString Then
		Else
			Dim sSql As String
			' Both branches filter on Name and Mastertype only, so Vchtype does not change the
			' result, and Alias is not searched.
			If Vchtype = 0 Then
				sSql = "Select Code  from MasterMultiAlias where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and Mastertype = " & MasterType
			Else
				sSql = "Select Code  from MasterMultiAlias where ([Name] = '" & Replace(MasterName, "'", "''") & "' ) and Mastertype = " & MasterType & " "
			End If
			Dim sMasterName As String
			sMasterName = ""
			rstData = New ADODB.Recordset
			rstData.CursorLocation = ADODB.CursorLocationEnum.adUseClient
			If rstData.State = ADODB.ObjectStateEnum.adStateOpen Then rstData.Close()
			' No error handler here, so a failing query propagates to the caller.
			rstData.Open(sSql, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
			If rstData.RecordCount > 0 Then
				MultiItemAlias2Code = rstData.Fields(0).Value
			End If
			rstData.Close()
		End If
	End Function
End Class
