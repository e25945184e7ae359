' Reads single print fields for one finished-goods line, identified by a voucher code and an item
' serial number, from the trackfinishgoods, FGParameterDetails, master1 and parameterconfig
' tables. Every function builds its SQL by concatenating the two numbers, closes the shared
' DatabaseHandles.Recordset2 if it is open, reopens it on Connection2, and returns the first
' column of the first row, or an empty string when no row comes back. All functions share that one
' recordset, so each call discards whatever the previous call left in it. Calls must therefore run
' one after another, and a caller must copy each result before making the next call. Code columns
' become names either through a nested select against master1 or by passing the raw value to a
' conversion helper, and quantities and prices go through formatting helpers before being
' returned.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the master1 Name whose code is stored in column v5 of the trackfinishgoods row
    ''' matched by srno and vchcode; here TMPSRNO is compared with srno, unlike the
    ''' FGParameterDetails functions further down, where it is compared with itemsrno.
    ''' </summary>
    Public Function FG_Item_Alt_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        ' The empty string is the result whenever no row matches, so a caller cannot tell a
        ' missing row from a blank name.
        FG_Item_Alt_Unit = ""
        ' The Long arguments are inserted as their decimal text, so TMPSRNO=3 and TMPVCHCODE=100
        ' give the inner filter "where srno=3 and vchcode=100".
        Dim TmpStr As String = " select Name from master1 where code in (select v5 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        ' State 1 is adStateOpen; opening a recordset that is already open raises an error, so the
        ' recordset left by the previous call is closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        ' A keyset cursor reports a real RecordCount, so this check separates an empty result from
        ' a filled one. Because IN over a subquery can match more than one master1 row, only the
        ' first row is read, in whatever order the database returns it, since there is no ORDER
        ' BY.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Item_Alt_Unit = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Same lookup as FG_Item_Alt_Unit, but it resolves the code in column v6 instead of v5.
    ''' </summary>
    Public Function FG_Item_Sub_Unit(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Item_Sub_Unit = ""
        ' Only the inner column differs from the v5 query, so a change to the outer select must be
        ' made in both functions.
        Dim TmpStr As String = " select Name from master1 where code in (select v6 from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Item_Sub_Unit = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Reads LotNo straight from trackfinishgoods, with no name lookup, and assigns the value as
    ''' stored to the String result.
    ''' </summary>
    Public Function FG_LotNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_LotNo = ""
        ' The trailing empty string adds nothing to the SQL; the statement ends at the vchcode
        ' value.
        Dim TmpStr As String = "select LotNo from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_LotNo = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function



    ''' <summary>
    ''' Same shape as FG_LotNo, reading TrackID for the same srno and vchcode pair.
    ''' </summary>
    Public Function FG_Tracking_ID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Tracking_ID = ""
        Dim TmpStr As String = "select TrackID from trackfinishgoods where srno=" & TMPSRNO & " and vchcode=" & TMPVCHCODE & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Tracking_ID = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' From here on the filter is vchcode plus itemsrno, with srno fixed at 1, so only the srno=1
    ''' FGParameterDetails row of each item line is read. For example, FG_Param_Main_Qty(100, 3)
    ''' reads mainqty from the row with vchcode=100, srno=1 and itemsrno=3.
    ''' </summary>
    Public Function FG_Param_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_Main_Qty = ""
        Dim TmpStr As String = " select mainqty from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' The raw mainqty is handed to KPMainQtyFormat, and the string it returns becomes the
            ' result; the alt and sub quantity functions pair with their own format helpers in the
            ' same way.
            FG_Param_Main_Qty = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same lookup as FG_Param_Main_Qty, reading AltQty and formatting it with KPAltQtyFormat.
    ''' </summary>
    Public Function FG_Param_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_Alt_Qty = ""
        Dim TmpStr As String = " select AltQty from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_Alt_Qty = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Same lookup, reading SubQty and formatting it with KPSubQtyFormat.
    ''' </summary>
    Public Function FG_Param_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_Sub_Qty = ""
        Dim TmpStr As String = " select SubQty from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_Sub_Qty = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

    ''' <summary>
    ''' Reads TrackingID from FGParameterDetails keyed by itemsrno, a different table, column and
    ''' key from the TrackID that FG_Tracking_ID reads from trackfinishgoods.
    ''' </summary>
    Public Function FG_Param_TrackingID(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_TrackingID = ""
        Dim TmpStr As String = " select TrackingID from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_TrackingID = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function
    ''' <summary>
    ''' Reads LotNo from FGParameterDetails keyed by itemsrno, whereas FG_LotNo reads
    ''' trackfinishgoods keyed by srno; a print layout picks one source or the other.
    ''' </summary>
    Public Function FG_Param_LotNo(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_LotNo = ""
        Dim TmpStr As String = " select LotNo from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_LotNo = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Resolves the caption of parameter 1 in two queries: the first checks whether the item's
    ''' group has a V11 value, and the second reads p1 from either that group's parameterconfig row
    ''' or the default row.
    ''' </summary>
    Public Function FG_Param1_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param1_Name = ""
        ' Stays 0 when the first query returns no row or a NULL V11, and that 0 selects the
        ' default branch below.
        Dim tmpGroupCode As Integer = 0
        ' Walks from the item code on the parameter row to that item's parentgrp in master1, then
        ' reads V11 from the group's own master1 row.
        Dim TmpStr As String = " select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        ' The two queries here open with a dynamic cursor, whereas the single-column readers in
        ' this class use a keyset cursor.
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' V11 is converted to Integer. Only whether it is zero matters afterwards, because
                ' the second query filters on the group code itself, not on V11.
                tmpGroupCode = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' For example, if item code 500 has parentgrp 20 and group 20 has V11 = 7, tmpGroupCode is
        ' 7 and the else branch reads p1 where itemgrpcode is 20. If V11 had been 0 or NULL, the
        ' row with itemgrpcode -1 would be read instead.
        If tmpGroupCode = 0 Then
            TmpStr = "select p1 from parameterconfig where itemgrpcode=-1 "
        Else
            ' Repeats the parentgrp subquery instead of reusing a stored value, because
            ' tmpGroupCode holds V11, not the group's code.
            TmpStr = "select p1 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        End If

        ' Closes the recordset of the first query, so the shared recordset holds the
        ' parameterconfig result when the function returns.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' A NULL caption leaves the empty string in place. When a group has a non-zero V11 but
            ' no parameterconfig row of its own, the result is also empty, since the -1 row is
            ' consulted only when tmpGroupCode is 0.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FG_Param1_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same two-step lookup as FG_Param1_Name, returning column p2.
    ''' </summary>
    Public Function FG_Param2_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param2_Name = ""
        Dim tmpGroupCode As Integer = 0
        Dim TmpStr As String = " select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                tmpGroupCode = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' A group code of 0 falls back to the shared itemgrpcode -1 row, exactly as for p1.
        If tmpGroupCode = 0 Then
            TmpStr = "select p2 from parameterconfig where itemgrpcode=-1 "
        Else
            TmpStr = "select p2 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FG_Param2_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same two-step lookup as FG_Param1_Name, returning column p3.
    ''' </summary>
    Public Function FG_Param3_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param3_Name = ""
        Dim tmpGroupCode As Integer = 0
        Dim TmpStr As String = " select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                tmpGroupCode = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' Default row for p3 when V11 is missing or zero.
        If tmpGroupCode = 0 Then
            TmpStr = "select p3 from parameterconfig where itemgrpcode=-1 "
        Else
            TmpStr = "select p3 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FG_Param3_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Same two-step lookup as FG_Param1_Name, returning column p4.
    ''' </summary>
    Public Function FG_Param4_Name(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param4_Name = ""
        Dim tmpGroupCode As Integer = 0
        Dim TmpStr As String = " select V11 from master1 where code in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                tmpGroupCode = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' Default row for p4 when V11 is missing or zero.
        If tmpGroupCode = 0 Then
            TmpStr = "select p4 from parameterconfig where itemgrpcode=-1 "
        Else
            TmpStr = "select p4 from parameterconfig where itemgrpcode in (select parentgrp from master1 where code in (select itemcode from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & "  )) "
        End If

        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                FG_Param4_Name = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
    End Function
    

    ''' <summary>
    ''' Reads MRP from the srno=1 parameter row of the item line and returns it as a formatted
    ''' amount, or the empty string when there is no row.
    ''' </summary>
    Public Function FG_Param_MRP(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_MRP = ""
        Dim TmpStr As String = " select MRP from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' MRP and the three sale prices all go through NumberToWords.FormatAmount2 with the
            ' same second argument 2, so they print alike.
            FG_Param_MRP = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
    End Function

    ''' <summary>
    ''' Differs from FG_Param_MRP only in the column it reads, SalePrice1.
    ''' </summary>
    Public Function FG_Param_SalePrice1(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_SalePrice1 = ""
        Dim TmpStr As String = " select SalePrice1 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_SalePrice1 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
    End Function
    ''' <summary>
    ''' Differs from FG_Param_MRP only in the column it reads, SalePrice2.
    ''' </summary>
    Public Function FG_Param_SalePrice2(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_SalePrice2 = ""
        Dim TmpStr As String = " select SalePrice2 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_SalePrice2 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
    End Function
    ''' <summary>
    ''' Differs from FG_Param_MRP only in the column it reads, SalePrice3.
    ''' </summary>
    Public Function FG_Param_SalePrice3(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_SalePrice3 = ""
        Dim TmpStr As String = " select SalePrice3 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_SalePrice3 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
    End Function


    ''' <summary>
    ''' Returns the free-text Narration of the item line's srno=1 parameter row.
    ''' </summary>
    Public Function FG_Param_Narration(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_Narration = ""
        Dim TmpStr As String = " select Narration from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Narration is the only single-column reader in this class that tests for NULL first;
            ' a NULL leaves the empty string as the result.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then FG_Param_Narration = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function


    ''' <summary>
    ''' Turns the Supplier code stored on the parameter row into its master1 name through a nested
    ''' select; when no name matches, the result is an empty string.
    ''' </summary>
    Public Function FG_Param_Supplier(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param_Supplier = ""
        Dim TmpStr As String = "select name from master1 where code in ( select Supplier from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ")"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param_Supplier = DatabaseHandles.Recordset2.Fields(0).Value
        End If
    End Function

    ''' <summary>
    ''' Passes the raw Para1 value to MasterParameterCode2Name and returns the string it gives back;
    ''' this function makes no NULL test of its own.
    ''' </summary>
    Public Function FG_Param1_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param1_Value = ""
        Dim TmpStr As String = " select Para1 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param1_Value = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as FG_Param1_Value, for column Para2.
    ''' </summary>
    Public Function FG_Param2_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param2_Value = ""
        Dim TmpStr As String = " select Para2 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param2_Value = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as FG_Param1_Value, for column Para3.
    ''' </summary>
    Public Function FG_Param3_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param3_Value = ""
        Dim TmpStr As String = " select Para3 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param3_Value = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as FG_Param1_Value, for column Para4.
    ''' </summary>
    Public Function FG_Param4_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param4_Value = ""
        Dim TmpStr As String = " select Para4 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param4_Value = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function
    ''' <summary>
    ''' Same as FG_Param1_Value, for column Para5. Unlike parameters 1 to 4, there is no matching
    ''' caption function for this value in this class.
    ''' </summary>
    Public Function FG_Param5_Value(ByVal TMPVCHCODE As Long, ByVal TMPSRNO As Long) As String
        FG_Param5_Value = ""
        Dim TmpStr As String = " select Para5 from FGParameterDetails where vchcode=" & TMPVCHCODE & " and srno=1 and itemsrno=" & TMPSRNO & ""
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(TmpStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic, ADODB.CommandTypeEnum.adCmdUnspecified)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            FG_Param5_Value = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
    End Function

End Class
