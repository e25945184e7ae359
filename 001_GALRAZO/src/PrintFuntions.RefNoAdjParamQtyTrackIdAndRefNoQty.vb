' Builds the text that print routines show for the reference rows stored in VchItemRef against one
' item line, chosen by voucher code and item serial number. Every function runs its queries
' through the shared Recordset2 on Connection2. Each one closes Recordset2 before reopening it, so
' calls must not overlap, and each call leaves Recordset2 open at its last position. Method 2 rows
' are printed with their quantities negated, and optionally with parameter names, due date and
' track id. Method 1 rows are printed as they are stored. Every entry ends with " ; ".
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns one entry per Method 2 row, ordered by RefCode. Each entry holds the RefNo, a slot
    ''' for each enabled parameter, the negated quantities with their unit names, and the track id.
    ''' For example, with two parameters, Para1 null, MainQty -5 in unit Pcs and no separate alt
    ''' unit, the entry is "A1, , &lt;Para2 name&gt;, &lt;formatted 5&gt;(Pcs), &lt;TrackId&gt; ; ".
    ''' With no matching rows the result is "".
    ''' </summary>
    Function RefNo_Adj_Param_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim NumberOfParamenter As Integer
        Dim p1, p2, p3, p4, p5 As Boolean
        Dim sql3 As String
        RefNo_Adj_Param_Qty_TrackId = ""

        ' The default parameter count is taken from column V25 of the Configuration2 row with
        ' masterCode 6 and MasterType 6. The other selected columns are not read here. If that row
        ' is missing, the count stays 0 and no parameter slots are printed.
        Dim SQLPRINTDET As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' Recordset2 is shared with the other functions. A State of 1 means it is still open from
        ' an earlier query, and an ADO recordset must be closed before it can be opened again.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLPRINTDET, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            NumberOfParamenter = Recordset2.Fields("V25").Value
        End If

        ' Finds the parent group of the item used on this voucher line. For that group, pno holds
        ' the first NumberOfParameter value from ParameterConfig. Only the first row returned is
        ' checked.
        sql3 = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sql3, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' The group's count replaces the configured default only when the group has V11 = 1
            ' and a non-null pno. Otherwise the V25 value stays in force.
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then NumberOfParamenter = Recordset2.Fields("pno").Value
            End If
        End If

        ' The count switches on flags p1 to pN in order, so a count of 3 enables Para1 to Para3. A
        ' value outside 1 to 5, such as 0 or 6, leaves every flag False, and no parameter slot is
        ' written.
        If NumberOfParamenter = 1 Then
            p1 = True
        ElseIf NumberOfParamenter = 2 Then
            p1 = True
            p2 = True
        ElseIf NumberOfParamenter = 3 Then
            p1 = True
            p2 = True
            p3 = True
        ElseIf NumberOfParamenter = 4 Then
            p1 = True
            p2 = True
            p3 = True
            p4 = True
        ElseIf NumberOfParamenter = 5 Then
            p1 = True
            p2 = True
            p3 = True
            p4 = True
            p5 = True
        End If

        ' The inner query picks the Method 2 rows for this line and reads the item's unit codes
        ' from master1 columns v1, v4 and v8. The outer query turns those codes into the unit
        ' names MU, AU and SU, which are used below to label and compare the quantities.
        sql3 = "select *,(select name from master1 where code=MCode) as MU "
        sql3 = sql3 & " ,(select name from master1 where code=ACode) as AU "
        sql3 = sql3 & " ,(select name from master1 where code=SCode) as SU "
        sql3 = sql3 & " from ("
        sql3 = sql3 & " select refcode,RefNo,T4 as TrackId"
        sql3 = sql3 & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        sql3 = sql3 & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        sql3 = sql3 & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        sql3 = sql3 & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        sql3 = sql3 & " from VchItemRef"
        sql3 = sql3 & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sql3, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Param_Qty_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                ' The RefNo opens the entry with no separator before it. A null RefNo leaves the
                ' entry starting with ", ".
                If Not (IsDBNull(Recordset2.Fields("RefNo").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & "" & Recordset2.Fields("RefNo").Value
                ' An enabled parameter always adds a ", " slot, even when its value is null, so
                ' every entry has the same number of fields. A non-null code is turned into a name
                ' by MasterParameterCode2Name.
                If (p1 = True) Then
                    If Not (IsDBNull(Recordset2.Fields("Para1").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    If (IsDBNull(Recordset2.Fields("Para1").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                End If
                If p2 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para2").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    If (IsDBNull(Recordset2.Fields("Para2").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                End If
                If p3 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para3").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    If (IsDBNull(Recordset2.Fields("Para3").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                End If
                If p4 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para4").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    If (IsDBNull(Recordset2.Fields("Para4").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                End If
                If p5 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para5").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    If (IsDBNull(Recordset2.Fields("Para5").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                End If
                ' MainQty is multiplied by -1 before formatting, so a stored -5 prints as 5 and a
                ' stored 5 prints as -5. The main quantity and its unit name are always added.
                RefNo_Adj_Param_Qty_TrackId = _
                    RefNo_Adj_Param_Qty_TrackId & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value * (-1)) & "(" & Recordset2.Fields("MU").Value & ")"
                ' The alt quantity is shown only when an alt unit exists and its name differs from
                ' the main unit. The sub quantity check sits inside this block, so if MU and AU
                ' are both "Pcs", no sub quantity is printed even when SU differs.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Param_Qty_TrackId = _
                       RefNo_Adj_Param_Qty_TrackId & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value * (-1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Param_Qty_TrackId = _
                            RefNo_Adj_Param_Qty_TrackId & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value * (-1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The track id comes from column T4. A null value still adds an empty ", " slot,
                ' which keeps the field count fixed.
                If Not (IsDBNull(Recordset2.Fields("TrackId").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If (IsDBNull(Recordset2.Fields("TrackId").Value)) Then RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & ", "
                ' Each row ends with " ; ". When any row is present, the full result therefore
                ' ends with this separator.
                RefNo_Adj_Param_Qty_TrackId = RefNo_Adj_Param_Qty_TrackId & " ; "
                Recordset2.MoveNext()
            End While
        End If
    End Function
    ''' <summary>
    ''' Works like RefNo_Adj_Param_Qty_TrackId, with one more field: a due-date slot placed between
    ''' the quantities and the track id. The same rules apply for the parameter count, the negated
    ''' quantities and the empty slots for null values.
    ''' </summary>
    Function RefNo_Adj_Param_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim NumberOfParamenter As Integer
        Dim p1, p2, p3, p4, p5 As Boolean
        Dim sql3 As String
        RefNo_Adj_Param_Qty_DueDate_TrackId = ""

        Dim SQLPRINTDET As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(SQLPRINTDET, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            NumberOfParamenter = Recordset2.Fields("V25").Value
        End If

        ' Applies the same group override as the function above: pno replaces V25 only when V11 =
        ' 1 and pno is not null.
        sql3 = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sql3, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then NumberOfParamenter = Recordset2.Fields("pno").Value
            End If
        End If

        ' Maps the count to cumulative flags as above. A value outside 1 to 5 turns off every
        ' parameter slot.
        If NumberOfParamenter = 1 Then
            p1 = True
        ElseIf NumberOfParamenter = 2 Then
            p1 = True
            p2 = True
        ElseIf NumberOfParamenter = 3 Then
            p1 = True
            p2 = True
            p3 = True
        ElseIf NumberOfParamenter = 4 Then
            p1 = True
            p2 = True
            p3 = True
            p4 = True
        ElseIf NumberOfParamenter = 5 Then
            p1 = True
            p2 = True
            p3 = True
            p4 = True
            p5 = True
        End If

        sql3 = "select *,(select name from master1 where code=MCode) as MU "
        sql3 = sql3 & " ,(select name from master1 where code=ACode) as AU "
        sql3 = sql3 & " ,(select name from master1 where code=SCode) as SU "
        sql3 = sql3 & " from ("
        ' DueDate is added to the inner select so that it can be printed for each row.
        sql3 = sql3 & " select refcode,RefNo,DueDate,T4 as TrackId"
        sql3 = sql3 & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        sql3 = sql3 & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        sql3 = sql3 & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        sql3 = sql3 & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        sql3 = sql3 & " from VchItemRef"
        sql3 = sql3 & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sql3, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Param_Qty_DueDate_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not (IsDBNull(Recordset2.Fields("RefNo").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & "" & Recordset2.Fields("RefNo").Value
                If (p1 = True) Then
                    ' A null parameter still adds an empty slot, so the due date and track id stay
                    ' in fixed positions.
                    If Not (IsDBNull(Recordset2.Fields("Para1").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    If (IsDBNull(Recordset2.Fields("Para1").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "
                End If
                If p2 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para2").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    If (IsDBNull(Recordset2.Fields("Para2").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "
                End If
                If p3 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para3").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    If (IsDBNull(Recordset2.Fields("Para3").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "
                End If
                If p4 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para4").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    If (IsDBNull(Recordset2.Fields("Para4").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "
                End If
                If p5 = True Then
                    If Not (IsDBNull(Recordset2.Fields("Para5").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    If (IsDBNull(Recordset2.Fields("Para5").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "
                End If
                ' The quantities are negated as in the function above, and the same nesting rule
                ' applies to the alt and sub quantities.
                RefNo_Adj_Param_Qty_DueDate_TrackId = _
                    RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value * (-1)) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Param_Qty_DueDate_TrackId = _
                       RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value * (-1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Param_Qty_DueDate_TrackId = _
                            RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value * (-1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The due date is written as day-month-year, with two-digit day and month and a
                ' four-digit year. A null due date leaves an empty slot, so the following track id
                ' keeps its position.
                If Not (IsDBNull(Recordset2.Fields("DueDate").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If (IsDBNull(Recordset2.Fields("DueDate").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "

                If Not (IsDBNull(Recordset2.Fields("TrackId").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If (IsDBNull(Recordset2.Fields("TrackId").Value)) Then RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & ", "

                ' Each row ends with " ; ", as in the other functions.
                RefNo_Adj_Param_Qty_DueDate_TrackId = RefNo_Adj_Param_Qty_DueDate_TrackId & " ; "
                Recordset2.MoveNext()
            End While
        End If
    End Function
    ''' <summary>
    ''' Lists the RefNo of each Method 1 row, ordered by RefCode, with " ; " after each. For
    ''' example, RefNos A1 and B2 give "A1 ; B2 ; ". A row with a null RefNo still adds a bare " ;
    ''' ".
    ''' </summary>
    Function RefNo(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim sql4 As String
        RefNo = ""
        ' Recordset2 is closed here, before the query text is built. That differs from the other
        ' functions in order but has the same effect.
        If Recordset2.State = 1 Then Recordset2.Close()
        sql4 = "select refcode,RefNo from VchItemRef where VchCode=" & TMPVCHCODE & " "
        sql4 = sql4 & " and ItemSrNo=" & Srno & " and Method =1 order by RefCode   "
        Recordset2.Open(sql4, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not (IsDBNull(Recordset2.Fields("RefNo").Value)) Then RefNo = RefNo & "" & Recordset2.Fields("RefNo").Value
                RefNo = RefNo & " ; "
                Recordset2.MoveNext()
            End While
        End If
    End Function
    ''' <summary>
    ''' Lists each Method 1 row as its RefNo followed by ", " and its due date in dd-MM-yyyy form.
    ''' The due date is added only when present, so unlike the Method 2 variant, a missing date
    ''' leaves no empty slot.
    ''' </summary>
    Function RefNo_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim sql4 As String
        RefNo_DueDate = ""
        If Recordset2.State = 1 Then Recordset2.Close()
        sql4 = "select refcode,RefNo,DueDate from VchItemRef where VchCode=" & TMPVCHCODE & " "
        sql4 = sql4 & " and ItemSrNo=" & Srno & " and Method =1 order by RefCode   "
        Recordset2.Open(sql4, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_DueDate = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not (IsDBNull(Recordset2.Fields("RefNo").Value)) Then RefNo_DueDate = RefNo_DueDate & "" & Recordset2.Fields("RefNo").Value
                If Not (IsDBNull(Recordset2.Fields("DueDate").Value)) Then RefNo_DueDate = RefNo_DueDate & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                RefNo_DueDate = RefNo_DueDate & " ; "
                Recordset2.MoveNext()
            End While
        End If
    End Function
    ''' <summary>
    ''' Lists each Method 1 row as its RefNo followed by its quantities and unit names. No
    ''' parameter, due date or track id fields are included, and there is no parameter-count lookup.
    ''' </summary>
    Function RefNo_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim sql3 As String
        RefNo_Qty = ""

        ' Uses the same unit-name lookup as the Method 2 query, but filters on Method = 1.
        sql3 = "select *,(select name from master1 where code=MCode) as MU "
        sql3 = sql3 & " ,(select name from master1 where code=ACode) as AU "
        sql3 = sql3 & " ,(select name from master1 where code=SCode) as SU "
        sql3 = sql3 & " from ("
        sql3 = sql3 & " select refcode,RefNo,MainQty,AltQty,SubQty "
        sql3 = sql3 & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        sql3 = sql3 & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        sql3 = sql3 & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        sql3 = sql3 & " from VchItemRef"
        sql3 = sql3 & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(sql3, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Qty = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not (IsDBNull(Recordset2.Fields("RefNo").Value)) Then RefNo_Qty = RefNo_Qty & "" & Recordset2.Fields("RefNo").Value
                ' Unlike the Method 2 functions, the quantity is formatted with its stored sign,
                ' so a stored 5 prints as 5.
                RefNo_Qty = _
                    RefNo_Qty & ", " & KPMainQtyFormat(Recordset2.Fields("MainQty").Value) & "(" & Recordset2.Fields("MU").Value & ")"
                ' The alt quantity appears only when AU exists and differs from MU. The sub
                ' quantity appears only after that, and only when SU exists and differs from AU.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Qty = _
                       RefNo_Qty & ", " & KPAltQtyFormat(Recordset2.Fields("AltQty").Value) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Qty = _
                            RefNo_Qty & ", " & KPSubQtyFormat(Recordset2.Fields("SubQty").Value) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' Each row ends with " ; ", so two rows produce two separators.
                RefNo_Qty = RefNo_Qty & " ; "
                Recordset2.MoveNext()
            End While
        End If
    End Function
End Class
