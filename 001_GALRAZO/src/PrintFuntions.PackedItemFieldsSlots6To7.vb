' Supplies printable text for the packed-item rows at serial numbers 6 and 7 of a voucher, with
' one function per field. Each function splices the voucher code and item serial into a query on
' tran2, restricted to trantype 8, and reopens the shared DatabaseHandles.Recordset2 on
' Connection2. It then reads the first column of the current row and turns it into a string. Unit,
' item and supplier columns hold codes that a MASTER1 subquery resolves to names, while quantity,
' parameter and amount columns pass through the class's formatting helpers. Every function reuses
' the same recordset, so calls must run one at a time, and each call discards whatever Recordset2
' held before.
Imports ADODB

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the alternate quantity (tran2.V5) of the slot-6 packed row belonging to item
    ''' ItemSrno, formatted by KPAltQtyFormat. The pattern here is shared by every function below.
    ''' Build the query, close Recordset2 if open, reopen it, and read Fields(0) only when
    ''' RecordCount is positive and the value is not DBNull. Otherwise the empty string in value11
    ''' is returned.
    ''' </summary>
    Public Function Packed_AltQty_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        ' Both Int64 arguments are concatenated as plain digits, unquoted. For example, TMPVCHCODE
        ' 1045 and ItemSrno 3 give "select V5 from tran2 where vchcode=1045 and srno=6 and v153=3
        ' and trantype=8".
        Dim Q11 As String = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        ' State 1 is the ADO open state. ADO refuses to Open a recordset that is already open, so
        ' the leftover result of the previous call must be closed first.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' This assignment to the function name has no effect on the result, because the explicit
        ' Return below supplies value11 instead.
        Packed_AltQty_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Only the row the recordset is positioned on after Open is read, so if several tran2
            ' rows match, the rest are ignored. A NULL column leaves the result as "".
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the name of the alternate unit. tran2.V7 holds a MASTER1 code, and the IN subquery
    ''' maps it to MASTER1.NAME in a single round trip.
    ''' </summary>
    Public Function Packed_AltUnit_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        ' If the subquery finds no tran2 row, or its code matches no MASTER1 row, the outer query
        ' returns nothing and the function yields "".
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Fields(0).Value is an Object, and assigning it to the String variable relies on
            ' implicit late-bound conversion.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the sub-quantity stored in tran2.V8 for slot 6, passed through KPSubQtyFormat.
    ''' </summary>
    Public Function Packed_SubQty_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubQty_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the MASTER1 name for the sub-unit code held in tran2.V10 of the slot-6 row, or ""
    ''' when no name is found.
    ''' </summary>
    Public Function Packed_SubUnit_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the name for the parameter code in tran2.T27, resolved by MasterParameterCode2Name.
    ''' Param2 through Param5 follow the same steps on T28, T29, T30 and T31 in turn.
    ''' </summary>
    Public Function Packed_Param1_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param1_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' MasterParameterCode2Name is reached only for a non-null value, so it never receives
            ' DBNull from this path.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Second parameter slot of the slot-6 row, read from tran2.T28 and converted to its name.
    ''' </summary>
    Public Function Packed_Param2_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param2_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Third parameter slot of the slot-6 row, read from tran2.T29 and converted to its name.
    ''' </summary>
    Public Function Packed_Param3_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param3_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Fourth parameter slot of the slot-6 row, read from tran2.T30 and converted to its name.
    ''' </summary>
    Public Function Packed_Param4_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param4_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Fifth parameter slot of the slot-6 row, read from tran2.T31 and converted to its name.
    ''' </summary>
    Public Function Packed_Param5_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param5_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns tran2.V56 for the slot-6 row as text produced by NumberToWords.FormatAmount2, with 2
    ''' passed as its second argument.
    ''' </summary>
    Public Function Packed_MRP_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MRP_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the MASTER1 name whose code is stored in tran2.V35 of the slot-6 row. The lower-case
    ''' table and column names here reach the same tables as the upper-case queries above only if
    ''' the database compares identifiers without regard to case.
    ''' </summary>
    Public Function Packed_Supplier_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Supplier_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns tran2.T25 as stored, with no formatting helper applied.
    ''' </summary>
    Public Function Packed_LotNo_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_LotNo_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the TrackId column of the slot-6 row unchanged, converted to String by assignment.
    ''' </summary>
    Public Function Packed_TrackingId_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns tran2.T26 for the slot-6 row as stored.
    ''' </summary>
    Public Function Packed_BCN_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_BCN_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function

    ''' <summary>
    ''' Returns tran2.V19 formatted through NumberToWords.FormatAmount2 with 2 as the second
    ''' argument, the same formatting that Packed_MRP_6 applies to V56.
    ''' </summary>
    Public Function Packed_Amount_6(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Amount_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = NumberToWords.FormatAmount2(DatabaseHandles.Recordset2.Fields(0).Value, 2)
        End If
        Return value11
    End Function

    ' 7TH SRNO

    Public Function Packed_ItemName_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        ' From here on, the functions repeat the slot-6 pattern with srno=7 in the query. This one
        ' resolves tran2.mastercode1 to the item's MASTER1.NAME.
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemName_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function

    ''' <summary>
    ''' Same lookup as Packed_ItemName_7, but it selects MASTER1.Alias for the slot-7 item code.
    ''' </summary>
    Public Function Packed_ItemAlias_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function

    ''' <summary>
    ''' Same lookup as Packed_ItemName_7, but it selects MASTER1.PrintName for the slot-7 item code.
    ''' </summary>
    Public Function Packed_ItemPrintName_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function


    ''' <summary>
    ''' Returns tran2.v1 of the slot-7 row, formatted by KPMainQtyFormat.
    ''' </summary>
    Public Function Packed_MainQty_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        ' For example, TMPVCHCODE 1045 and ItemSrno 3 produce "select v1 from tran2 where
        ' vchcode=1045 and srno=7 and v153=3 and trantype=8".
        Dim Q11 As String = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MainQty_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = KPMainQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Returns the MASTER1 name for the main-unit code held in tran2.V4 of the slot-7 row.
    ''' </summary>
    Public Function Packed_MainUnit_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function

    ''' <summary>
    ''' Slot-7 counterpart of Packed_AltQty_6, reading tran2.V5 through KPAltQtyFormat.
    ''' </summary>
    Public Function Packed_AltQty_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_AltQty_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = KPAltQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Slot-7 counterpart of Packed_AltUnit_6, mapping the tran2.V7 code to a MASTER1 name.
    ''' </summary>
    Public Function Packed_AltUnit_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Slot-7 counterpart of Packed_SubQty_6, reading tran2.V8 through KPSubQtyFormat.
    ''' </summary>
    Public Function Packed_SubQty_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubQty_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = KPSubQtyFormat(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Slot-7 counterpart of Packed_SubUnit_6, mapping the tran2.V10 code to a MASTER1 name.
    ''' </summary>
    Public Function Packed_SubUnit_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Return value11
    End Function
    ''' <summary>
    ''' Slot-7 counterpart of Packed_Param1_6. It passes tran2.T27 to MasterParameterCode2Name and
    ''' leaves Recordset2 open for the next call to close.
    ''' </summary>
    Public Function Packed_Param1_7(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Dim value11 As String = ""
        Dim Q11 As String = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(Q11, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param1_7 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then value11 = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
        End If
        Return value11
    End Function

End Class
