' Builds printable text for item parameters six to ten of one voucher line, reading everything
' through the shared DatabaseHandles.Recordset2 on Connection2. The Value and Alias Continue
' functions read one stored parameter column row by row. They translate each code with
' MasterParameterCode2Name or MasterParameterCode2Alias, end every row with a <NewRow> marker and
' wrap the result in a {TEXT,body,CharSize,CharAlign} token. The Name functions fetch a slot
' caption from parameterconfig, using either the item's parent-group row or the -1 default row as
' chosen by the group's V11 value. Every function closes and reopens the same recordset, so calls
' must not be interleaved with other code walking Recordset2, and each leaves it open on its last
' query.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class PrintFuntions
	''' <summary>
	''' Returns the Para6 codes of the line as a multi-row TEXT token, using parameter names rather
	''' than aliases.
	''' </summary>
	Function Param6_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		' Stays empty only when the query returns no rows, because every row found appends at
		' least one <NewRow> marker.
		Param6_Value_Continue = ""
		' TMPVCHCODE and TMPSRNO are concatenated into the SQL text, and ordering by srno fixes
		' the order in which rows appear in the printed block.
		strSQL = "select Para6 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		' State 1 means the recordset is already open, and it must be closed before Open can run a
		' new query on the same object.
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				' A non-null code becomes its name followed by a marker. A null code still adds a
				' bare marker, so the k-th printed row always matches the k-th stored row.
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		' Trim cannot empty a string that holds at least one <NewRow>, so this test only rejects
		' the no-rows case. A line whose codes are all null still yields a token made of bare
		' markers.
		If Len(Trim(TMPSTR)) > 0 Then
			' Example: rows holding codes 12, null and 15 give the body
			' Name(12)<NewRow><NewRow>Name(15)<NewRow>. That body is then wrapped with the current
			' CharSize and CharAlign values as {TEXT,body,size,align}.
			Param6_Value_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Returns the caption configured for parameter slot 7, or an empty string when no config row
	''' or value is found.
	''' </summary>
	Function Param7_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPGROUPEDPARAMETER As Integer
		
		Param7_Name = ""
		TMPGROUPEDPARAMETER = 0
		' Walks item line to item code to parent group and reads that group's V11. If the line
		' holds several items, several rows may come back and only the first is used.
		strSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' V11 is converted implicitly to Integer here. Any nonzero value selects the
				' group-specific configuration.
				TMPGROUPEDPARAMETER = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
		' Example: a V11 of 3 queries parameterconfig for the item's parent group. A V11 of 0 or
		' null, or no group row at all, reads the shared itemgrpcode = -1 row instead.
		If TMPGROUPEDPARAMETER = 0 Then
			strSQL = "select p7 from parameterconfig where itemgrpcode=-1 "
		Else
			strSQL = "select p7 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		End If
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		' Reopening the same recordset discards the V11 result, which is no longer needed once the
		' SQL has been chosen.
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' Only the first matching config row is read. If it exists but p7 is null, the
				' empty default is returned.
				Param7_Name = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
	End Function
	''' <summary>
	''' Reads the same Para7 column as Param7_Value_Continue. The only difference is that codes go
	''' through MasterParameterCode2Alias, so the printed rows show aliases.
	''' </summary>
	Function Param7_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param7_Alias_Continue = ""
		strSQL = "select Para7 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		' The loop runs only when RecordCount reports a positive count, so an empty result leaves
		' TMPSTR empty and the function returns "".
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				' Null codes add only the separator, so alias rows stay aligned with the value and
				' name blocks printed for the same line.
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		If Len(Trim(TMPSTR)) > 0 Then
			' The wrapped token uses the class's CharSize and CharAlign as they are at call time.
			' Setting them before the call changes how this block prints.
			Param7_Alias_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Returns the Para7 codes of the line as names, one per row, in srno order. Null codes leave
	''' blank rows.
	''' </summary>
	Function Param7_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param7_Value_Continue = ""
		strSQL = "select Para7 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		' Reaching this point with a non-empty TMPSTR means at least one row existed, whether or
		' not any of its codes were null.
		If Len(Trim(TMPSTR)) > 0 Then
			Param7_Value_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Same lookup as Param7_Name but returns column p8, so both the group row and the -1 default
	''' row must carry a p8 value for a caption to appear.
	''' </summary>
	Function Param8_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPGROUPEDPARAMETER As Integer
		
		Param8_Name = ""
		TMPGROUPEDPARAMETER = 0
		' Repeats the parent-group V11 lookup on every call. Nothing is cached between the Name
		' functions.
		strSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				TMPGROUPEDPARAMETER = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
		' A zero flag means the parent group has no group-specific setup, so the default row is
		' used.
		If TMPGROUPEDPARAMETER = 0 Then
			strSQL = "select p8 from parameterconfig where itemgrpcode=-1 "
		Else
			strSQL = "select p8 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		End If
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Param8_Name = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
	End Function
	''' <summary>
	''' Builds the alias block for Para8. Null codes keep their rows as bare &lt;NewRow&gt; markers.
	''' </summary>
	Function Param8_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param8_Alias_Continue = ""
		strSQL = "select Para8 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					' Each stored Para8 code is passed as-is to MasterParameterCode2Alias, and
					' whatever text it returns is printed for that row.
					TMPSTR = TMPSTR & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		If Len(Trim(TMPSTR)) > 0 Then
			Param8_Alias_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Builds the name block for Para8 from the same rows as Param8_Alias_Continue, so both blocks
	''' have the same row count.
	''' </summary>
	Function Param8_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param8_Value_Continue = ""
		strSQL = "select Para8 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		' Only an empty result set skips the wrapping and returns "".
		If Len(Trim(TMPSTR)) > 0 Then
			Param8_Value_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Returns the slot 9 caption from column p9 of the chosen parameterconfig row.
	''' </summary>
	Function Param9_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPGROUPEDPARAMETER As Integer
		
		Param9_Name = ""
		TMPGROUPEDPARAMETER = 0
		strSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				TMPGROUPEDPARAMETER = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
		' The -1 row acts as the fallback for items whose parent group has no nonzero V11.
		If TMPGROUPEDPARAMETER = 0 Then
			strSQL = "select p9 from parameterconfig where itemgrpcode=-1 "
		Else
			strSQL = "select p9 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		End If
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' Like the other Name functions, only the first config row counts if the subquery
				' matches several groups.
				Param9_Name = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
	End Function
	''' <summary>
	''' Builds the alias block for Para9 by walking every detail row of the line in srno order.
	''' </summary>
	Function Param9_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param9_Alias_Continue = ""
		strSQL = "select Para9 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					' Example: codes 4 and 9 give Alias(4)<NewRow>Alias(9)<NewRow> before
					' wrapping.
					TMPSTR = TMPSTR & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		If Len(Trim(TMPSTR)) > 0 Then
			Param9_Alias_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Builds the name block for Para9. Its row layout matches Param9_Alias_Continue for the same
	''' arguments.
	''' </summary>
	Function Param9_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param9_Value_Continue = ""
		strSQL = "select Para9 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		If Len(Trim(TMPSTR)) > 0 Then
			Param9_Value_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Returns the slot 10 caption from column p10, using the same group-or-default choice as the
	''' other Name functions.
	''' </summary>
	Function Param10_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPGROUPEDPARAMETER As Integer
		
		Param10_Name = ""
		TMPGROUPEDPARAMETER = 0
		strSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				TMPGROUPEDPARAMETER = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
		' No group row, a null V11 and a V11 of 0 all send the lookup to the -1 default row.
		If TMPGROUPEDPARAMETER = 0 Then
			strSQL = "select p10 from parameterconfig where itemgrpcode=-1 "
		Else
			strSQL = "select p10 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
		End If
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' The caption is returned exactly as stored, with no trimming.
				Param10_Name = DatabaseHandles.Recordset2.Fields(0).Value
			End If
		End If
	End Function
	''' <summary>
	''' Builds the alias block for Para10. Null codes become bare &lt;NewRow&gt; markers so row
	''' positions are preserved.
	''' </summary>
	Function Param10_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param10_Alias_Continue = ""
		strSQL = "select Para10 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		' Only an empty result set leaves TMPSTR empty, so that is the only case that returns "".
		If Len(Trim(TMPSTR)) > 0 Then
			Param10_Alias_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
	''' <summary>
	''' Builds the name block for Para10 from the same rows as Param10_Alias_Continue.
	''' </summary>
	Function Param10_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
		Dim strSQL As String
		Dim TMPSTR As String
		
		Param10_Value_Continue = ""
		strSQL = "select Para10 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(strSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPSTR = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			Do While Not DatabaseHandles.Recordset2.EOF
				If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					' Each code goes through MasterParameterCode2Name, so this block prints names
					' where the alias block prints aliases.
					TMPSTR = TMPSTR & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
				End If
				If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
					TMPSTR = TMPSTR & "<NewRow>"
				End If
				DatabaseHandles.Recordset2.MoveNext()
			Loop 
		End If
		If Len(Trim(TMPSTR)) > 0 Then
			' The finished token has the same {TEXT,body,CharSize,CharAlign} shape as every other
			' Continue function here.
			Param10_Value_Continue = "{TEXT," & TMPSTR & "," & CharSize & "," & CharAlign & "}"
		End If
	End Function
End Class
