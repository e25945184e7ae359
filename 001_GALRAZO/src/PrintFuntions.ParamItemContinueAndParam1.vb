' Builds printable text for voucher item lines by running queries on Connection2 through the
' shared Recordset2. The Continue functions take a voucher code and item serial and walk every
' ItemParameterDetails row for that line in srno order. They join one value per row with <NewRow>
' markers inside a {TEXT,...,CharSize,CharAlign} token, so the values print stacked under one
' another. Param1_Name and Param2_Name choose a parameter caption from parameterconfig, using the
' itemgrpcode -1 row when the item's parent group has a zero or NULL V11. Every method closes and
' reopens Recordset2, so none may be called while a caller is still reading it.
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the V9 column of the master1 row whose code equals TMPMASTCODE, as a string. The
    ''' result stays empty when no row matches or V9 is NULL. Only the first row is read, and the
    ''' recordset is left open for the next caller to close.
    ''' </summary>
    Public Function Item_Sub_Conversion_Factor_Master(ByVal TMPMASTCODE As Long) As String
        Dim TMPSQL As String
        Item_Sub_Conversion_Factor_Master = ""
        TMPSQL = "select V9 from master1 where code= " & TMPMASTCODE & ""
        ' State 1 is adStateOpen. Open fails on a recordset that is already open, so the previous
        ' query's result is closed first; every method here repeats this step.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPRATE As String = ""
        If Recordset2.RecordCount > 0 Then
            ' The IsDBNull test is needed because converting DBNull to a String throws.
            If Not IsDBNull(Recordset2.Fields(0).Value) Then Item_Sub_Conversion_Factor_Master = Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Returns the caption of the first item parameter for one voucher line. It reads V11 from the
    ''' parent group of the line's items. A zero or NULL V11 selects the default parameterconfig row
    ''' (itemgrpcode -1); otherwise it selects the row keyed by that parent group. If that group has
    ''' no parameterconfig row, the result is empty and there is no fallback to the default.
    ''' </summary>
    Function Param1_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param1_Name = ""

        Dim TMPPARAM1 As Integer = 0
        Dim TMPSQL As String
        ' The nested IN subqueries go from voucher line to item code to parent group. When the
        ' line's items sit in several groups, the first row the provider returns decides the
        ' branch.
        TMPSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " )) "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' Checking RecordCount above zero keeps Fields(0) from being read on an empty result,
        ' where there is no current record.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                ' The field is converted into an Integer. For example, V11 = 0 or NULL leaves
                ' TMPPARAM1 at 0 and takes the default branch, while V11 = 3 takes the group
                ' branch.
                TMPPARAM1 = Recordset2.Fields(0).Value
            End If
        End If

        If TMPPARAM1 = 0 Then
            TMPSQL = "select p1 from parameterconfig where itemgrpcode=-1 "
        Else
            TMPSQL = "select p1 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If

        ' Recordset2 is reused for the second query, so the V11 value must already be copied into
        ' TMPPARAM1 before this close.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Param1_Name = Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Lists, in srno order, the text MasterParameterCode2Alias returns for each parameter row's
    ''' Para1 code, packed into a single stacked TEXT token.
    ''' </summary>
    Function Param1_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param1_Alias_Continue = ""
        Dim TMPSQL As String
        TMPSQL = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPALIAS As String = ""
        If Recordset2.RecordCount > 0 Then
            ' Exactly one of the two appends runs for each row, because the same field is tested
            ' for NULL and for not NULL. MoveNext then advances until EOF.
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPALIAS = TMPALIAS & MasterParameterCode2Alias(Recordset2.Fields(0).Value) & "<NewRow>"
                ' A NULL Para1 still emits a <NewRow> marker. This keeps the n-th segment aligned
                ' with the n-th segment of the other Continue functions, which walk the same rows
                ' in the same order.
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPALIAS = TMPALIAS & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        ' Every row adds at least the marker, so the token is left empty only when the line has no
        ' parameter rows. Example: codes resolving to A and B give
        ' {TEXT,A<NewRow>B<NewRow>,CharSize,CharAlign} with the current size and alignment values.
        If Len(Trim(TMPALIAS)) > 0 Then
            Param1_Alias_Continue = "{TEXT," & TMPALIAS & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Produces stacked item names. The correlated subquery looks up master1.name for each row's
    ''' itemcode, so an item code with no master row yields NULL and prints as an empty segment.
    ''' </summary>
    Function Param_Item_Name_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Item_Name_Continue = ""
        Dim TMPSQL As String = "select (select name from master1 where code=ItemParameterDetails.itemcode) as iname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                ' Only field 0 is read; itemcode and srno are in the select list but not used
                ' here.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Item_Name_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Uses the same row walk as Param_Item_Name_Continue, but takes the Alias column of each
    ''' item's master row.
    ''' </summary>
    Function Param_Item_Alias_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Item_Alias_Continue = ""
        Dim TMPSQL As String = "select (select Alias from master1 where code=ItemParameterDetails.itemcode) as iname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Item_Alias_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Uses the same row walk, reading printname from each item's master row.
    ''' </summary>
    Function Param_Item_PrintName_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Item_PrintName_Continue = ""
        Dim TMPSQL As String = "select (select printname from master1 where code=ItemParameterDetails.itemcode) as iname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Item_PrintName_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Resolves two levels for each row: first the item's Parentgrp code, then the name of the
    ''' master1 row with that code. A missing item or parent gives NULL and therefore an empty
    ''' segment.
    ''' </summary>
    Function Param_Item_Group_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Item_Group_Continue = ""
        Dim TMPSQL As String = "select (select name from master1 as m1 where m1.code=(select Parentgrp from master1 where code=ItemParameterDetails.itemcode)) as MUname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Item_Group_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Uses the same row walk, reading the T5 column of each item's master row.
    ''' </summary>
    Function Param_Item_HSN_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Item_HSN_Continue = ""
        Dim TMPSQL As String = "select (select T5 from master1 where code=ItemParameterDetails.itemcode) as iname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Item_HSN_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Takes the code stored in the item's v1 column and prints the name of the master1 row with
    ''' that code. Param_Alt_Unit_Continue and Param_Sub_Unit_Continue do the same through v4 and
    ''' v8.
    ''' </summary>
    Function Param_Main_Unit_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Main_Unit_Continue = ""
        Dim TMPSQL As String = "select (select name from master1 as m1 where m1.code=(select v1 from master1 where code=ItemParameterDetails.itemcode)) as MUname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Main_Unit_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Differs from Param_Main_Unit_Continue only in reading v4 from the item's master row.
    ''' </summary>
    Function Param_Alt_Unit_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Alt_Unit_Continue = ""
        Dim TMPSQL As String = "select (select name from master1 as m1 where m1.code=(select v4 from master1 where code=ItemParameterDetails.itemcode)) as MUname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Alt_Unit_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Differs from Param_Main_Unit_Continue only in reading v8 from the item's master row.
    ''' </summary>
    Function Param_Sub_Unit_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param_Sub_Unit_Continue = ""
        Dim TMPSQL As String = "select (select name from master1 as m1 where m1.code=(select v8 from master1 where code=ItemParameterDetails.itemcode)) as MUname,itemcode,srno"
        TMPSQL = TMPSQL & " from ItemParameterDetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPITEMNAME As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & Recordset2.Fields(0).Value & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPITEMNAME = TMPITEMNAME & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPITEMNAME)) > 0 Then
            Param_Sub_Unit_Continue = "{TEXT," & TMPITEMNAME & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Walks the same rows as Param1_Alias_Continue but resolves each Para1 code through
    ''' MasterParameterCode2Name. Both tokens therefore have the same number of segments for a given
    ''' line.
    ''' </summary>
    Function Param1_Value_Continue(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param1_Value_Continue = ""
        Dim TMPSQL As String
        Dim TMPVALUE As String = ""
        TMPSQL = "select Para1 from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & " order by srno"
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Dim TMPALIAS As String = ""
        If Recordset2.RecordCount > 0 Then
            While Not Recordset2.EOF
                ' The resolved text is concatenated as returned, so any comma or <NewRow> inside
                ' it becomes part of the token text.
                If Not IsDBNull(Recordset2.Fields(0).Value) Then TMPALIAS = TMPALIAS & MasterParameterCode2Name(Recordset2.Fields(0).Value) & "<NewRow>"
                If IsDBNull(Recordset2.Fields(0).Value) Then TMPALIAS = TMPALIAS & "<NewRow>"
                Recordset2.MoveNext()
            End While
        End If

        If Len(Trim(TMPALIAS)) > 0 Then
            Param1_Value_Continue = "{TEXT," & TMPALIAS & "," & CharSize & "," & CharAlign & "}"
        End If
    End Function
    ''' <summary>
    ''' Mirrors Param1_Name for the second parameter. It uses the same V11 test and parent group
    ''' lookup, but reads column p2 of parameterconfig.
    ''' </summary>
    Function Param2_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long, Optional ByVal ParaSrno As Long = 1) As String
        Param2_Name = ""
        Dim TMPPARAM1 As Integer = 0
        Dim TMPSQL As String
        TMPSQL = "select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                TMPPARAM1 = Recordset2.Fields(0).Value
            End If
        End If

        ' Only an exact 0 picks the default row; any other V11 value, including a negative one,
        ' uses the group's own configuration.
        If TMPPARAM1 = 0 Then
            TMPSQL = "select p2 from parameterconfig where itemgrpcode=-1 "
        Else
            TMPSQL = "select p2 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from itemparameterdetails where vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPSRNO & "  )) "
        End If

        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(TMPSQL, Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        ' As in the first lookup, only the first parameterconfig row is read, and a NULL p2 leaves
        ' the caption empty.
        If Recordset2.RecordCount > 0 Then
            If Not IsDBNull(Recordset2.Fields(0).Value) Then
                Param2_Name = Recordset2.Fields(0).Value
            End If
        End If

    End Function
End Class
