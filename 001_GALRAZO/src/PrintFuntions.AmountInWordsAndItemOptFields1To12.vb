' Builds the text for printed voucher fields: voucher amounts spelled out in words, and item
' optional-field values. Every function runs its SQL on the shared DatabaseHandles.Recordset2 over
' Connection2, so each call closes whatever that recordset held and leaves it open on its own last
' query. Amount functions look up a currency name (printname) and a sub-unit name (T1) in master1
' through TRAN1.v23, then pass the amount and both names to NumberToWords.ToCurrencyWords. The
' Line1 and Line2 variants split one wording at TempChar characters, so a caller using the same
' TempChar for both gets two pieces with no overlap. On no rows or a NULL amount, every function
' returns an empty string.
Option Strict Off
Option Explicit On

Partial Public Class PrintFuntions

	''' <summary>
	''' Returns the tail of the wording of TRAN1.amount, from character TempChar + 1 for up to 300
	''' characters; the head is the first TempChar characters of the same wording.
	''' </summary>
	Function Amount_Grand_Total_In_Words_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Dim TMPCCSTRING As String
		Dim TMPCCSTRINGSUB As String

		Amount_Grand_Total_In_Words_Line2 = ""
		' The first query only fetches the currency names. It has no Cancelled filter, so the
		' names come from the voucher's TRAN1 row even when the amount query below finds nothing.
		tmpSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
		' Recordset2 is shared by every function here, so it is closed before reuse; Open on an
		' already open recordset would fail.
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		' Only the first row is read. If no row matches, both names stay Nothing and are passed
		' that way to ToCurrencyWords.
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			' A NULL column becomes Nothing rather than DBNull, so a string can be passed on to
			' ToCurrencyWords.
			TMPCCSTRING = If(IsDBNull(DatabaseHandles.Recordset2.Fields("ccstring").Value), Nothing, DatabaseHandles.Recordset2.Fields("ccstring").Value)
			TMPCCSTRINGSUB = If(IsDBNull(DatabaseHandles.Recordset2.Fields("ccsubstring").Value), Nothing, DatabaseHandles.Recordset2.Fields("ccsubstring").Value)
		End If
		' The second query reopens the same recordset, which discards the name row read above; the
		' names survive only in the local variables.
		tmpSQL = "SELECT amount FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' With TempChar = 40 and an 85-character wording, Mid returns characters 41 to 85.
				' With the default 300, the result is empty unless the wording is longer than 300
				' characters.
				Amount_Grand_Total_In_Words_Line2 = Mid(NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, TMPCCSTRING, TMPCCSTRINGSUB), TempChar + 1, 300)

			End If
		End If
	End Function

	''' <summary>
	''' Spells out the total of tran2.v11 over the voucher's TranType 1 rows whose SrNo is above
	''' 1000, always as a positive amount.
	''' </summary>
	Function Consumed_Amount_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Dim TMPCCSTRING As String
		Dim TMPCCSTRINGSUB As String

		Consumed_Amount_In_Words = ""
		' The names are read from TRAN1 in a separate query before the sum, for the same reason as
		' in Amount_Grand_Total_In_Words_Line2.
		tmpSQL = "SELECT (select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & "  "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			TMPCCSTRING = If(IsDBNull(DatabaseHandles.Recordset2.Fields("ccstring").Value), Nothing, DatabaseHandles.Recordset2.Fields("ccstring").Value)
			TMPCCSTRINGSUB = If(IsDBNull(DatabaseHandles.Recordset2.Fields("ccsubstring").Value), Nothing, DatabaseHandles.Recordset2.Fields("ccsubstring").Value)
		End If
		' SUM with no aggregate grouping always yields one row. When no tran2 row matches, that
		' row holds NULL, and the IsDBNull check below returns an empty string.
		tmpSQL = "select sum(v11) from tran2 where vchcode=" & TMPVCHCODE & " and TranType=1 and SrNo>1000  "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' This first conversion is the final result for zero or positive sums.
				Consumed_Amount_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, TMPCCSTRING, TMPCCSTRINGSUB)
				' A negative sum is converted again from its negated value and replaces the result
				' above; for example, -1250.5 is spelled as 1250.5.
				If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then Consumed_Amount_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value * -1, TMPCCSTRING, TMPCCSTRINGSUB)
			End If
		End If
	End Function

	''' <summary>
	''' Spells out the voucher's total GST, IGSTAmt + cGSTAmt + sGSTAmt summed over its gstsummary
	''' rows, as a positive amount.
	''' </summary>
	Function Tax_Amount_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As Double

		Tax_Amount_In_Words = ""
		' Grouping by vchcode gives one row for the voucher, or no row when gstsummary has nothing
		' for it. The currency names are looked up through tran1.v23 with IN, because the query's
		' base table is gstsummary, not TRAN1.
		tmpSQL = "  SELECT sum(IGSTAmt +cGSTAmt + sGSTAmt) as amount,(select printname from master1 where code in (select v23 from tran1 where vchcode = gstsummary.vchcode )) as ccstring"
		tmpSQL = tmpSQL & "   ,(select T1 from master1 where code in (select v23 from tran1 where vchcode = gstsummary.vchcode )) as ccsubstring "
		tmpSQL = tmpSQL & " FROM gstsummary WHERE VCHCODE= " & TMPVCHCODE & " group by vchcode"
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		' TMPAMT is a Double here, so the sign test and negation below work numerically.
		TMPAMT = 0
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				TMPAMT = DatabaseHandles.Recordset2.Fields(0).Value
				' Negates a negative total, so -180 is spelled as 180.
				If TMPAMT < 0 Then TMPAMT = TMPAMT * -1
				' Appending "" turns a DBNull name column into an empty string before it is passed
				' on.
				Tax_Amount_In_Words = NumberToWords.ToCurrencyWords(TMPAMT, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & "")
			End If
		End If
	End Function


	''' <summary>
	''' Spells out the sum of the voucher's positive v8 values on its TranType 0 tran2 rows;
	''' negative and zero v8 values are left out of the sum.
	''' </summary>
	Function Amount_In_Words_Acc_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words_Acc_Vch = ""
		' The price subquery gives NULL when no tran2 row qualifies. That NULL lands in field 0,
		' so the function then returns "".
		tmpSQL = "SELECT (select  sum(v8) from  tran2 where vchcode = tran1.vchcode and trantype  = 0 and tran2.v8 > 0  ) as price ,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		' Cancelled vouchers give no row, so they print no wording.
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Amount_In_Words_Acc_Vch = NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & "")
			End If
		End If
	End Function

	''' <summary>
	''' Returns the first TempChar characters of the same wording that Amount_In_Words_Acc_Vch
	''' builds.
	''' </summary>
	Function Amount_In_Words_Line1_Acc_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words_Line1_Acc_Vch = ""
		tmpSQL = "SELECT (select  sum(v8) from  tran2 where vchcode = tran1.vchcode and trantype  = 0 and tran2.v8 > 0  ) as price ,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' With TempChar = 60, Mid(text, 1, 60) keeps characters 1 to 60. A shorter wording
				' is returned whole.
				Amount_In_Words_Line1_Acc_Vch = Mid(NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & ""), 1, TempChar)
			End If
		End If
	End Function

	''' <summary>
	''' Returns the rest of the Acc_Vch wording after the first TempChar characters, capped at 300
	''' characters.
	''' </summary>
	Function Amount_In_Words_Line2_Acc_Vch(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words_Line2_Acc_Vch = ""
		tmpSQL = "SELECT (select  sum(v8) from  tran2 where vchcode = tran1.vchcode and trantype  = 0 and tran2.v8 > 0 ) as price,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' Pairs with Amount_In_Words_Line1_Acc_Vch: with TempChar = 60 in both calls,
				' Line1 covers characters 1–60 and this covers 61–360.
				Amount_In_Words_Line2_Acc_Vch = Mid(NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & ""), TempChar + 1, 300)
			End If
		End If
	End Function

	''' <summary>
	''' Spells out TRAN1.amount for a voucher that is not cancelled, reading the amount and both
	''' currency names in one query.
	''' </summary>
	Function Amount_In_Words(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words = ""
		' Field order matters: the amount is read as field 0, printname as field 1 and T1 as field
		' 2.
		tmpSQL = "SELECT amount,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Amount_In_Words = NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & "")
			End If
		End If
	End Function

	''' <summary>
	''' Head of the TRAN1.amount wording, cut to TempChar characters; the default 300 keeps the
	''' whole text when it fits in 300 characters.
	''' </summary>
	Function Amount_In_Words_Line1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words_Line1 = ""
		tmpSQL = "SELECT amount,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' Mid is 1-based, so start 1 with length TempChar takes exactly the first TempChar
				' characters.
				Amount_In_Words_Line1 = Mid(NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & ""), 1, TempChar)
			End If
		End If
	End Function

	''' <summary>
	''' Tail of the TRAN1.amount wording, starting right after the characters returned by
	''' Amount_In_Words_Line1 with the same TempChar.
	''' </summary>
	Function Amount_In_Words_Line2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByRef TempChar As Long = 300) As String
		Dim tmpSQL As String
		Dim TMPAMT As String

		Amount_In_Words_Line2 = ""
		tmpSQL = "SELECT amount,(select printname from master1 where code=TRAN1.v23) as ccstring"
		tmpSQL = tmpSQL & " ,(select T1 from master1 where code=TRAN1.v23) as ccsubstring "
		tmpSQL = tmpSQL & " FROM TRAN1 WHERE VCHCODE=" & TMPVCHCODE & " and Cancelled = 0 "
		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' If the wording is no longer than TempChar characters, the start lies past the
				' end and Mid returns "", so the second print line stays blank.
				Amount_In_Words_Line2 = Mid(NumberToWords.ToCurrencyWords(DatabaseHandles.Recordset2.Fields(0).Value, DatabaseHandles.Recordset2.Fields(1).Value & "", DatabaseHandles.Recordset2.Fields(2).Value & ""), TempChar + 1, 300)
			End If
		End If
	End Function

	''' <summary>
	''' Returns the optional field stored in master1 column t51 for the item on one voucher line.
	''' The line is found by vchcode, srno and TranType 1, and the item through tran2.mastercode1.
	''' </summary>
	Function Item_Opt_Field1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field1 = ""
		' IN allows more than one master1 row, but only the first one returned is used below.
		tmpSQL = "select t51 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		' A missing line or a NULL t51 leaves the result empty, and MasterOptFldCode2Name is then
		' not called.
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' The stored value is not returned as is; it is passed to MasterOptFldCode2Name,
				' and that function's result is returned.
				Item_Opt_Field1 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup as Item_Opt_Field1, but reads column t52; field n maps to column t(50 + n).
	''' </summary>
	Function Item_Opt_Field2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field2 = ""
		tmpSQL = "select t52 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field2 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t53.
	''' </summary>
	Function Item_Opt_Field3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field3 = ""
		tmpSQL = "select t53 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field3 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t54.
	''' </summary>
	Function Item_Opt_Field4(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field4 = ""
		tmpSQL = "select t54 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field4 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t55.
	''' </summary>
	Function Item_Opt_Field5(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field5 = ""
		tmpSQL = "select t55 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field5 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t56.
	''' </summary>
	Function Item_Opt_Field6(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field6 = ""
		tmpSQL = "select t56 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field6 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t57 (7 + 50).
	''' </summary>
	Function Item_Opt_Field7(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field7 = ""
		tmpSQL = "select t57 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field7 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t58.
	''' </summary>
	Function Item_Opt_Field8(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field8 = ""
		tmpSQL = "select t58 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field8 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t59.
	''' </summary>
	Function Item_Opt_Field9(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field9 = ""
		tmpSQL = "select t59 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field9 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t60.
	''' </summary>
	Function Item_Opt_Field10(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field10 = ""
		tmpSQL = "select t60 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field10 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t61.
	''' </summary>
	Function Item_Opt_Field11(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field11 = ""
		tmpSQL = "select t61 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				Item_Opt_Field11 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

	''' <summary>
	''' Same lookup pattern, reading column t62, the last of the twelve optional-field columns read
	''' here.
	''' </summary>
	Function Item_Opt_Field12(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
		Dim tmpSQL As String
		Dim TMPAMT As String
		Item_Opt_Field12 = ""
		tmpSQL = "select t62 from master1 where code in (select mastercode1 from tran2 where trantype=1 and srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ") "

		If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
		DatabaseHandles.Recordset2.Open(tmpSQL, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
		TMPAMT = ""
		If DatabaseHandles.Recordset2.RecordCount > 0 Then
			If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
				' Like every function in this class, it leaves Recordset2 open on its query; the
				' next caller's State check closes it.
				Item_Opt_Field12 = MasterOptFldCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
			End If
		End If
	End Function

End Class
