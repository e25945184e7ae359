' Builds printable text summarising the stock references (VchItemRef rows with Method = 2) that
' one voucher item line adjusts. Both functions run the same three queries in a fixed order on the
' shared DatabaseHandles.Recordset2. The first query reads a default parameter count, the second
' may replace it with the count of the item's parent group, and the third fetches the reference
' rows together with their item and unit names. Each row becomes one comma-separated entry ending
' in " ; ", and the second function also adds each row's due date. Because every query reopens
' Recordset2, a caller cannot keep a position in that recordset across either call.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns one entry per matching reference, laid out as RefNo, item name, the first N
    ''' parameter names, then the quantities with their unit names, where N comes from the
    ''' configuration or the item group. It returns an empty string when the voucher item has no
    ''' Method = 2 references.
    ''' </summary>
    Public Function RefNo_Adj_Item_Param_Qty(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim TopParameterCount As Integer
        Dim IsPara1 As Boolean, IsPara2 As Boolean, IsPara3 As Boolean, IsPara4 As Boolean, IsPara5 As Boolean
        Dim ReturnValue As String
        ' Only V25 from this configuration row is used, as the default number of parameter columns
        ' to print; the other selected columns are not read here.
        Dim SQLQuery = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        ' A State of 1 means the shared recordset is still open from an earlier query, and it must
        ' be closed before Open can reuse it.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 1, 3)
        ' When no configuration row exists, TopParameterCount keeps its default of 0, and then no
        ' parameter columns are printed unless the group override below sets a count.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TopParameterCount = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        ' Walks from the voucher item up to its parent group in master1 and reads that group's V11
        ' flag and the first NumberOfParameter configured for the group.
        SQLQuery = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in " & _
                   "(select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 1, 3)
        ' Only the current row after Open is checked, which is the first returned row, so if the
        ' item codes lead to several parent groups the others are ignored.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The group's own parameter count replaces the configured default only when V11 is 1
            ' and pno is not null; in every other case the V25 value stays.
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then TopParameterCount = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        ' Turns the count into flags for the first N parameter slots, so a count of 3 prints Para1
        ' to Para3 and skips Para4 and Para5 even when they hold values. Any count outside 1 to 5
        ' leaves every flag False, and then no parameter columns are printed.
        If TopParameterCount = 1 Then
            IsPara1 = True
        ElseIf TopParameterCount = 2 Then
            IsPara1 = True
            IsPara2 = True
        ElseIf TopParameterCount = 3 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
        ElseIf TopParameterCount = 4 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
        ElseIf TopParameterCount = 5 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
            IsPara5 = True
        End If
        ' The outer select turns the three unit codes and the item code into names (MU, AU, SU,
        ' IName). The inner select takes the unit codes from master1 columns v1, v4 and v8 of the
        ' referenced item.
        SQLQuery = "select *,(select name from master1 where code=MCode) as MU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=ACode) as AU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=SCode) as SU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=ItemCode) as IName "
        SQLQuery = SQLQuery & " from ("
        SQLQuery = SQLQuery & " select refcode,RefNo,ItemCode"
        SQLQuery = SQLQuery & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        SQLQuery = SQLQuery & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SQLQuery = SQLQuery & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SQLQuery = SQLQuery & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SQLQuery = SQLQuery & " from VchItemRef"
        ' Keeps only the Method = 2 references of this voucher and item serial, ordered by RefCode
        ' so that entries come out in a stable order.
        SQLQuery = SQLQuery & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 2, 3)
        ' Starting from an empty string means the function returns "" when no rows match.
        ReturnValue = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' A null RefNo adds nothing, so the entry then begins directly with ", " and the
                ' item name.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then ReturnValue = ReturnValue & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then ReturnValue = ReturnValue & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                ' A missing item name still adds the separator, so the later fields keep the same
                ' position in every entry.
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then ReturnValue = ReturnValue & ", "
                ' Parameter values are stored as codes and turned into names by
                ' MasterParameterCode2Name. A null value still adds an empty ", " slot so that the
                ' columns stay aligned.
                If IsPara1 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara2 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara3 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara4 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara5 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then ReturnValue = ReturnValue & ", "
                End If
                ' Stored quantities are negated before formatting, so a MainQty of -5 is passed to
                ' KPMainQtyFormat as 5 and printed with the main unit name in brackets.
                ReturnValue = ReturnValue & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                ' The alternate quantity is printed only when an alternate unit exists and its
                ' name differs from the main unit's name. This avoids repeating the same quantity
                ' in the same unit.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then


                    ReturnValue = ReturnValue & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"

                    ' The sub quantity is nested inside the alternate check, so it appears only
                    ' when the alternate quantity was printed and the sub unit name differs from
                    ' the alternate one. If the main and alternate units match, the sub quantity
                    ' is never shown.
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        ReturnValue = ReturnValue & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' Every entry ends with " ; ", including the last. For example, a row with RefNo
                ' R1, item Shirt, count 2, Para1 named Red, Para2 null, MainQty -5 and unit Pcs on
                ' all three levels gives "R1, Shirt, Red, , " then the formatted 5 followed by
                ' "(Pcs) ; ".
                ReturnValue = ReturnValue & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return ReturnValue
    End Function


    ''' <summary>
    ''' Same lookup and layout as RefNo_Adj_Item_Param_Qty, except that each entry gets the
    ''' reference's due date after its quantities. Any change to the shared steps has to be made in
    ''' both functions to keep their outputs consistent.
    ''' </summary>
    Public Function RefNo_Adj_Item_Param_Qty_DueDate(ByVal TMPVCHCODE As Long, ByVal Srno As Long) As String
        Dim TopParameterCount As Integer
        Dim IsPara1 As Boolean, IsPara2 As Boolean, IsPara3 As Boolean, IsPara4 As Boolean, IsPara5 As Boolean
        Dim ReturnValue As String
        Dim SQLQuery = "Select V25,v26,b57,b58,v50 FROM Configuration2 where masterCode = 6 and MasterType = 6"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            TopParameterCount = DatabaseHandles.Recordset2.Fields("V25").Value
        End If
        ' Same parent-group lookup as the first function. Only the first returned row can override
        ' the configured parameter count.
        SQLQuery = "select code, B7,V11,(SELECT top 1 NumberOfParameter FROM ParameterConfig where ItemGrpCode = m.code) as pno from master1 as m where m.code in " & _
                   "(select Parentgrp from master1 where code in (select itemcode from VchItemRef where vchcode=" & TMPVCHCODE & " and itemsrno=" & Srno & "))"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 1, 3)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields("V11").Value = 1 Then
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("pno").Value) Then TopParameterCount = DatabaseHandles.Recordset2.Fields("pno").Value
            End If
        End If
        If TopParameterCount = 1 Then
            IsPara1 = True
        ElseIf TopParameterCount = 2 Then
            IsPara1 = True
            IsPara2 = True
        ElseIf TopParameterCount = 3 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
        ElseIf TopParameterCount = 4 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
        ElseIf TopParameterCount = 5 Then
            IsPara1 = True
            IsPara2 = True
            IsPara3 = True
            IsPara4 = True
            IsPara5 = True
        End If
        SQLQuery = "select *,(select name from master1 where code=MCode) as MU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=ACode) as AU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=SCode) as SU "
        SQLQuery = SQLQuery & " ,(select name from master1 where code=ItemCode) as IName "
        SQLQuery = SQLQuery & " from ("
        ' DueDate is the only extra column this function reads from the reference rows.
        SQLQuery = SQLQuery & " select refcode,RefNo,DueDate,T4 as TrackId,ItemCode"
        SQLQuery = SQLQuery & " ,Para1,Para2,Para3,Para4,Para5,MainQty,AltQty,SubQty "
        SQLQuery = SQLQuery & " ,(select v1 from master1 where code=VchItemRef.ItemCode) as MCode"
        SQLQuery = SQLQuery & " ,(select v4 from master1 where code=VchItemRef.ItemCode) as ACode"
        SQLQuery = SQLQuery & " ,(select v8 from master1 where code=VchItemRef.ItemCode) as SCode"
        SQLQuery = SQLQuery & " from VchItemRef"
        SQLQuery = SQLQuery & " where VchCode=" & TMPVCHCODE & " and ItemSrNo=" & Srno & " and Method =2) as m order by RefCode "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SQLQuery, DatabaseHandles.Connection2, 2, 3)
        ReturnValue = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("RefNo").Value) Then ReturnValue = ReturnValue & "" & DatabaseHandles.Recordset2.Fields("RefNo").Value
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then ReturnValue = ReturnValue & ", " & DatabaseHandles.Recordset2.Fields("IName").Value
                If IsDBNull(DatabaseHandles.Recordset2.Fields("IName").Value) Then ReturnValue = ReturnValue & ", "
                If IsPara1 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara2 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara3 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara4 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then ReturnValue = ReturnValue & ", "
                End If
                If IsPara5 = True Then
                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then ReturnValue = ReturnValue & ", " & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                    If IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then ReturnValue = ReturnValue & ", "
                End If
                ReturnValue = ReturnValue & ", " & KPMainQtyFormat(DatabaseHandles.Recordset2.Fields("MainQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("MU").Value & ")"
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("AU").Value) AndAlso DatabaseHandles.Recordset2.Fields("MU").Value <> DatabaseHandles.Recordset2.Fields("AU").Value Then


                    ReturnValue = ReturnValue & ", " & KPAltQtyFormat(DatabaseHandles.Recordset2.Fields("AltQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("AU").Value & ")"

                    If Not IsDBNull(DatabaseHandles.Recordset2.Fields("SU").Value) AndAlso DatabaseHandles.Recordset2.Fields("AU").Value <> DatabaseHandles.Recordset2.Fields("SU").Value Then
                        ReturnValue = ReturnValue & ", " & KPSubQtyFormat(DatabaseHandles.Recordset2.Fields("SubQty").Value * -1) & "(" & DatabaseHandles.Recordset2.Fields("SU").Value & ")"
                    End If
                End If
                ' The due date is printed as day-month-year with hyphens, so 5 March 2024 becomes
                ' 05-03-2024. When the date is null only the separator is added, and the date slot
                ' stays empty but keeps its position before " ; ".
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then ReturnValue = ReturnValue & ", " & Format(DatabaseHandles.Recordset2.Fields("DueDate").Value, "dd-MM-yyyy")
                If IsDBNull(DatabaseHandles.Recordset2.Fields("DueDate").Value) Then ReturnValue = ReturnValue & ", "
                ReturnValue = ReturnValue & " ; "
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        Return ReturnValue
    End Function
End Class
