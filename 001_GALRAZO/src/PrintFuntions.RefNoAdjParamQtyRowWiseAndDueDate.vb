' Three functions build printable text that lists the reference rows of one item line of a
' voucher, each row giving its reference number, parameter names and negated quantities with unit
' names. Each function runs the same steps on the shared DatabaseHandles.Recordset2 over
' Connection2. It first reads a default parameter count from Configuration2 and may override it
' from the item's parent group. It then turns the count into cumulative Para1 to Para5 flags,
' queries the VchItemRef rows with Method = 2 in RefCode order, and walks them to build the text.
' Every call closes and reopens Recordset2 three times and leaves it on the last query's rows, so
' a caller must not rely on that recordset's position across a call. The variants differ only in
' output shape: one concatenated string, one print line per row, or the concatenated string with a
' due date appended.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns every matching reference row as one string of segments, each ending in " ; ". For
    ''' example, with a parameter count of 2, RefNo "R1", Para1 set, Para2 null, MainQty -5 and AU
    ''' equal to MU "Pcs", the segment is "R1, &lt;Para1 name&gt;, , &lt;5 formatted&gt;(Pcs) ; ".
    ''' With no rows the result is "".
    ''' </summary>
    Function RefNo_Adj_Param_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim dam, TMPSTR As String, KPNoOfPara As Integer
        Dim BOOLPARA1, BOOLPARA2, BOOLPARA3, BOOLPARA4, BOOLPARA5 As Boolean
        RefNo_Adj_Param_Qty = ""
        ' Of the selected columns only V25 is read, as the default parameter count. When no
        ' configuration row matches, KPNoOfPara keeps its initial 0.
        TMPSTR = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' ADODB raises an error when Open is called on a recordset that is already open (State 1),
        ' so it is closed first. The same close-then-open pair precedes every query below.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Cursor type 1 (keyset) and lock type 3 (optimistic) are used here, so RecordCount
        ' reports the real row count for the check that follows.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("V25").value
        ' Finds the parent groups of the items on this voucher and item serial, each with the
        ' first NumberOfParameter configured for that group. Both arguments are Long, so they are
        ' concatenated into the SQL as plain numbers.
        TMPSTR = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first returned group row is examined. The group's count replaces the
            ' configuration default only when its V11 is 1 and pno is not null; otherwise the V25
            ' value stands.
            If DatabaseHandles.Recordset2.Fields("V11").value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").value) Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("pno").value
        End If
        ' The flags are cumulative: a count of n enables Para1 through Paran, so 3 enables Para1,
        ' Para2 and Para3. A count of 0, or any value outside 1 to 5, enables none, and no
        ' parameter slots are printed.
        If KPNoOfPara = 1 Then
            BOOLPARA1 = True
        ElseIf KPNoOfPara = 2 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
        ElseIf KPNoOfPara = 3 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
        ElseIf KPNoOfPara = 4 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
        ElseIf KPNoOfPara = 5 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
            BOOLPARA5 = True
        End If
        ' The inner select takes v1, v4 and v8 of the item's master1 row as the codes MCode, ACode
        ' and SCode. The outer select turns those codes into the names MU, AU and SU, which are
        ' printed after each quantity and compared to decide which quantities appear.
        TMPSTR = "select *,(select name from master1 where code=MCode) as MU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=ACode) as AU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=SCode) as SU "
        TMPSTR = TMPSTR & " from ("
        TMPSTR = TMPSTR & " select refcode,RefNo,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        TMPSTR = TMPSTR & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        TMPSTR = TMPSTR & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        TMPSTR = TMPSTR & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        TMPSTR = TMPSTR & " from VchItemRef"
        ' Only rows for this voucher code and item serial with Method = 2 are listed, and ordering
        ' by RefCode fixes the order of the output segments.
        TMPSTR = TMPSTR & " where VchCode=" & TMPVCHCODE &
            " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' This query opens with cursor type 2, while the two queries before it use type 1.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 2, 3)
        dam = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then


            Do While Not DatabaseHandles.Recordset2.EOF
                ' A null RefNo adds nothing, so that segment begins directly with the ", " of the
                ' next field.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").value) Then dam = dam & "" & DatabaseHandles.Recordset2.Fields("RefNo").value
                If BOOLPARA1 = True Then
                    ' Each enabled parameter always adds a ", " slot: the parameter's name when it
                    ' is set, or just the separator when it is null. This keeps the columns in the
                    ' same positions across rows.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para1").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", "
                End If
                If BOOLPARA2 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para2").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", "
                End If
                If BOOLPARA3 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para3").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", "
                End If
                If BOOLPARA4 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para4").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", "
                End If
                If BOOLPARA5 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para5").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", "
                End If
                ' Quantities are multiplied by -1 before formatting, so a stored -5 prints as 5.
                ' The main quantity and MU are appended for every row, whatever the other units
                ' are.
                dam = dam & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").value & ")"
                ' The alternate quantity prints only when AU is non-null and differs by name from
                ' MU. The sub quantity is checked only inside that branch, and prints only when SU
                ' is non-null and differs from AU. For example, MU "Box", AU "Pcs" and SU "Pcs"
                ' print the main and alternate quantities but not the sub quantity.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").value) AndAlso DatabaseHandles.Recordset2.Fields("MU").value <> DatabaseHandles.Recordset2.Fields("AU").value Then
                    dam = dam & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").value) AndAlso DatabaseHandles.Recordset2.Fields("AU").value <> DatabaseHandles.Recordset2.Fields("SU").value Then dam = dam & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").value & ")"

                End If
                ' Every row, even one with all fields null, ends with " ; ", so the final string
                ' ends with that terminator whenever any row was read.
                dam = dam & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' The function returns the accumulated text, which is "" when the query returned no rows.
        RefNo_Adj_Param_Qty = dam
    End Function
    ''' <summary>
    ''' Same lookup and per-row text as RefNo_Adj_Param_Qty, but each row becomes its own output
    ''' line wrapped in "{SET_LEFT,*}{TEXT,&lt;row text&gt;,80,L}" followed by a newline, instead of
    ''' being joined into one string.
    ''' </summary>
    Function RefNo_Adj_Param_Qty_Row_Wise(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim dam, TMPSTR As String, KPNoOfPara As Integer
        Dim BOOLPARA1, BOOLPARA2, BOOLPARA3, BOOLPARA4, BOOLPARA5 As Boolean
        RefNo_Adj_Param_Qty_Row_Wise = ""
        ' The parameter count is resolved exactly as in RefNo_Adj_Param_Qty: the V25 default
        ' first, then the group override below.
        TMPSTR = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("V25").value

        TMPSTR = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The override again reads only the first group row and applies only when V11 is 1 and
            ' pno is non-null.
            If DatabaseHandles.Recordset2.Fields("V11").value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").value) Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("pno").value
        End If

        ' Cumulative flags, as in the first function. A count outside 1 to 5 leaves all five flags
        ' False.
        If KPNoOfPara = 1 Then
            BOOLPARA1 = True
        ElseIf KPNoOfPara = 2 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
        ElseIf KPNoOfPara = 3 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
        ElseIf KPNoOfPara = 4 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
        ElseIf KPNoOfPara = 5 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
            BOOLPARA5 = True
        End If
        TMPSTR = "select *,(select name from master1 where code=MCode) as MU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=ACode) as AU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=SCode) as SU "
        TMPSTR = TMPSTR & " from ("
        TMPSTR = TMPSTR & " select refcode,RefNo,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        TMPSTR = TMPSTR & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        TMPSTR = TMPSTR & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        TMPSTR = TMPSTR & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        TMPSTR = TMPSTR & " from VchItemRef"
        ' Same row filter and RefCode order as the first function, so line order matches the
        ' segment order there.
        TMPSTR = TMPSTR & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 2, 3)
        dam = ""
        ' Here dam holds only the current row's text, unlike the first function, where it
        ' accumulates all rows.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then


            Do While Not DatabaseHandles.Recordset2.EOF
                ' Emits the previous row's text as a line before building the current row, then
                ' clears dam. The last row is flushed after the loop. Because every row's text
                ' ends with " ; ", the Trim check skips only the empty dam of the first pass. For
                ' example, rows R1 and R2 give two lines, R1's written here at the start of R2's
                ' pass and R2's written after the loop.
                If Len(Trim(dam)) > 0 Then RefNo_Adj_Param_Qty_Row_Wise = RefNo_Adj_Param_Qty_Row_Wise & "{SET_LEFT,*}{TEXT," & dam & ",80,L}" & vbNewLine
                dam = ""
                ' From here the row text is built exactly as in RefNo_Adj_Param_Qty: RefNo, the
                ' enabled parameter slots, then the quantities.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").value) Then dam = dam & "" & DatabaseHandles.Recordset2.Fields("RefNo").value
                If BOOLPARA1 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para1").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", "
                End If
                If BOOLPARA2 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para2").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", "
                End If
                If BOOLPARA3 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para3").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", "
                End If
                If BOOLPARA4 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para4").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", "
                End If
                If BOOLPARA5 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para5").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", "
                End If
                ' The sign is reversed and the main quantity with MU is always appended. The
                ' alternate and sub quantities depend on the unit-name comparisons below.
                dam = dam & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").value) AndAlso DatabaseHandles.Recordset2.Fields("MU").value <> DatabaseHandles.Recordset2.Fields("AU").value Then
                    dam = dam & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").value) AndAlso DatabaseHandles.Recordset2.Fields("AU").value <> DatabaseHandles.Recordset2.Fields("SU").value Then dam = dam & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").value & ")"

                End If
                ' Each row's line text keeps the trailing " ; ", as the segments do in the first
                ' function.
                dam = dam & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Writes the final row, which the in-loop flush never reaches. With no rows, dam is "" and
        ' the function's return value stays "".
        If Len(Trim(dam)) > 0 Then RefNo_Adj_Param_Qty_Row_Wise = RefNo_Adj_Param_Qty_Row_Wise & "{SET_LEFT,*}{TEXT," & dam & ",80,L}" & vbNewLine
    End Function
    ''' <summary>
    ''' Same as RefNo_Adj_Param_Qty, except that each row segment also ends with the reference's due
    ''' date after the quantities. Segments are joined into one string with " ; " terminators.
    ''' </summary>
    Function RefNo_Adj_Param_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim dam, TMPSTR As String, KPNoOfPara As Integer
        Dim BOOLPARA1, BOOLPARA2, BOOLPARA3, BOOLPARA4, BOOLPARA5 As Boolean
        RefNo_Adj_Param_Qty_DueDate = ""
        TMPSTR = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        ' Default parameter count from V25, left at 0 when no configuration row exists.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("V25").value
        TMPSTR = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Group override applies only when the first group row has V11 = 1 and a non-null pno.
            If DatabaseHandles.Recordset2.Fields("V11").value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").value) Then KPNoOfPara = DatabaseHandles.Recordset2.Fields("pno").value
        End If
        ' Cumulative Para flags, the same mapping as in the other two functions.
        If KPNoOfPara = 1 Then
            BOOLPARA1 = True
        ElseIf KPNoOfPara = 2 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
        ElseIf KPNoOfPara = 3 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
        ElseIf KPNoOfPara = 4 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
        ElseIf KPNoOfPara = 5 Then
            BOOLPARA1 = True
            BOOLPARA2 = True
            BOOLPARA3 = True
            BOOLPARA4 = True
            BOOLPARA5 = True
        End If
        TMPSTR = "select *,(select name from master1 where code=MCode) as MU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=ACode) as AU "
        TMPSTR = TMPSTR & " ,(select name from master1 where code=SCode) as SU "
        TMPSTR = TMPSTR & " from ("
        ' DueDate is the only column this query adds to the inner select of the other two
        ' functions.
        TMPSTR = TMPSTR & " select refcode,RefNo,DueDate,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        TMPSTR = TMPSTR & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        TMPSTR = TMPSTR & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        TMPSTR = TMPSTR & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        TMPSTR = TMPSTR & " from VchItemRef"
        TMPSTR = TMPSTR & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' Opened with cursor type 2, like the row queries of the other functions.
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, 2, 3)
        dam = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then


            Do While Not DatabaseHandles.Recordset2.EOF
                ' As in the first function, dam is never cleared, so each row's segment is
                ' appended after the previous row's " ; ".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").value) Then dam = dam & "" & DatabaseHandles.Recordset2.Fields("RefNo").value
                If BOOLPARA1 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para1").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").value) Then dam = dam & ", "
                End If
                If BOOLPARA2 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para2").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").value) Then dam = dam & ", "
                End If
                If BOOLPARA3 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para3").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").value) Then dam = dam & ", "
                End If
                If BOOLPARA4 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para4").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").value) Then dam = dam & ", "
                End If
                If BOOLPARA5 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", " & MasterParameterCode2Name((DatabaseHandles.Recordset2.Fields("Para5").value))
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").value) Then dam = dam & ", "
                End If
                ' Main quantity with its sign reversed, then the alternate and sub quantities
                ' under the same unit-name rules as the first function.
                dam = dam & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").value) AndAlso DatabaseHandles.Recordset2.Fields("MU").value <> DatabaseHandles.Recordset2.Fields("AU").value Then
                    dam = dam & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").value) AndAlso DatabaseHandles.Recordset2.Fields("AU").value <> DatabaseHandles.Recordset2.Fields("SU").value Then dam = dam & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").value & ")"

                End If
                ' The due date comes after every quantity slot, formatted as two-digit day,
                ' two-digit month and four-digit year joined by hyphens.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").value) Then dam = dam & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").value, "dd-MM-yyyy")
                ' A null due date still adds an empty ", " slot, so the segment has the same
                ' number of fields as rows that have a date.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").value) Then dam = dam & ", "
                dam = dam & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Returns the joined segments, or "" when no reference row matched.
        RefNo_Adj_Param_Qty_DueDate = dam
    End Function

End Class
