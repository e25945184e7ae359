' Reads single print fields from one tran2 row, chosen by voucher code, a fixed srno of 7 or 8,
' the v153 value passed as ItemSrno, and trantype=8, and returns each field as a string. Each
' public function builds one SELECT by concatenating its two Long arguments into the SQL text,
' opens it on the shared DatabaseHandles.CacheRecordset over CacheConnection, and reads only
' column 0 of the first row. Some functions return the raw value; others resolve it to a master1
' name through an IN subquery, pass it to MasterParameterCode2Name or a KP...QtyFormat helper, or
' convert it with CDbl and pass it to NumberToWords.FormatAmount2. Because every function closes
' and reopens the same recordset, calls must run one at a time, and a caller must copy any value
' it needs before the next call. When no row matches, or the column is NULL, the result is the
' empty string.
Imports ADODB
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns column T28 of the srno 7 row, resolved through MasterParameterCode2Name.
    ''' Packed_Param2_8 is its srno 8 counterpart and differs only in that literal.
    ''' </summary>
    Public Function Packed_Param2_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        ' The function name doubles as the return variable. Presetting it to an empty string gives
        ' the result callers get when nothing matches or the column is NULL.
        Packed_Param2_7 = ""
        Dim sSQL As String
        ' Both Long arguments are concatenated into the text as plain integer literals. For
        ' example, TMPVCHCODE 1050 and ItemSrno 3 give "where vchcode=1050 and srno=7 and v153=3
        ' and trantype=8".
        sSQL = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        ' CacheRecordset is shared by every function in this class part, and ADO raises an error
        ' when Open is called on a recordset that is already open, so it is closed first.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset is opened with a dynamic cursor and optimistic locking, although nothing
        ' here writes back. It stays open after the function returns, until the next call closes
        ' it.
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        ' Only the first row is read, even if several tran2 rows share this vchcode, srno, v153
        ' and trantype; later rows are ignored.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The IsDBNull test keeps DBNull away from the helper, so a NULL T28 leaves the
            ' empty-string default in place.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The raw field value is passed without conversion, and whatever
                ' MasterParameterCode2Name returns becomes the result.
                Packed_Param2_7 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Same path as Packed_Param2_7 but reads T29. Across the functions here, the parameter columns
    ''' T27 through T31 feed Param1 through Param5 in order.
    ''' </summary>
    Public Function Packed_Param3_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param3_7 = ""
        Dim sSQL As String
        ' Only the selected column differs from the previous function; the vchcode, srno=7, v153
        ' and trantype=8 filters are identical.
        sSQL = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param3_7 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T30 of the srno 7 row and resolves it through MasterParameterCode2Name, following the
    ''' same empty-string rules as the other Param functions.
    ''' </summary>
    Public Function Packed_Param4_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param4_7 = ""
        Dim sSQL As String
        sSQL = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param4_7 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T31, the last of the parameter columns, for the srno 7 row.
    ''' </summary>
    Public Function Packed_Param5_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param5_7 = ""
        Dim sSQL As String
        sSQL = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param5_7 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads numeric column V56 of the srno 7 row and returns it as text produced by
    ''' NumberToWords.FormatAmount2, rather than the raw value.
    ''' </summary>
    Public Function Packed_MRP_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_MRP_7 = ""
        Dim sSQL As String
        sSQL = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' CDbl runs only after the DBNull check. A V56 holding non-numeric text would
                ' raise InvalidCastException here instead of returning an empty string.
                Packed_MRP_7 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Resolves the code stored in V35 of the srno 7 row to the name column of master1, so the
    ''' caller receives the name rather than the stored code.
    ''' </summary>
    Public Function Packed_Supplier_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Supplier_7 = ""
        Dim sSQL As String
        ' If the subquery finds no tran2 row, or V35 matches no master1 code, the outer select is
        ' empty and the default is kept. A NULL V35 also matches nothing under IN.
        sSQL = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The name is returned as stored; the surrounding parentheses do not change the
                ' value.
                Packed_Supplier_7 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns T25 of the srno 7 row unchanged, with no helper call and no master lookup.
    ''' </summary>
    Public Function Packed_LotNo_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_LotNo_7 = ""
        Dim sSQL As String
        sSQL = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Assigning the Object field to the String result relies on implicit conversion,
                ' so a numeric value in T25 comes back in its string form.
                Packed_LotNo_7 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads the column named TrackId rather than a numbered T or V column; the rest of the path
    ''' matches Packed_LotNo_7.
    ''' </summary>
    Public Function Packed_TrackingId_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_TrackingId_7 = ""
        Dim sSQL As String
        ' TrackId is the only column in this file addressed by a word name, so a change to the
        ' tran2 schema must keep that exact name.
        sSQL = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_TrackingId_7 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns T26 of the srno 7 row as stored, using the same raw path as the lot and tracking
    ''' lookups.
    ''' </summary>
    Public Function Packed_BCN_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_BCN_7 = ""
        Dim sSQL As String
        sSQL = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_BCN_7 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads V19 of the srno 7 row and formats it the same way as Packed_MRP_7.
    ''' </summary>
    Public Function Packed_Amount_7(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Amount_7 = ""
        Dim sSQL As String
        sSQL = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=7 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' For example, a V19 of 250 becomes the Double 250 through CDbl and is passed to
                ' FormatAmount2 with 2 as the second argument; the returned text is whatever that
                ' helper produces.
                Packed_Amount_7 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
#Region "Packed Print"
    ''' <summary>
    ''' From here on, every function targets srno 8 instead of 7, with the vchcode, v153 and
    ''' trantype=8 filters unchanged. This one maps mastercode1 to the master1 NAME column.
    ''' </summary>
    Public Function Packed_ItemName_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_ItemName_8 = ""
        Dim sSQL As String
        ' The inner select yields mastercode1 for each matching tran2 row. If more than one
        ' master1 row is returned, only the first is used, and with no ORDER BY their order is not
        ' fixed.
        sSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_ItemName_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Uses the same mastercode1 join as Packed_ItemName_8 but returns the Alias column of master1.
    ''' </summary>
    Public Function Packed_ItemAlias_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_ItemAlias_8 = ""
        Dim sSQL As String
        sSQL = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' A NULL Alias returns the empty string, the same as when no item is found, so
                ' callers cannot tell the two cases apart.
                Packed_ItemAlias_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Same join again, returning the PrintName column of master1 for the srno 8 item.
    ''' </summary>
    Public Function Packed_ItemPrintName_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_ItemPrintName_8 = ""
        Dim sSQL As String
        sSQL = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_ItemPrintName_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads v1 of the srno 8 row and returns the text produced by KPMainQtyFormat; v1 pairs with
    ''' the unit code in V4, which Packed_MainUnit_8 resolves.
    ''' </summary>
    Public Function Packed_MainQty_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_MainQty_8 = ""
        Dim sSQL As String
        sSQL = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' No CDbl is applied here, unlike in the amount functions; the raw field value
                ' goes straight to KPMainQtyFormat.
                Packed_MainQty_8 = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Resolves the unit code in V4 of the srno 8 row to a master1 NAME, using the same IN subquery
    ''' pattern as the item name.
    ''' </summary>
    Public Function Packed_MainUnit_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_MainUnit_8 = ""
        Dim sSQL As String
        sSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_MainUnit_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads V5 of the srno 8 row through KPAltQtyFormat; its unit code sits in V7 and is resolved
    ''' by Packed_AltUnit_8.
    ''' </summary>
    Public Function Packed_AltQty_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_AltQty_8 = ""
        Dim sSQL As String
        sSQL = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' A NULL V5 skips the formatter entirely, so it yields an empty string rather than
                ' any formatted zero.
                Packed_AltQty_8 = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Maps V7 of the srno 8 row to the master1 NAME; a missing master1 row gives the empty string.
    ''' </summary>
    Public Function Packed_AltUnit_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_AltUnit_8 = ""
        Dim sSQL As String
        sSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_AltUnit_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads V8 of the srno 8 row through KPSubQtyFormat; its unit code sits in V10.
    ''' </summary>
    Public Function Packed_SubQty_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_SubQty_8 = ""
        Dim sSQL As String
        sSQL = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_SubQty_8 = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Resolves V10 of the srno 8 row to a master1 NAME, completing the three quantity and unit
    ''' pairs v1/V4, V5/V7 and V8/V10.
    ''' </summary>
    Public Function Packed_SubUnit_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_SubUnit_8 = ""
        Dim sSQL As String
        sSQL = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_SubUnit_8 = (DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T27 of the srno 8 row through MasterParameterCode2Name. It is the first of the five
    ''' parameter columns, T27 to T31.
    ''' </summary>
    Public Function Packed_Param1_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param1_8 = ""
        Dim sSQL As String
        sSQL = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param1_8 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Same as Packed_Param2_7 except that the filter uses srno=8.
    ''' </summary>
    Public Function Packed_Param2_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param2_8 = ""
        Dim sSQL As String
        sSQL = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param2_8 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T29 for srno 8; a NULL value or no match returns the empty string without calling the
    ''' helper.
    ''' </summary>
    Public Function Packed_Param3_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param3_8 = ""
        Dim sSQL As String
        sSQL = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param3_8 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T30 for srno 8 and resolves it through MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param4_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param4_8 = ""
        Dim sSQL As String
        sSQL = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param4_8 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T31 for srno 8 and resolves it through MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param5_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_Param5_8 = ""
        Dim sSQL As String
        sSQL = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                Packed_Param5_8 = MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads V56 of the srno 8 row; it differs from Packed_MRP_7 only in the srno literal.
    ''' </summary>
    Public Function Packed_MRP_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemCode As String
        ItemCode = ""
        Packed_MRP_8 = ""
        Dim sSQL As String
        sSQL = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(sSQL, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ItemCode = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' As in the srno 7 version, CDbl converts the field before FormatAmount2 is
                ' called, and a non-numeric V56 raises an exception here.
                Packed_MRP_8 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
#End Region
End Class
