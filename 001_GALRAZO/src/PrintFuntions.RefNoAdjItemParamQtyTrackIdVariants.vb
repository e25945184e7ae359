' Builds one printable line of text for a single item row of a voucher (voucher code plus item
' serial number) from its `VchItemRef` rows that have `Method = 2`. Each function runs three
' queries in a fixed order on the shared `DatabaseHandles.Recordset2` over `Connection2`. The
' first reads a global parameter count from `Configuration2`, the second may replace it with a
' count taken from the item's parent group, and the third fetches the reference rows that are
' formatted. Every row becomes a comma-separated segment ending in " ; ". The second function
' differs only in adding the due date before the track id. When a function returns, `Recordset2`
' is left open on the reference rows, so whatever it held before the call is gone.
Imports ADODB

Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns one segment per matching `VchItemRef` row, in `RefCode` order, or an empty string
    ''' when no row matches. Both arguments are Long, so only digits are concatenated into the SQL
    ''' text.
    ''' </summary>
    Function RefNo_Adj_Item_Param_Qty_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        ' Default result, kept when the last query yields no rows.
        RefNo_Adj_Item_Param_Qty_TrackId = ""

        ' Starts at 0, so when the configuration row is missing and no group value applies, no
        ' parameter slots are printed.
        Dim iNoOfParam As Integer
        Dim bShowPara1 As Boolean
        Dim bShowPara2 As Boolean
        Dim bShowPara3 As Boolean
        Dim bShowPara4 As Boolean
        Dim bShowPara5 As Boolean
        Dim query As String

        ' Only `V25` of the first row is used here, as the global number of item parameters; the
        ' other selected columns are not read.
        query = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' An ADO recordset cannot be opened again while `State` is 1 (adStateOpen), so it is
        ' closed first; the same guard comes before every `Open` below.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            iNoOfParam = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        ' Finds the parent group of the item(s) on this voucher line, with the group's first
        ' `ParameterConfig.NumberOfParameter` as `pno`. Only the first returned group is
        ' inspected.
        query = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The group count replaces the global one only when the group's `V11` is 1 and `pno`
            ' is not null; otherwise the `Configuration2` value stands.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) = False Then
                iNoOfParam = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        ' Turns the count into cumulative flags, so a count of 3 shows `Para1` to `Para3` and
        ' hides `Para4` and `Para5`. Any value outside 1 to 5 (0, negative, 6 or more) leaves
        ' every flag False and prints no parameter slots.
        If iNoOfParam = 1 Then
            bShowPara1 = True
        ElseIf iNoOfParam = 2 Then
            bShowPara1 = True
            bShowPara2 = True
        ElseIf iNoOfParam = 3 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
        ElseIf iNoOfParam = 4 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
            bShowPara4 = True
        ElseIf iNoOfParam = 5 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
            bShowPara4 = True
            bShowPara5 = True
        End If

        ' The inner select takes this line's reference rows and looks up the item's unit codes
        ' (`v1`, `v4`, `v8` of its `master1` row). The outer select turns those codes and the item
        ' code into names `MU`, `AU`, `SU` and `IName`.
        query = "select *,(select name from master1 where code=MCode) as MU "
        query = query & " ,(select name from master1 where code=ACode) as AU "
        query = query & " ,(select name from master1 where code=SCode) as SU "
        query = query & " ,(select name from master1 where code=ItemCode) as IName "
        query = query & " from ("
        query = query & " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        query = query & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        query = query & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        query = query & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        query = query & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        query = query & " from VchItemRef"
        query = query & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The loop runs only when `RecordCount` reports a positive number; otherwise the empty
        ' string is returned.
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPREFNO As String
        TMPREFNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            ' Field order within a segment is fixed: `RefNo`, item name, enabled parameters,
            ' quantities, then track id, with ", " separators.
            While DatabaseHandles.Recordset2.EOF = False
                ' `RefNo` starts the segment without a leading separator; when it is null, the
                ' segment begins directly with ", ".
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then
                    TMPREFNO = TMPREFNO & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                ' The item name slot is always emitted, empty when the name is null, so later
                ' fields keep their positions. For example, a null name gives "R1, " before the
                ' next field.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = False Then
                    TMPREFNO = TMPREFNO & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = True Then
                    TMPREFNO = TMPREFNO & ", "
                End If
                ' Each enabled parameter adds ", " plus the name from `MasterParameterCode2Name`,
                ' or just ", " when the stored code is null, so a hidden or empty parameter never
                ' shifts the columns that follow.
                If bShowPara1 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara2 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara3 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara4 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara5 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                ' Quantities are negated before formatting, so a stored `MainQty` of -4 prints as
                ' the formatted 4 followed by the main unit name in parentheses.
                TMPREFNO = TMPREFNO + ", " + KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity appears only when an alternate unit exists and its name
                ' differs from the main unit's name. The comparison is on names, not codes.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    TMPREFNO = TMPREFNO + ", " + KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    ' The sub quantity is nested inside the alternate branch, so it can appear
                    ' only when the alternate quantity did, and only when the sub unit name
                    ' differs from the alternate one.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        TMPREFNO = TMPREFNO + ", " + KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' `TrackId` is column `T4` of `VchItemRef`; its slot is always emitted, empty when
                ' null.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = False Then
                    TMPREFNO = TMPREFNO & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = True Then
                    TMPREFNO = TMPREFNO & ", "
                End If

                ' Every row, the last included, ends with " ; ", so a non-empty result always ends
                ' with that terminator.
                TMPREFNO = TMPREFNO + " ; "

                ' Advances the shared recordset; the loop stops at EOF, after the last reference
                ' row.
                DatabaseHandles.Recordset2.MoveNext()
            End While

        End If
        ' Holds the segments of every row, in `RefCode` order.
        RefNo_Adj_Item_Param_Qty_TrackId = TMPREFNO
    End Function

    ''' <summary>
    ''' Same three-query sequence and row layout as `RefNo_Adj_Item_Param_Qty_TrackId`, with one
    ''' extra due-date slot between the quantities and the track id; returns an empty string when no
    ''' row matches.
    ''' </summary>
    Function RefNo_Adj_Item_Param_Qty_DueDate_TrackId(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        RefNo_Adj_Item_Param_Qty_DueDate_TrackId = ""

        Dim iNoOfParam As Integer
        Dim bShowPara1 As Boolean
        Dim bShowPara2 As Boolean
        Dim bShowPara3 As Boolean
        Dim bShowPara4 As Boolean
        Dim bShowPara5 As Boolean
        Dim query As String

        query = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' As in the function above, only `V25` of the first `Configuration2` row sets the starting
        ' parameter count.
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            iNoOfParam = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        query = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The parent group of the voucher line's item can override the count, under the same `V11`
        ' = 1 and non-null `pno` condition.
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) = False Then
                iNoOfParam = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        ' Counts from 1 to 5 enable that many leading parameter slots; any other value shows none.
        If iNoOfParam = 1 Then
            bShowPara1 = True
        ElseIf iNoOfParam = 2 Then
            bShowPara1 = True
            bShowPara2 = True
        ElseIf iNoOfParam = 3 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
        ElseIf iNoOfParam = 4 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
            bShowPara4 = True
        ElseIf iNoOfParam = 5 Then
            bShowPara1 = True
            bShowPara2 = True
            bShowPara3 = True
            bShowPara4 = True
            bShowPara5 = True
        End If

        ' Same reference-row query as above; `DueDate` is selected in the inner query and used
        ' only by this function.
        query = "select *,(select name from master1 where code=MCode) as MU "
        query = query & " ,(select name from master1 where code=ACode) as AU "
        query = query & " ,(select name from master1 where code=SCode) as SU "
        query = query & " ,(select name from master1 where code=ItemCode) as IName "
        query = query & " from ("
        query = query & " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        query = query & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        query = query & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        query = query & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        query = query & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        query = query & " from VchItemRef"
        query = query & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(query, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPREFNO As String
        TMPREFNO = ""
        ' The loop runs only when `RecordCount` is positive; otherwise the empty default is
        ' returned.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then

            While DatabaseHandles.Recordset2.EOF = False
                ' `RefNo` opens each segment without a separator; the item name slot follows and
                ' is always emitted.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) = False Then
                    TMPREFNO = TMPREFNO & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = False Then
                    TMPREFNO = TMPREFNO & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) = True Then
                    TMPREFNO = TMPREFNO & ", "
                End If
                ' Parameter slots behave as above: an enabled slot with a null code still adds ",
                ' " to keep the positions aligned.
                If bShowPara1 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara2 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara3 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara4 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                If bShowPara5 = True Then
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = False Then
                        TMPREFNO = TMPREFNO + ", " + MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) = True Then
                        TMPREFNO = TMPREFNO + ", "
                    End If
                End If
                ' Quantities are negated for display. The alternate and sub quantities follow the
                ' same nested unit-name checks as in the first function.
                TMPREFNO = TMPREFNO + ", " + KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    TMPREFNO = TMPREFNO + ", " + KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        TMPREFNO = TMPREFNO + ", " + KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * (-1)) + "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If

                ' The due date is printed with the "dd-MM-yyyy" pattern through `Format`; a null
                ' date leaves an empty slot, so the track id stays last in every segment.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) = False Then
                    TMPREFNO = TMPREFNO + ", " + Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) = True Then
                    TMPREFNO = TMPREFNO & ", "
                End If

                ' The track id slot closes the field list and is emitted even when null, ahead of
                ' the " ; " terminator.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = False Then
                    TMPREFNO = TMPREFNO & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) = True Then
                    TMPREFNO = TMPREFNO & ", "
                End If

                TMPREFNO = TMPREFNO + " ; "

                ' Moves to the next reference row; the shared recordset is left positioned at EOF
                ' when the function returns.
                DatabaseHandles.Recordset2.MoveNext()
            End While

        End If
        RefNo_Adj_Item_Param_Qty_DueDate_TrackId = TMPREFNO
    End Function

End Class
