' Builds printable one-line summaries of the reference rows stored in VchItemRef for one item line
' of a voucher, selected by voucher code and item serial number with Method = 1 and ordered by
' RefCode. Each function runs a nested query that looks up the item's name and its main, alternate
' and sub unit names through master1. It then concatenates each row's fields with ", " and ends
' every row with " ; ". All four functions share DatabaseHandles.Recordset2 on Connection2 and
' close it first if it is open, so anything else reading Recordset2 loses its rows when one of
' these runs. The variants differ only in the extra fields they add: a due date, a track id, both,
' or up to five parameter names whose count RefNo_Item_Param_Qty reads from configuration before
' its main query.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Each row yields "RefNo, ItemName, MainQty(MU)[, AltQty(AU)[, SubQty(SU)]], DueDate ; ", and
    ''' an empty string comes back when no rows match.
    ''' </summary>
    Public Function RefNo_Item_Qty_DueDate(TMPVCHCODE As Long, Srno As Long) As String
        Dim tmpret As String
        Dim Ret As String = ""
        ' The inner select picks the unit codes MCode, ACode and SCode from the item's master1
        ' columns v1, v4 and v8. The outer select can then turn those codes into the names MU, AU
        ' and SU, and IName is the item's own master1 name.
        Dim StrSQl As String = "select *,(select name from master1 where code=MCode) as MU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ACode) as AU "
        StrSQl = StrSQl & " ,(select name from master1 where code=SCode) as SU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ItemCode) as IName "
        StrSQl = StrSQl & " from ("
        StrSQl = StrSQl & " select refcode,RefNo,DueDate,ItemCode,MainQty,AltQty,SubQty "
        StrSQl = StrSQl & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        StrSQl = StrSQl & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        StrSQl = StrSQl & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        StrSQl = StrSQl & " from VchItemRef"
        ' Both arguments are Long, so they go into the SQL text as plain integers. Method = 1
        ' limits the rows to that kind of reference entry.
        StrSQl = StrSQl & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        ' State 1 is the ADO open state. An ADO recordset cannot be reopened while open, so any
        ' earlier result on this shared object is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' In ADO, cursor type 2 is a dynamic cursor and lock type 3 is optimistic locking.
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 2, 3)
        tmpret = ""
        ' When the query returns no rows, tmpret stays "" and that is the result.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A null RefNo adds nothing, so that row's text begins directly with the ", "
                ' before the item name.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then
                    tmpret = tmpret & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                ' A null IName still appends ", " in the next check. This keeps every row's fields
                ' in the same positions: RefNo "A1" with no name gives "A1, " before the quantity.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", "
                End If
                ' The main quantity is always written, with its unit name in parentheses, whatever
                ' the alternate and sub units hold.
                tmpret = tmpret & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity appears only when AU exists and differs from MU. The sub
                ' quantity is checked only inside this branch, so it never prints when the
                ' alternate unit is missing or the same as the main unit. With MU "Pcs", AU "Box"
                ' and SU "Box", only the main and alternate quantities appear.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    tmpret = tmpret & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        tmpret = tmpret & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then
                    ' The due date is formatted as a two-digit day, a two-digit month and a
                    ' four-digit year joined by hyphens.
                    tmpret = tmpret & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                ' An empty placeholder stands in for a null due date so the field count per row
                ' stays fixed.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then
                    tmpret = tmpret & ", "
                End If
                ' Every row, including the last, ends with " ; ". If KPMainQtyFormat gives "10", a
                ' row "A1", "Bolt", unit "Pcs" with no alternate unit and no due date becomes "A1,
                ' Bolt, 10(Pcs),  ; ".
                tmpret = tmpret & " ; "
                ' The loop stops at EOF and leaves Recordset2 open at that position after the
                ' function returns.
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Ret = tmpret
        Return Ret
    End Function
    ''' <summary>
    ''' Works exactly like RefNo_Item_Qty_DueDate, except that the last field per row is the raw T4
    ''' value instead of a formatted due date.
    ''' </summary>
    Public Function RefNo_Item_Qty_TrackId(TMPVCHCODE As Long, Srno As Long) As String
        Dim tmpret As String
        Dim Ret As String = ""
        Dim StrSQl As String = "select *,(select name from master1 where code=MCode) as MU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ACode) as AU "
        StrSQl = StrSQl & " ,(select name from master1 where code=SCode) as SU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ItemCode) as IName "
        StrSQl = StrSQl & " from ("
        ' Column T4 is aliased TrackId so the loop below can read it by that name.
        StrSQl = StrSQl & " select refcode,RefNo,T4 as TrackId,ItemCode,MainQty,AltQty,SubQty "
        StrSQl = StrSQl & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        StrSQl = StrSQl & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        StrSQl = StrSQl & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        StrSQl = StrSQl & " from VchItemRef"
        StrSQl = StrSQl & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 2, 3)
        tmpret = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then
                    tmpret = tmpret & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", "
                End If
                tmpret = tmpret & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    tmpret = tmpret & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        tmpret = tmpret & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The track id is appended as stored, with no formatting.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                ' A null track id still adds ", " so every row keeps the same number of fields.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then
                    tmpret = tmpret & ", "
                End If
                tmpret = tmpret & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Ret = tmpret
        Return Ret
    End Function
    ''' <summary>
    ''' Combines both variants: each row ends with the formatted due date and then the track id,
    ''' each replaced by an empty field when null.
    ''' </summary>
    Public Function RefNo_Item_Qty_DueDate_TrackId(TMPVCHCODE As Long, Srno As Long) As String
        Dim tmpret As String
        Dim Ret As String = ""
        Dim StrSQl As String = "select *,(select name from master1 where code=MCode) as MU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ACode) as AU "
        StrSQl = StrSQl & " ,(select name from master1 where code=SCode) as SU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ItemCode) as IName "
        StrSQl = StrSQl & " from ("
        ' The inner select carries both DueDate and T4 as TrackId alongside the quantity and
        ' unit-code columns.
        StrSQl = StrSQl & " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode,MainQty,AltQty,SubQty "
        StrSQl = StrSQl & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        StrSQl = StrSQl & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        StrSQl = StrSQl & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        StrSQl = StrSQl & " from VchItemRef"
        StrSQl = StrSQl & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 2, 3)
        tmpret = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then
                    tmpret = tmpret & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", "
                End If
                tmpret = tmpret & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    tmpret = tmpret & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        tmpret = tmpret & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The due date comes before the track id, matching the order used by the two
                ' single-field variants.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then
                    tmpret = tmpret & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then
                    tmpret = tmpret & ", "
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("TrackId").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("TrackId").Value) Then
                    tmpret = tmpret & ", "
                End If
                ' The row terminator follows the track id, so a row with both fields null ends ",
                ' ,  ; ".
                tmpret = tmpret & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Ret = tmpret
        Return Ret
    End Function
    ''' <summary>
    ''' Builds the same row text as the quantity variants, with up to five parameter names inserted
    ''' between the item name and the quantities. How many appear is decided once per call, before
    ''' any rows are read.
    ''' </summary>
    Public Function RefNo_Item_Param_Qty(TMPVCHCODE As Long, Srno As Long) As String
        ' noopara starts at 0 and the dovi flags start False, so no parameter columns are shown
        ' unless a count of 1 to 5 is found.
        Dim noopara As Integer
        Dim dovi1, dovi2, dovi3, dovi4, dovi5 As Boolean

        Dim tmpret As String
        Dim Ret As String = ""
        ' The Configuration2 row with masterCode 6 and MasterType 6 gives the default parameter
        ' count in V25.
        Dim StrSQl As String = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' In ADO, cursor type 1 is a keyset cursor.
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 1, 3)
        ' If the configuration row is missing, noopara stays 0 unless the item group sets its own
        ' count below.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then noopara = DatabaseHandles.Recordset2.Fields("V25").Value
        ' This finds the parent groups of the items on this voucher line, each with the
        ' NumberOfParameter of its first ParameterConfig row as pno. Only the first group row
        ' returned is examined.
        StrSQl = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in (select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A group whose V11 is 1 and that has a non-null pno overrides the configured count.
            ' For example, a configured V25 of 3 and a group pno of 2 yields two parameter
            ' columns.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 AndAlso Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then noopara = DatabaseHandles.Recordset2.Fields("pno").Value
        End If
        ' The flags are set cumulatively, so a count of n turns on Para1 through Para n. Any count
        ' outside 1 to 5, including 0, leaves every flag off.
        If noopara = 1 Then
            dovi1 = True
        ElseIf noopara = 2 Then
            dovi1 = True : dovi2 = True
        ElseIf noopara = 3 Then
            dovi1 = True : dovi2 = True : dovi3 = True
        ElseIf noopara = 4 Then
            dovi1 = True : dovi2 = True : dovi3 = True : dovi4 = True
        ElseIf noopara = 5 Then
            dovi1 = True : dovi2 = True : dovi3 = True : dovi4 = True : dovi5 = True
        End If
        ' The main row query is the same wrapped query as in the other variants, with Para1 to
        ' Para5 added to the inner select.
        StrSQl = "select *,(select name from master1 where code=MCode) as MU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ACode) as AU "
        StrSQl = StrSQl & " ,(select name from master1 where code=SCode) as SU "
        StrSQl = StrSQl & " ,(select name from master1 where code=ItemCode) as IName "
        StrSQl = StrSQl & " from ("
        StrSQl = StrSQl & " select refcode,RefNo,ItemCode"
        StrSQl = StrSQl & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        StrSQl = StrSQl & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        StrSQl = StrSQl & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        StrSQl = StrSQl & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        StrSQl = StrSQl & " from VchItemRef"
        StrSQl = StrSQl & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =1) as m order by RefCode "
        ' Reopening Recordset2 discards the group query result, which is safe because noopara and
        ' the flags have already been taken from it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(StrSQl, DatabaseHandles.Connection2, 2, 3)
        tmpret = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then
                    tmpret = tmpret & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                End If
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                End If
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then
                    tmpret = tmpret & ", "
                End If
                ' Each enabled parameter code is turned into a name by MasterParameterCode2Name. A
                ' null code writes an empty field, so with a count of 3 every row has exactly
                ' three parameter positions.
                If dovi1 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        tmpret = tmpret & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then
                        tmpret = tmpret & ", "
                    End If
                End If
                If dovi2 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        tmpret = tmpret & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then
                        tmpret = tmpret & ", "
                    End If
                End If
                If dovi3 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        tmpret = tmpret & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then
                        tmpret = tmpret & ", "
                    End If
                End If
                If dovi4 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        tmpret = tmpret & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then
                        tmpret = tmpret & ", "
                    End If
                End If
                If dovi5 Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then
                        tmpret = tmpret & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    End If
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then
                        tmpret = tmpret & ", "
                    End If
                End If
                ' The quantities and units follow the parameters under the same rules as the other
                ' variants, and no due date or track id is added here.
                tmpret = tmpret & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then
                    tmpret = tmpret & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        tmpret = tmpret & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' Each row ends with " ; ", and the concatenated text for all rows is what the
                ' function returns.
                tmpret = tmpret & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Ret = tmpret
        Return Ret
    End Function
End Class
