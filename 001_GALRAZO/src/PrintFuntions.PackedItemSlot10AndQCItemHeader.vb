' Fetches single printable values from voucher rows in tran2 and from VchQCItems, resolving stored
' codes to master1 names where needed. The Packed_..._10 family only looks at tran2 rows with
' srno=10 and trantype=8 whose v153 equals the given ItemSrno, while Item_Tracking_ID and the QC_
' methods match a serial number directly. Every method builds a SQL string from its Int64
' arguments, reopens the shared DatabaseHandles.Recordset2 on Connection2, reads column 0 of the
' current row and returns it as a string. A missing row or a null value gives an empty string.
' Because all of them reuse one recordset, calls must run one at a time, and each call discards
' whatever the previous call left open.
Partial Public Class PrintFuntions
    ''' <summary>
    ''' Returns the master1 NAME for the code held in mastercode1 of the matching tran2 row. For
    ''' example, TMPVCHCODE=500 and ItemSrno=3 build "...where vchcode=500 and srno=10 and v153=3
    ''' and trantype=8)", because &amp; turns each Int64 into its decimal text.
    ''' </summary>
    Public Function Packed_ItemName_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        ' If the inner select yields several codes, the IN clause can return several master1 rows.
        ' With no ORDER BY, the database decides which of them comes first, and only that one is
        ' read.
        Dim QRY As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        ' Open cannot be called on a recordset that is already open, so the previous result is
        ' closed first. This also means no caller may still be reading Recordset2 when any method
        ' here runs, since its rows are thrown away at this point.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemName_10 = ""
        ' Only the record current right after Open is read, which is the first row. When no row is
        ' found, or the value is DBNull, Out stays "" and that is what the caller gets.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The field Value goes into a String through implicit conversion, so a non-text
                ' column comes back in its default string form.
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        ' Returning Out overwrites the "" set above, so a found value always wins over the earlier
        ' default.
        Packed_ItemName_10 = Out
    End Function
    ''' <summary>
    ''' Same row selection as Packed_ItemName_10, but returns the Alias column of the item's master1
    ''' row.
    ''' </summary>
    Public Function Packed_ItemAlias_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_ItemAlias_10 = Out
    End Function
    ''' <summary>
    ''' Same lookup for the PrintName column. An empty PrintName comes back as "" just like a
    ''' missing row, so callers cannot tell the two cases apart.
    ''' </summary>
    Public Function Packed_ItemPrintName_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_ItemPrintName_10 = Out
    End Function

    ''' <summary>
    ''' Reads v1 straight from the selected tran2 row, with no master1 join, and passes it through
    ''' KPMainQtyFormat.
    ''' </summary>
    Public Function Packed_MainQty_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainQty_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' CDbl converts the stored value before formatting. A value that cannot be read as
                ' a number raises InvalidCastException, and nothing here catches it, so it reaches
                ' the caller.
                Out = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_MainQty_10 = Out
    End Function
    ''' <summary>
    ''' Resolves the code in V4 to a master1 NAME. A caller can print it next to Packed_MainQty_10,
    ''' since both select the same tran2 row.
    ''' </summary>
    Public Function Packed_MainUnit_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_MainUnit_10 = Out
    End Function
    ''' <summary>
    ''' Second quantity column, V5, passed through KPAltQtyFormat. Its matching unit comes from V7
    ''' through Packed_AltUnit_10.
    ''' </summary>
    Public Function Packed_AltQty_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltQty_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' As with the main quantity, a null V5 gives "" rather than a formatted zero, so
                ' an unset quantity prints blank.
                Out = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_AltQty_10 = Out
    End Function
    ''' <summary>
    ''' Resolves the V7 code to its master1 NAME. A code with no master1 row yields no record and
    ''' therefore "".
    ''' </summary>
    Public Function Packed_AltUnit_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_AltUnit_10 = Out
    End Function
    ''' <summary>
    ''' Third quantity column, V8, passed through KPSubQtyFormat. It pairs with the V10 unit in
    ''' Packed_SubUnit_10.
    ''' </summary>
    Public Function Packed_SubQty_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubQty_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_SubQty_10 = Out
    End Function
    ''' <summary>
    ''' Resolves the V10 code to a master1 NAME, following the same pattern as the other two unit
    ''' lookups.
    ''' </summary>
    Public Function Packed_SubUnit_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_SubUnit_10 = Out
    End Function

    ''' <summary>
    ''' The five Param methods differ only in the column they read: Param n reads T(26+n), so Param1
    ''' reads T27 and Param5 reads T31. Each value is passed through MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param1_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param1_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' CStr turns whatever type the T column holds into a String before it is handed to
                ' MasterParameterCode2Name.
                Out = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_Param1_10 = Out
    End Function
    ''' <summary>
    ''' Reads T28; everything else matches Packed_Param1_10, including the empty result for a null
    ''' column.
    ''' </summary>
    Public Function Packed_Param2_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param2_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_Param2_10 = Out
    End Function
    ''' <summary>
    ''' Reads T29 for the third parameter slot of the same tran2 row.
    ''' </summary>
    Public Function Packed_Param3_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param3_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_Param3_10 = Out
    End Function
    ''' <summary>
    ''' Reads T30. Adding another slot means copying this method with the next T column.
    ''' </summary>
    Public Function Packed_Param4_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param4_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_Param4_10 = Out
    End Function
    ''' <summary>
    ''' Reads T31, the last of the five parameter columns used here.
    ''' </summary>
    Public Function Packed_Param5_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param5_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_Param5_10 = Out
    End Function

    ''' <summary>
    ''' Reads V56 and formats it with NumberToWords.FormatAmount2, using 2 as the second argument.
    ''' Packed_Amount_10 makes the same call for V19.
    ''' </summary>
    Public Function Packed_MRP_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MRP_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' A null V56 returns "" instead of a formatted zero, so an unset value prints
                ' blank rather than as an amount.
                Out = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Packed_MRP_10 = Out
    End Function
    ''' <summary>
    ''' Resolves the code in V35 to a master1 name, using the same IN-subquery pattern as the item
    ''' and unit lookups.
    ''' </summary>
    Public Function Packed_Supplier_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Supplier_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_Supplier_10 = Out
    End Function
    ''' <summary>
    ''' Returns T25 exactly as stored, with no lookup or formatting.
    ''' </summary>
    Public Function Packed_LotNo_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_LotNo_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_LotNo_10 = Out
    End Function
    ''' <summary>
    ''' Reads TrackId from the same srno=10/trantype=8 row chosen by v153. Item_Tracking_ID reads
    ''' the same column but selects rows differently.
    ''' </summary>
    Public Function Packed_TrackingId_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_TrackingId_10 = Out
    End Function
    ''' <summary>
    ''' Returns T26 exactly as stored, with the usual empty result for a null or missing row.
    ''' </summary>
    Public Function Packed_BCN_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_BCN_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_BCN_10 = Out
    End Function
    ''' <summary>
    ''' Reads V19 and formats it like Packed_MRP_10; a non-numeric value fails in CDbl the same way
    ''' as the quantity methods.
    ''' </summary>
    Public Function Packed_Amount_10(TMPVCHCODE As Int64, ItemSrno As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=10 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Amount_10 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                Out = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Packed_Amount_10 = Out
    End Function

    ''' <summary>
    ''' Here srno is compared directly with ItemSrno, and neither trantype nor v153 is checked. For
    ''' example, ItemSrno=10 builds "...where vchcode=500 and srno=10", which matches the rows
    ''' Packed_TrackingId_10 reads for every v153 value, plus rows of any other trantype with srno
    ''' 10. Only the first row returned is used.
    ''' </summary>
    Public Function Item_Tracking_ID(ByVal TMPVCHCODE As Int64, ByVal ItemSrno As Int64) As String
        Item_Tracking_ID = ""
        Dim Out As String = ""
        Dim QRY As String = "select trackid from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & ItemSrno
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Item_Tracking_ID = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Same rule as the other lookups: a null trackid, or no row at all, leaves the result
            ' as "".
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Out = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        Item_Tracking_ID = Out
    End Function

    ''' <summary>
    ''' QC lines are kept in VchQCItems, keyed by Vchcode and SrNo. ItemCode is resolved to the
    ''' item's master1 name.
    ''' </summary>
    Public Function QC_ItemName(ByVal TMPVCHCODE As Int64, ByVal TMPSrNo As Int64) As String
        Dim Out As String = ""
        ' As with the tran2 lookups, several VchQCItems rows for one Vchcode and SrNo can give
        ' several master1 rows, and only the first returned is read.
        Dim QRY As String = "select name from master1 where code in (select ItemCode from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ")"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QC_ItemName = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Out = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        QC_ItemName = Out
    End Function
    ''' <summary>
    ''' Same VchQCItems selection as QC_ItemName, returning the Alias column.
    ''' </summary>
    Public Function QC_ItemAlias(ByVal TMPVCHCODE As Int64, ByVal TMPSrNo As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select Alias from master1 where code in (select ItemCode from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ")"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QC_ItemAlias = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Out = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        QC_ItemAlias = Out
    End Function


    ''' <summary>
    ''' Same VchQCItems selection, returning PrintName. An empty PrintName cannot be told apart from
    ''' a missing row.
    ''' </summary>
    Public Function QC_ItemPrintName(ByVal TMPVCHCODE As Int64, ByVal TMPSrNo As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select PrintName from master1 where code in (select ItemCode from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ")"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QC_ItemPrintName = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Out = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        QC_ItemPrintName = Out
    End Function
    ''' <summary>
    ''' Resolves MCCode, not ItemCode, through master1, so the result is whatever master1 name that
    ''' code points to. The shared recordset is left open afterwards, and the next lookup closes it.
    ''' </summary>
    Public Function QC_Location(ByVal TMPVCHCODE As Int64, ByVal TMPSrNo As Int64) As String
        Dim Out As String = ""
        Dim QRY As String = "select name from master1 where code in (select MCCode from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ")"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(QRY, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        QC_Location = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then Out = DatabaseHandles.Recordset2.Fields(0).Value
        End If
        QC_Location = Out
    End Function

End Class
