' Builds print fragments for item parameters 2 through 6 of one voucher line, read through ADO
' from the itemparameterdetails, master1 and parameterconfig tables. The _Name methods look up the
' caption set for a parameter slot. They use the item's parent-group row in parameterconfig when
' that group's V11 is nonzero, and the itemgrpcode -1 row otherwise. The _Alias_Continue and
' _Value_Continue methods read the slot's stored code from every detail row of the item in srno
' order, translate each code through MasterParameterCode2Alias or MasterParameterCode2Name, and
' join the results with <NewRow> markers inside a {TEXT,...} token carrying CharSize and
' CharAlign. Every method reuses the shared DatabaseHandles.Recordset2, closing it first if it is
' open, so these calls must not be interleaved with other code that is reading that recordset.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the parameter-2 alias text for every detail row of item line TMPSRNO in voucher
    ''' TMPVCHCODE, one piece per row, or an empty string when the query returns no rows.
    ''' </summary>
    Public Function Param2_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param2_Alias_Continue = ""
        ' Both keys are Long, so they are spliced in as plain digits: vchcode 1024 and item 3 give
        ' "... where vchcode=1024 and itemsrno=3 order by srno". Ordering by srno keeps the pieces
        ' in entry order, so they line up row for row with the other _Continue columns built from
        ' the same rows.
        TMPSTR = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        ' State 1 is adStateOpen, and ADO will not Open a recordset that is already open. Any
        ' earlier result is therefore closed first, which also discards whatever another caller
        ' was reading from Recordset2.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        ' When no rows come back, TMPSTRTOP stays empty and the function returns "".
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                ' A null code still adds a bare <NewRow>, so the row count matches the other
                ' parameter columns. Codes 15, NULL, 22 give "a<NewRow><NewRow>c<NewRow>", where a
                ' and c are what MasterParameterCode2Alias returns for 15 and 22.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Trim removes only spaces, so a result made only of null rows, such as "<NewRow>", still
        ' has length and is wrapped; only an empty result returns "". The token is "{TEXT," text
        ' "," CharSize "," CharAlign "}", with the two class values read at call time.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param2_Alias_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Runs the same query and assembly as Param2_Alias_Continue but translates codes with
    ''' MasterParameterCode2Name. For the same item line, its &lt;NewRow&gt; positions match the
    ''' alias output.
    ''' </summary>
    Public Function Param2_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param2_Value_Continue = ""
        TMPSTR = "select Para2 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                ' Keeps the empty slot for a null code so this column stays aligned with the alias
                ' column.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Uses the same wrapping rule: only an empty result returns "".
        If Len(Trim(TMPSTRTOP)) > 0 Then Param2_Value_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Returns the caption set for parameter slot 3 from column p3 of parameterconfig, or "" when
    ''' no row is found or the value is null.
    ''' </summary>
    Public Function Param3_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Param3_Name = ""
        Dim SGCODE As Integer = 0
        ' The nested query goes from item line to itemcode, then to that item's parentgrp in
        ' master1, then to the parent group's own master1 row, and reads its V11.
        TMPSTR = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first returned row is checked. A missing row or a null V11 leaves SGCODE at 0,
        ' which selects the default configuration below.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then SGCODE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' SGCODE acts only as a switch, and its value is not used in the next query. Zero selects
        ' the itemgrpcode -1 row; any other value selects the row keyed by the parent group code
        ' itself. For example, V11 = 5 picks the row whose itemgrpcode equals the parent group's
        ' code, not 5.
        If SGCODE = 0 Then
            TMPSTR = "select p3 from parameterconfig where itemgrpcode=-1 "
        Else
            TMPSTR = "select p3 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If
        ' Reopening the same shared recordset discards the V11 result, which is no longer needed
        ' once SGCODE is set.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' With no ORDER BY, if several parameterconfig rows match, the value used is whichever row
        ' the provider returns first.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The field value is assigned directly to the String result, so a non-string column is
            ' converted implicitly.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Param3_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Works like Param2_Alias_Continue but reads column Para3, so it yields the aliases for slot 3
    ''' with one &lt;NewRow&gt; per detail row.
    ''' </summary>
    Public Function Param3_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param3_Alias_Continue = ""
        ' Filters and orders the same way as every other _Continue method, so the rows stay
        ' aligned across slots.
        TMPSTR = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                ' A null Para3 still emits a marker, keeping the row positions.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Wraps the result only when at least one row was read; the join stays in that same row
        ' order.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param3_Alias_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Reads the same rows as Param3_Alias_Continue but maps each code with
    ''' MasterParameterCode2Name.
    ''' </summary>
    Public Function Param3_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param3_Value_Continue = ""
        TMPSTR = "select Para3 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                ' A null code produces an empty row piece, not a dropped row.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        If Len(Trim(TMPSTRTOP)) > 0 Then Param3_Value_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Uses the same two-step caption lookup as Param3_Name but returns column p4.
    ''' </summary>
    Public Function Param4_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Param4_Name = ""
        Dim SGCODE As Integer = 0
        ' Reads the parent group's V11 to choose between the group-specific configuration and the
        ' default configuration.
        TMPSTR = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then SGCODE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' A missing group row, a null V11 and a V11 of 0 all fall back to the itemgrpcode -1 row.
        If SGCODE = 0 Then
            TMPSTR = "select p4 from parameterconfig where itemgrpcode=-1 "
        Else
            TMPSTR = "select p4 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Returns "" when the chosen configuration row is absent or p4 is null.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Param4_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Builds the slot-4 alias column from Para4, following the pattern of the other
    ''' _Alias_Continue methods.
    ''' </summary>
    Public Function Param4_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param4_Alias_Continue = ""
        TMPSTR = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Each non-null code becomes its alias followed by one <NewRow> marker.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Returns "" only when the item line has no detail rows.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param4_Alias_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Builds the slot-4 name column from Para4, with its rows aligned with Param4_Alias_Continue.
    ''' </summary>
    Public Function Param4_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param4_Value_Continue = ""
        TMPSTR = "select Para4 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Each non-null code is translated by MasterParameterCode2Name and followed by a
                ' <NewRow> marker.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' The output token has four comma-separated fields: TEXT, the joined rows, CharSize and
        ' CharAlign.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param4_Value_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Returns the caption for slot 5 from column p5, using the same group-or-default choice as the
    ''' other _Name methods.
    ''' </summary>
    Public Function Param5_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Param5_Name = ""
        Dim SGCODE As Integer = 0
        TMPSTR = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then SGCODE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' Zero or missing V11 selects the default row with itemgrpcode -1.
        If SGCODE = 0 Then
            TMPSTR = "select p5 from parameterconfig where itemgrpcode=-1 "
        Else
            ' The in-list matches parameterconfig rows keyed by the parent group code of the item
            ' line.
            TMPSTR = "select p5 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the first returned row is read; "" remains when nothing usable is found.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Param5_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Builds the slot-5 alias column from Para5, one piece per detail row in srno order.
    ''' </summary>
    Public Function Param5_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param5_Alias_Continue = ""
        TMPSTR = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                ' An empty marker for a null code keeps this column the same length as the others.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' A result of only markers still counts as non-empty after Trim and is wrapped.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param5_Alias_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Builds the slot-5 name column from Para5, aligned with Param5_Alias_Continue.
    ''' </summary>
    Public Function Param5_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param5_Value_Continue = ""
        TMPSTR = "select Para5 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Codes are passed to MasterParameterCode2Name as read from the field, with no
                ' conversion here.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Returns "" when the query gives no rows.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param5_Value_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
    ''' <summary>
    ''' Returns the caption for slot 6 from column p6 of parameterconfig.
    ''' </summary>
    Public Function Param6_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR As String
        Param6_Name = ""
        Dim SGCODE As Integer = 0
        ' Looks up the parent group's V11; as in the other _Name methods, only zero versus nonzero
        ' matters.
        TMPSTR = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then SGCODE = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        ' Falls back to the itemgrpcode -1 configuration row when the group has no usable V11.
        If SGCODE = 0 Then
            TMPSTR = "select p6 from parameterconfig where itemgrpcode=-1 "
        Else
            TMPSTR = "select p6 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Leaves the result "" when p6 is null or no configuration row matches.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then Param6_Name = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Builds the slot-6 alias column from Para6, with the same row alignment as slots 2 to 5.
    ''' </summary>
    Public Function Param6_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Dim TMPSTR, TMPSTRTOP As String
        Param6_Alias_Continue = ""
        TMPSTR = "select Para6 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TMPSTR, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSTRTOP = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            Do While Not DatabaseHandles.Recordset2.EOF
                ' Translates non-null Para6 codes through MasterParameterCode2Alias, each followed
                ' by a <NewRow> marker.
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then TMPSTRTOP = TMPSTRTOP & MasterParameterCode2Alias(DatabaseHandles.Recordset2.Fields(0).Value) & "<NewRow>"
                If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = True Then TMPSTRTOP = TMPSTRTOP & "<NewRow>"
                DatabaseHandles.Recordset2.MoveNext()
            Loop
        End If
        ' Wraps the joined rows with the CharSize and CharAlign in effect when this call runs.
        If Len(Trim(TMPSTRTOP)) > 0 Then Param6_Alias_Continue = "{TEXT," & TMPSTRTOP & "," & CharSize & "," & CharAlign & "}"
    End Function
End Class
