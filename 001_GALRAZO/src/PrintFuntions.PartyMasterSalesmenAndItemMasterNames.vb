' Looks up single values from the master1 table for a given master code and returns them as
' strings for printing. The party values cover payee category, bank, up to three salesmen with
' their mode, commission and applied-on values, credit days, default sale and purchase types and
' balance sides; the item values cover alias, name, print name, parent group and nine description
' columns. Every function builds a SQL string around the code, closes the shared
' DatabaseHandles.CacheRecordset if it is open, reopens it on DatabaseHandles.CacheConnection, and
' reads the first field of the first row. Because they all reuse that one recordset, each call
' replaces whatever an earlier lookup or any other user of CacheRecordset left in it, so a result
' must be taken before the next call. Columns that hold another master code are resolved through a
' nested select to that row's name, and a missing row, a NULL field or a non-positive RecordCount
' gives an empty string.
Imports ADODB
Imports VB = Microsoft.VisualBasic

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Turns the numeric category in column V36 of the party's row into a fixed label. For example,
    ''' a stored 2 returns "Individual - Residents" and a stored 9 returns "Hindu Undivided Family".
    ''' Any value outside 0 to 11, a NULL, or no matching row returns an empty string.
    ''' </summary>
    Public Function Party_Party_Payee_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        ' TMPMASTCODE is a Long, so the concatenated text can only hold digits and an optional
        ' minus sign. A code with no row simply finds nothing rather than failing.
        tmpStr = "select V36 from master1 where code= " & TMPMASTCODE & ""
        ' State 1 is adStateOpen, and calling Open on an open recordset raises an error, so the
        ' shared recordset is closed first. Closing it also discards the rows of whatever lookup
        ' ran before.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset is left open when the function returns. The next lookup in this class
        ' closes it again before reusing it.
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Party_Payee_Master = ""
        ' The branch runs only for a positive count. ADO reports 0 for an empty result and -1 when
        ' the provider cannot count rows, and both fall through to the empty return.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A DBNull value is kept out of the numeric comparisons below. It leaves tmpVt at its
            ' empty default.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Each branch re-reads Fields(0).Value and compares it late-bound against a
                ' literal. The chain stops at the first equal code, so 0 to 11 each map to exactly
                ' one label.
                If DatabaseHandles.CacheRecordset.Fields(0).Value = 0 Then
                    tmpVt = "Domestic Company"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 1 Then
                    tmpVt = "Partnership Firm"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 2 Then
                    tmpVt = "Individual - Residents"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 3 Then
                    tmpVt = "Individual - Non Residents"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 4 Then
                    tmpVt = "Co-operative Society"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 5 Then
                    tmpVt = "Govt. Body"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 6 Then
                    tmpVt = "Foreign Company"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 7 Then
                    tmpVt = "Body of Individuals"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 8 Then
                    tmpVt = "Association of Persons"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 9 Then
                    tmpVt = "Hindu Undivided Family"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 10 Then
                    tmpVt = "Trust"
                ElseIf DatabaseHandles.CacheRecordset.Fields(0).Value = 11 Then
                    tmpVt = "Others"
                End If
            End If
        End If
        ' tmpVt is what the caller receives. Its empty initial value stands whenever no branch
        ' above matched.
        Return tmpVt
    End Function
    ''' <summary>
    ''' Reads the master code stored in the party's V37 column and returns the name of the master1
    ''' row carrying that code. For example, a party whose V37 holds 512 yields the name of master
    ''' 512.
    ''' </summary>
    Public Function Party_Bank_Name_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        ' The inner select supplies the value for the equality. If the party row is absent or V37
        ' is NULL, the outer where matches no row and the result is empty.
        tmpStr = "select m.name from master1 as m where m.code=(select V37 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Bank_Name_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The Object value is converted to String on assignment. A NULL name is skipped, so
            ' the empty default survives.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Resolves the first salesman slot: the master code kept in V38 is looked up again in master1
    ''' and that row's name is returned.
    ''' </summary>
    Public Function Party_Salesman_Name1_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        ' This is the same two-level lookup as the bank name with only the column changed. Editing
        ' it does not affect the other salesman slots, which read V41 and V44.
        tmpStr = "select m.name from master1 as m where m.code=(select V38 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Name1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Only the first row is read. If the outer query matched several rows sharing that
            ' code, the rest are ignored.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns V39 of the party row as text without any label mapping, so a stored 1 comes back as
    ''' "1".
    ''' </summary>
    Public Function Party_Salesman_Mode1_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V39 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Mode1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The implicit conversion from the field's Object value to String follows VB
            ' conversion rules, so numeric values are formatted using the current culture.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Reads V4 directly; for example, a stored 30 returns "30". A caller needing a number must
    ''' parse the string, and an empty string means a missing row or NULL rather than zero.
    ''' </summary>
    Public Function Party_Credit_Day_Sale_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V4 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Credit_Day_Sale_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns V40 for the first salesman slot as text. A fractional value such as 2.5 is rendered
    ''' with the current culture's decimal separator.
    ''' </summary>
    Public Function Party_Salesman_Commission1_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V40 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Commission1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' No numeric check is made, so whatever V40 holds is returned after the string cast.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Second salesman slot: the name of the master whose code sits in V41 of the party row.
    ''' </summary>
    Public Function Party_Salesman_Name2_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select m.name from master1 as m where m.code=(select V41 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Name2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns the raw V42 value for the second salesman slot, converted to a string with no label
    ''' mapping.
    ''' </summary>
    Public Function Party_Salesman_Mode2_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V42 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Mode2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns the raw V43 value. Columns V41, V42 and V43 give the second slot's name code, mode
    ''' and commission in that order, matching V38 to V40 for the first slot.
    ''' </summary>
    Public Function Party_Salesman_Commission2_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V43 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Commission2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Third salesman slot, resolved through the master code held in V44.
    ''' </summary>
    Public Function Party_Salesman_Name3_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select m.name from master1 as m where m.code=(select V44 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Name3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' The commission for the third slot comes from V46, not V45. The third slot's columns are not
    ''' spaced like the first two, so keep this mapping when editing.
    ''' </summary>
    Public Function Party_Salesman_Commission3_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V46 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_Commission3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Applied-on values sit apart from the salesman blocks, in V47, V48 and V49 for slots one to
    ''' three. This one returns V47 with only the string cast applied.
    ''' </summary>
    Public Function Party_Salesman_AppliedOn1_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V47 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_AppliedOn1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Second slot's applied-on value, read from V48.
    ''' </summary>
    Public Function Party_Salesman_AppliedOn2_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V48 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_AppliedOn2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Third slot's applied-on value, read from V49.
    ''' </summary>
    Public Function Party_Salesman_AppliedOn3_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V49 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Salesman_AppliedOn3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' V5 holds a master code, so it goes through the nested select and returns that master's name
    ''' rather than the code.
    ''' </summary>
    Public Function Party_Default_Sale_Type_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select m.name from master1 as m where m.code=(select V5 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Default_Sale_Type_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns V6 as stored. No mapping to a label is done here, so the column's own value reaches
    ''' the caller unchanged.
    ''' </summary>
    Public Function Party_Opnening_Balance_DRCR_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V6 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Opnening_Balance_DRCR_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Works the same way as the opening-balance side but reads V8.
    ''' </summary>
    Public Function Party_Previous_Balance_DRCR_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select V8 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Previous_Balance_DRCR_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' V9 is resolved to a name through the nested select, mirroring the default sale type lookup
    ''' on V5.
    ''' </summary>
    Public Function Party_Default_Purchase_Type_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select m.name from master1 as m where m.code=(select V9 from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Party_Default_Purchase_Type_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Reads the Alias column of the row itself with no nested lookup, so the code passed in must
    ''' be the item's own master code.
    ''' </summary>
    Public Function Item_AliasName_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select Alias from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_AliasName_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns the Name column of the given master row. The query has no type filter, so any
    ''' master1 code is answered, not only items.
    ''' </summary>
    Public Function Item_Name_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select Name from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Name_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' ParentGrp stores the code of the parent master, so it is resolved to that row's name. A row
    ''' whose ParentGrp matches no code returns empty.
    ''' </summary>
    Public Function Item_Parent_Group_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select m.name from master1 as m where m.code=(select ParentGrp from master1 where code= " & TMPMASTCODE & ")"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Parent_Group_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Returns PrintName as stored. An empty string can mean either a NULL column or an absent row,
    ''' and callers cannot tell them apart.
    ''' </summary>
    Public Function Item_PrintName_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select PrintName from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_PrintName_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Descriptions 1 to 4 read T1 to T4 in order; this is T1.
    ''' </summary>
    Public Function Item_Description1_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T1 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description1_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Second description, read from T2.
    ''' </summary>
    Public Function Item_Description2_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T2 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description2_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Third description, read from T3.
    ''' </summary>
    Public Function Item_Description3_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T3 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description3_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Fourth description, read from T4, the last of the sequential text columns used here.
    ''' </summary>
    Public Function Item_Description4_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T4 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description4_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Descriptions 5 to 9 jump to T71 to T75, so Description5 maps to T71 and Description9 to T75.
    ''' The number in the method name is not the column number.
    ''' </summary>
    Public Function Item_Description5_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T71 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description5_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Sixth description, read from T72.
    ''' </summary>
    Public Function Item_Description6_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T72 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description6_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Seventh description, read from T73.
    ''' </summary>
    Public Function Item_Description7_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T73 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description7_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Eighth description, read from T74.
    ''' </summary>
    Public Function Item_Description8_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T74 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description8_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function
    ''' <summary>
    ''' Ninth description, read from T75. Like every lookup here, it leaves CacheRecordset open on
    ''' this row until the next call closes it.
    ''' </summary>
    Public Function Item_Description9_Master(ByVal TMPMASTCODE As Long) As String
        Dim tmpStr As String, tmpVt As String = ""
        tmpStr = "select T75 from master1 where code= " & TMPMASTCODE & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(tmpStr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Item_Description9_Master = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then tmpVt = DatabaseHandles.CacheRecordset.Fields(0).Value
        End If
        Return tmpVt
    End Function

End Class
