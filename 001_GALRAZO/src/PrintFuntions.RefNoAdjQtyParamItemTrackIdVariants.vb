' Builds printable summary strings for the references adjusted against one item line of a voucher.
' Each function reads the VchItemRef rows with Method = 2 for one VchCode and ItemSrNo, ordered by
' RefCode, and joins them into a single string. In that string each row becomes its RefNo, then
' comma-separated fields, then " ; ". The functions differ only in the fields they add: negated
' quantities with unit names from master1, parameter names, the item name, the T4 column as
' TrackId, or a DueDate. All of them reopen the shared Recordset2 on Connection2, so a caller must
' be done reading Recordset2 before calling any of them.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns one entry per adjusted reference with its reference number and main quantity, plus
    ''' the alternate and sub quantities when their unit names differ. Stored quantities are
    ''' multiplied by -1 before formatting, so a stored -5 is formatted as 5.
    ''' </summary>
    Function RefNo_Adj_Qty(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Qty = ""
        Dim strVchSql As String
        ' The inner query takes the item's v1, v4 and v8 codes from master1 as MCode, ACode and
        ' SCode. The outer query turns each code into a name (MU, AU, SU), which is null when the
        ' code matches no master1 row.
        strVchSql = "select *,(select name from master1 where code=MCode) as MU "
        strVchSql = strVchSql & " ,(select name from master1 where code=ACode) as AU "
        strVchSql = strVchSql & " ,(select name from master1 where code=SCode) as SU "
        strVchSql = strVchSql & " from ("
        strVchSql = strVchSql & " select refcode,RefNo,MainQty,AltQty,SubQty "
        strVchSql = strVchSql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        strVchSql = strVchSql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        strVchSql = strVchSql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        strVchSql = strVchSql & " from VchItemRef"
        ' Both Long arguments are written into the SQL text as plain numbers, and only Method = 2
        ' rows are read.
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2) as m order by RefCode "

        ' Recordset2 is shared by every function here. Closing it first lets it be reopened with
        ' the new query, and it discards whatever result a caller had open on it.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Qty = ""
        ' When the count is not positive the loop is skipped and the empty string set above is
        ' returned.
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' A null RefNo adds nothing, so that entry starts directly with the ", " before
                ' its quantity.
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Qty = RefNo_Adj_Qty & "" & Recordset2.Fields("RefNo").Value

                ' The main quantity is appended for every row, whatever its units. For MainQty -12
                ' and MU "Pcs" this adds ", " plus the formatted 12 and "(Pcs)".
                RefNo_Adj_Qty = RefNo_Adj_Qty & ", " & KPMainQtyFormat((Recordset2.Fields("MainQty").Value * -1)) & "(" & Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity is shown only when AU exists and differs from MU. If MU
                ' and AU are both "Pcs", the entry stops after the main quantity and SU is never
                ' checked.
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Qty = RefNo_Adj_Qty & ", " & KPAltQtyFormat((Recordset2.Fields("AltQty").Value * -1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    ' The sub quantity sits inside the alternate branch and is compared with AU,
                    ' not MU. So MU "Box", AU "Pcs" and SU "Box" still print all three quantities.
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Qty = RefNo_Adj_Qty & ", " & KPSubQtyFormat((Recordset2.Fields("SubQty").Value * -1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' Every row ends with " ; ", including one whose RefNo is null, so a non-empty
                ' result always finishes with that separator.
                RefNo_Adj_Qty = RefNo_Adj_Qty & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Returns one entry per adjusted reference with its reference number and the names of up to
    ''' five parameter codes. The number of parameters printed comes from a configured count,
    ''' replaced by the item group's own count when that group enables it.
    ''' </summary>
    Function RefNo_Adj_Param(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Param = ""

        Dim Pcount As Integer, Para1 As Boolean = False, Para2 As Boolean = False, Para3 As Boolean = False, Para4 As Boolean = False, Para5 As Boolean = False
        Dim strVchSql As String
        ' V25 of the Configuration2 row with masterCode 6 and MasterType 6 gives the default
        ' parameter count. With no such row, Pcount keeps its initial 0.
        strVchSql = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            Pcount = Recordset2.Fields("V25").Value
        End If

        ' Finds the master1 parent group of the item on this line. The column pno is the first
        ' NumberOfParameter configured for that group in ParameterConfig.
        strVchSql = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
        If Recordset2.RecordCount > 0 Then
            ' Only the first returned group row is consulted. When its V11 is 1 and pno is not
            ' null, pno replaces the configured count, e.g. V25 = 3 and pno = 2 give Pcount 2.
            If Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(Recordset2.Fields("pno").Value) Then Pcount = Recordset2.Fields("pno").Value
            End If
        End If

        ' Pcount turns on the first Pcount parameter flags in order. Any value outside 1 to 5
        ' leaves all flags False, including the 0 left when no configuration row exists, and each
        ' entry then holds only RefNo and " ; ".
        If Pcount = 1 Then
            Para1 = True
        ElseIf Pcount = 2 Then
            Para1 = True : Para2 = True
        ElseIf Pcount = 3 Then
            Para1 = True : Para2 = True : Para3 = True
        ElseIf Pcount = 4 Then
            Para1 = True : Para2 = True : Para3 = True : Para4 = True
        ElseIf Pcount = 5 Then
            Para1 = True : Para2 = True : Para3 = True : Para4 = True : Para5 = True
        End If

        strVchSql = " select refcode,RefNo,Para1,Para2,Para3,Para4,Para5"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2  order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Param = ""

        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                ' Entries use the same layout as the quantity variant: RefNo (omitted when null),
                ' then one ", "-prefixed field per enabled parameter, then " ; ".
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & "" & Recordset2.Fields("RefNo").Value
                If Para1 = True Then
                    ' A non-null parameter code is turned into text by MasterParameterCode2Name. A
                    ' null code still adds ", " so later parameters keep their position: with
                    ' Pcount 2, RefNo R1, Para1 null and Para2 7, the entry is "R1, , " followed
                    ' by the name for 7 and " ; ".
                    If Not IsDBNull(Recordset2.Fields("Para1").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para1").Value)
                    If IsDBNull(Recordset2.Fields("Para1").Value) = True Then RefNo_Adj_Param = RefNo_Adj_Param & ", "
                End If
                If Para2 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para2").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para2").Value)
                    If IsDBNull(Recordset2.Fields("Para2").Value) = True Then RefNo_Adj_Param = RefNo_Adj_Param & ", "
                End If
                If Para3 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para3").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para3").Value)
                    If IsDBNull(Recordset2.Fields("Para3").Value) = True Then RefNo_Adj_Param = RefNo_Adj_Param & ", "
                End If
                If Para4 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para4").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para4").Value)
                    If IsDBNull(Recordset2.Fields("Para4").Value) = True Then RefNo_Adj_Param = RefNo_Adj_Param & ", "
                End If
                If Para5 = True Then
                    If Not IsDBNull(Recordset2.Fields("Para5").Value) Then RefNo_Adj_Param = RefNo_Adj_Param & ", " & MasterParameterCode2Name(Recordset2.Fields("Para5").Value)
                    If IsDBNull(Recordset2.Fields("Para5").Value) = True Then RefNo_Adj_Param = RefNo_Adj_Param & ", "
                End If
                RefNo_Adj_Param = RefNo_Adj_Param & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Returns one entry per adjusted reference with its reference number and the master1 name of
    ''' the row's ItemCode.
    ''' </summary>
    Function RefNo_Adj_Item(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Item = ""
        Dim strVchSql As String
        strVchSql = "select refcode,RefNo,ItemCode,(select name from master1 where code=ItemCode) as IName"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2 order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Item = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Item = RefNo_Adj_Item & "" & Recordset2.Fields("RefNo").Value
                If Not IsDBNull(Recordset2.Fields("IName").Value) Then RefNo_Adj_Item = RefNo_Adj_Item & ", " & Recordset2.Fields("IName").Value
                ' A null IName, which occurs when ItemCode matches no master1 row, still writes
                ' the separator, so the entry is the RefNo followed by ", " and " ; ".
                If IsDBNull(Recordset2.Fields("IName").Value) = True Then RefNo_Adj_Item = RefNo_Adj_Item & ", "
                RefNo_Adj_Item = RefNo_Adj_Item & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Returns one entry per adjusted reference with its reference number and the row's T4 column,
    ''' read under the alias TrackId.
    ''' </summary>
    Function RefNo_Adj_TrackId(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_TrackId = ""
        Dim strVchSql As String
        strVchSql = " select refcode,RefNo,T4 as TrackId"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2  order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_TrackId = RefNo_Adj_TrackId & "" & Recordset2.Fields("RefNo").Value
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Adj_TrackId = RefNo_Adj_TrackId & ", " & Recordset2.Fields("TrackId").Value
                ' A null T4 keeps the ", " separator, giving "R5,  ; " for RefNo R5.
                If IsDBNull(Recordset2.Fields("TrackId").Value) = True Then RefNo_Adj_TrackId = RefNo_Adj_TrackId & ", "
                RefNo_Adj_TrackId = RefNo_Adj_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Works like RefNo_Adj_Qty, with the row's DueDate appended after the quantities.
    ''' </summary>
    Function RefNo_Adj_Qty_DueDate(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Qty_DueDate = ""
        Dim strVchSql As String
        strVchSql = "select *,(select name from master1 where code=MCode) as MU "
        strVchSql = strVchSql & " ,(select name from master1 where code=ACode) as AU "
        strVchSql = strVchSql & " ,(select name from master1 where code=SCode) as SU "
        strVchSql = strVchSql & " from ("
        strVchSql = strVchSql & " select refcode,RefNo,DueDate,MainQty,AltQty,SubQty "
        strVchSql = strVchSql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        strVchSql = strVchSql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        strVchSql = strVchSql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2) as m order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Qty_DueDate = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & "" & Recordset2.Fields("RefNo").Value

                RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & ", " & KPMainQtyFormat((Recordset2.Fields("MainQty").Value * -1)) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & ", " & KPAltQtyFormat((Recordset2.Fields("AltQty").Value * -1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & ", " & KPSubQtyFormat((Recordset2.Fields("SubQty").Value * -1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' DueDate is formatted with a two-digit day and month and a four-digit year,
                ' joined by hyphens. A null DueDate leaves only the ", ", so the field still holds
                ' its place.
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(Recordset2.Fields("DueDate").Value) = True Then RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & ", "
                RefNo_Adj_Qty_DueDate = RefNo_Adj_Qty_DueDate & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Works like RefNo_Adj_Qty, with the T4 column (aliased TrackId) appended after the
    ''' quantities. A null TrackId still adds ", ".
    ''' </summary>
    Function RefNo_Adj_Qty_TrackId(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Qty_TrackId = ""
        Dim strVchSql As String
        strVchSql = "select *,(select name from master1 where code=MCode) as MU "
        strVchSql = strVchSql & " ,(select name from master1 where code=ACode) as AU "
        strVchSql = strVchSql & " ,(select name from master1 where code=SCode) as SU "
        strVchSql = strVchSql & " from ("
        strVchSql = strVchSql & " select refcode,RefNo,T4 as TrackId,MainQty,AltQty,SubQty "
        strVchSql = strVchSql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        strVchSql = strVchSql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        strVchSql = strVchSql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2) as m order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Qty_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & "" & Recordset2.Fields("RefNo").Value

                RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & ", " & KPMainQtyFormat((Recordset2.Fields("MainQty").Value * -1)) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & ", " & KPAltQtyFormat((Recordset2.Fields("AltQty").Value * -1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & ", " & KPSubQtyFormat((Recordset2.Fields("SubQty").Value * -1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' TrackId is written last, after any alternate and sub quantities, so its position
                ' in an entry shifts with how many quantities were shown.
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If IsDBNull(Recordset2.Fields("TrackId").Value) = True Then RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & ", "
                RefNo_Adj_Qty_TrackId = RefNo_Adj_Qty_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If
    End Function

    ''' <summary>
    ''' Combines the quantity variants: RefNo, then the quantities, then DueDate, then TrackId. Each
    ''' of the last two is written as a bare ", " when null.
    ''' </summary>
    Function RefNo_Adj_Qty_DueDate_TrackId(TMPVCHCODE As Long, Srno As Long) As String
        RefNo_Adj_Qty_DueDate_TrackId = ""
        Dim strVchSql As String
        strVchSql = "select *,(select name from master1 where code=MCode) as MU "
        strVchSql = strVchSql & " ,(select name from master1 where code=ACode) as AU "
        strVchSql = strVchSql & " ,(select name from master1 where code=SCode) as SU "
        strVchSql = strVchSql & " from ("
        ' T4 is aliased TrackId in the inner query, so the outer select * exposes it under that
        ' name next to MU, AU and SU.
        strVchSql = strVchSql & " select refcode,RefNo,DueDate,T4 as TrackId,MainQty,AltQty,SubQty "
        strVchSql = strVchSql & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        strVchSql = strVchSql & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        strVchSql = strVchSql & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        strVchSql = strVchSql & " from VchItemRef"
        strVchSql = strVchSql & " where VchCode=" & TMPVCHCODE
        strVchSql = strVchSql & " and ItemSrNo=" & Srno
        strVchSql = strVchSql & " and Method =2) as m order by RefCode "

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(strVchSql, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        RefNo_Adj_Qty_DueDate_TrackId = ""
        If Recordset2.RecordCount > 0 Then
            Do While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields("RefNo").Value) Then RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & "" & Recordset2.Fields("RefNo").Value

                RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", " & KPMainQtyFormat((Recordset2.Fields("MainQty").Value * -1)) & "(" & Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(Recordset2.Fields("AU").Value) AndAlso Recordset2.Fields("MU").Value <> Recordset2.Fields("AU").Value Then
                    RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", " & KPAltQtyFormat((Recordset2.Fields("AltQty").Value * -1)) & "(" & Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(Recordset2.Fields("SU").Value) AndAlso Recordset2.Fields("AU").Value <> Recordset2.Fields("SU").Value Then
                        RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", " & KPSubQtyFormat((Recordset2.Fields("SubQty").Value * -1)) & "(" & Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                If Not IsDBNull(Recordset2.Fields("DueDate").Value) Then RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", " & Format(Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(Recordset2.Fields("DueDate").Value) = True Then RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", "

                ' For RefNo R1, MainQty -2, MU equal to AU "Pcs", a null DueDate and TrackId T9,
                ' the entry is "R1, " + the formatted 2 + "(Pcs), , T9 ; ".
                If Not IsDBNull(Recordset2.Fields("TrackId").Value) Then RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", " & Recordset2.Fields("TrackId").Value
                If IsDBNull(Recordset2.Fields("TrackId").Value) = True Then RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & ", "

                ' The closing " ; " marks the end of each reference's entry within the returned
                ' string.
                RefNo_Adj_Qty_DueDate_TrackId = RefNo_Adj_Qty_DueDate_TrackId & " ; "
                Recordset2.MoveNext()
            Loop
        End If

    End Function

End Class
