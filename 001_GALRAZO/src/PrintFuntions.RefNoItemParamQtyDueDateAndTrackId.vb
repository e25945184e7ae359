' Builds a one-line printable description of the reference rows linked to one voucher item line
' (VchItemRef rows for a voucher code and item serial number). One function ends each row with its
' due date and the other with its track id. Both first decide how many item parameters (zero to
' five) to print, then walk the matching rows in RefCode order and join their fields into one
' string. Both reuse the shared DatabaseHandles.Recordset2 for each query, so any caller's open
' recordset on it is closed, and it is left positioned at EOF on return.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns "" when no rows match; otherwise each row is rendered as "RefNo, item, params...,
    ''' qty(unit)..., dd-MM-yyyy ; ". For example, with two parameters: "R1, Shirt, Red, XL,
    ''' 10(Pcs), due date ; ".
    ''' </summary>
    Public Function RefNo_Item_Param_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim SQL As String = "", R As String = ""
        ' N1 is the number of parameter columns to print; MM, NN, OO, PP and QQ switch printing of
        ' Para1 through Para5 on or off.
        Dim N1 As Integer, MM As Boolean, NN As Boolean, OO As Boolean, PP As Boolean, QQ As Boolean

        ' Only V25 of the selected columns is read here; it is the default parameter count. If the
        ' configuration row is missing, N1 stays 0 and no parameters are printed.
        SQL = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' The recordset must be closed before it is reopened, because ADO raises an error when
        ' Open is called on a recordset that is already open.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then N1 = DatabaseHandles.Recordset2.Fields("V25").Value

        ' The nested IN clauses find the items on this voucher line, then their parent groups, and
        ' attach each group's NumberOfParameter as pno so a group can override the default count.
        SQL = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first parent-group row is read. When its V11 is 1 and it has a pno, that
            ' group's parameter count (pno) replaces the company-wide count read from V25.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then N1 = DatabaseHandles.Recordset2.Fields("pno").Value
        End If


        ' Flags are cumulative. For example, N1 = 3 turns on MM, NN and OO, so Para1 through Para3
        ' are printed. Any other value, including 0 or anything above 5, leaves every flag False.
        If N1 = 1 Then
            MM = True
        ElseIf N1 = 2 Then
            MM = True : NN = True
        ElseIf N1 = 3 Then
            MM = True : NN = True : OO = True
        ElseIf N1 = 4 Then
            MM = True : NN = True : OO = True : PP = True
        ElseIf N1 = 5 Then
            MM = True : NN = True : OO = True : PP = True : QQ = True
        End If

        ' The outer query turns the unit codes (item fields v1, v4 and v8) and the item code, all
        ' picked in the inner query, into names: MU, AU and SU for the main, alternate and sub
        ' units, and IName for the item.
        SQL = "select *,(select name from master1 where code=MCode) as MU "
        SQL += " ,(select name from master1 where code=ACode) as AU "
        SQL += " ,(select name from master1 where code=SCode) as SU "
        SQL += " ,(select name from master1 where code=ItemCode) as IName "
        SQL += " from ("
        SQL += " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        SQL += " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        SQL += " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SQL += " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SQL += " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SQL += " from VchItemRef"
        ' Only Method = 1 rows for this voucher and item serial are listed, and RefCode sets the
        ' order of the segments in the result.
        SQL = SQL & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        R = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            While (DatabaseHandles.Recordset2.EOF = False)
                ' RefNo opens the segment with no leading separator. A null RefNo adds nothing, so
                ' that segment then starts directly with ", ".
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then R = R & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = False Then R = R & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                ' A null item name still adds ", " so the later fields keep the same positions in
                ' the printed text.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then R = R + ", "

                ' Each enabled parameter is resolved from its code to a name through
                ' MasterParameterCode2Name. A null code adds an empty ", " slot, as the item name
                ' does.
                If MM = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then R = R + ", "
                End If

                If NN = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then R = R + ", "
                End If

                If OO = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then R = R + ", "
                End If

                If PP = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then R = R + ", "
                End If

                If QQ = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then R = R + ", "
                End If


                ' The main quantity is always printed, with its unit name in parentheses.
                R = R & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity is added only when the item has an alternate unit that
                ' differs from the main unit. For example, MU "Box" and AU "Pcs" gives "2(Box),
                ' 24(Pcs)".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    R = R & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    ' This check is nested, so the sub quantity can appear only after an alternate
                    ' quantity, and only when the sub unit exists and differs from the alternate
                    ' unit.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        R = R & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' The due date is formatted as day-month-year with dashes; a null date adds an
                ' empty slot instead.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) = False Then R = R & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then R = R + ", "
                ' Every row, the last one included, ends with " ; ", so a non-empty result always
                ' ends with that separator.
                R = R & " ; "

                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        Return R
    End Function
    ''' <summary>
    ''' Builds the same per-row text as RefNo_Item_Param_Qty_DueDate but ends each row with the
    ''' track id (column T4) instead of the due date. Rows are still separated by " ; ", and the
    ''' result is "" when nothing matches.
    ''' </summary>
    Public Function RefNo_Item_Param_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim SQL As String = "", R As String = ""
        Dim N1 As Integer, MM As Boolean, NN As Boolean, OO As Boolean, PP As Boolean, QQ As Boolean

        ' The default parameter count comes from V25 of the same configuration row. N1 stays 0 if
        ' that row does not exist.
        SQL = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then N1 = DatabaseHandles.Recordset2.Fields("V25").Value

        ' This query finds the parent groups of the items on this voucher line, with each group's
        ' configured parameter count as pno.
        SQL = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first group row is checked. Its pno replaces the default count when V11 is
            ' 1 and pno is not null.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then N1 = DatabaseHandles.Recordset2.Fields("pno").Value
        End If


        ' The switches are cumulative: N1 = 2 prints Para1 and Para2, while 0 or any value above 5
        ' prints no parameters.
        If N1 = 1 Then
            MM = True
        ElseIf N1 = 2 Then
            MM = True : NN = True
        ElseIf N1 = 3 Then
            MM = True : NN = True : OO = True
        ElseIf N1 = 4 Then
            MM = True : NN = True : OO = True : PP = True
        ElseIf N1 = 5 Then
            MM = True : NN = True : OO = True : PP = True : QQ = True
        End If

        SQL = "select *,(select name from master1 where code=MCode) as MU "
        SQL += " ,(select name from master1 where code=ACode) as AU "
        SQL += " ,(select name from master1 where code=SCode) as SU "
        SQL += " ,(select name from master1 where code=ItemCode) as IName "
        SQL += " from ("
        SQL += " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        SQL += " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        SQL += " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SQL += " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SQL += " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SQL += " from VchItemRef"
        ' The inner query aliases T4 as TrackId, and that alias is what gets printed at the end of
        ' each row.
        SQL = SQL & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        R = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            While (DatabaseHandles.Recordset2.EOF = False)
                ' Field order and empty-slot handling match the due-date version, so both strings
                ' line up column for column up to the last field.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then R = R & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = False Then R = R & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then R = R + ", "

                If MM = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then R = R + ", "
                End If

                If NN = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then R = R + ", "
                End If

                If OO = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then R = R + ", "
                End If

                If PP = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then R = R + ", "
                End If

                If QQ = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then R = R & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then R = R + ", "
                End If


                ' The quantity and unit rules are the same as in the due-date version: the main
                ' quantity always, the alternate only when its unit differs from the main unit,
                ' and the sub only after an alternate.
                R = R & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    R = R & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        R = R & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' A null track id adds an empty ", " slot, so the row still has the same number of
                ' separators.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = False Then R = R & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then R = R + ", "
                R = R & " ; "

                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        ' The shared recordset is left open at EOF; the next caller's close-before-open check
        ' handles it.
        Return R
    End Function

End Class
