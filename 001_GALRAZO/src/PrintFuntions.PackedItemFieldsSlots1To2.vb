' Fetches single printable fields for an item in slot 1 or slot 2 of a packed entry. Each function
' looks up the tran2 row with trantype 8 that matches a voucher code, an item serial in v153 and
' the slot in srno (1 for the _1 functions, 2 for the _2 functions), then returns one column as
' text. Some functions return the column as stored. Others pass it through a KP quantity
' formatter, NumberToWords.FormatAmount or MasterParameterCode2Name, or use it as a code to read a
' MASTER1 name, alias or print name through an IN subquery. Every function closes and reopens the
' shared DatabaseHandles.CacheRecordset on DatabaseHandles.CacheConnection, so calls must not
' overlap, and afterwards the recordset holds only the latest query's rows.
Imports ADODB
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Reads V5 from the slot-1 row and returns it through KPAltQtyFormat. For example, TMPVCHCODE
    ''' 500 and ItemSrno 3 build "select V5 from tran2 where vchcode=500 and srno=1 and v153=3 and
    ''' trantype=8". A stored 2.5 is handed to KPAltQtyFormat, while a missing row or a NULL gives
    ''' "".
    ''' </summary>
    Function Packed_AltQty_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        ' TMPSTR1 starts as "" and is the value returned, so it stays empty unless both checks
        ' below pass.
        Dim TMPSTR As String, TMPSTR1 As String = ""

        ' Both arguments are Long, so concatenating them puts only digits, and possibly a leading
        ' minus sign, into the SQL text.
        TMPSTR = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        ' State 1 is adStateOpen. The shared recordset has to be closed before Open can run again,
        ' because a previous call to any function here leaves it open.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Once this Open runs, the shared recordset holds only this query's rows, and anything an
        ' earlier caller was reading from it is gone.
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_AltQty_1 = ""
        ' Only a positive count is taken as a match; zero or any other value leaves the result at
        ' "".
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' NULL is filtered out here, so KPAltQtyFormat only ever receives a real value.
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = (KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Uses the V7 code of the slot-1 row as a MASTER1 CODE and returns that record's NAME. If the
    ''' subquery finds nothing, the outer query returns no rows and the result is "".
    ''' </summary>
    Function Packed_AltUnit_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_AltUnit_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' Fields(0) reads the current record right after Open, so if several MASTER1 rows
                ' matched, only the first one the provider returns is used. The DBNull check above
                ' matters, because assigning DBNull.Value directly to a String raises
                ' InvalidCastException in VB.
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Same lookup as Packed_AltQty_1 but on V8, and the value is passed through KPSubQtyFormat
    ''' instead.
    ''' </summary>
    Function Packed_SubQty_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_SubQty_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' Only non-NULL values reach KPSubQtyFormat, and its result is returned unchanged.
                TMPSTR1 = (KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Resolves the V10 code of the slot-1 row to a MASTER1 NAME, using the same IN-subquery
    ''' pattern as Packed_AltUnit_1.
    ''' </summary>
    Function Packed_SubUnit_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_SubUnit_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Packed_Param1_1 to Packed_Param5_1 differ only in the column they read: T27, T28, T29, T30
    ''' and T31 in that order. Each passes the stored value to MasterParameterCode2Name.
    ''' </summary>
    Function Packed_Param1_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param1_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' MasterParameterCode2Name is called while the shared recordset is still open on
                ' this query. Its result becomes the return value directly.
                TMPSTR1 = ((MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads T28 of the slot-1 row. With ItemSrno 7 the filter is "srno=1 and v153=7 and
    ''' trantype=8", so a row for item 7 in slot 2 is not considered.
    ''' </summary>
    Function Packed_Param2_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param2_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = ((MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads T29 of the slot-1 row and returns MasterParameterCode2Name of it, or "" when the row
    ''' is absent or T29 is NULL.
    ''' </summary>
    Function Packed_Param3_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param3_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = ((MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads T30 of the slot-1 row with the same empty-string fallback as the other parameter
    ''' functions.
    ''' </summary>
    Function Packed_Param4_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param4_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = ((MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads T31 of the slot-1 row, the last of the five consecutive T columns used for parameters.
    ''' </summary>
    Function Packed_Param5_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param5_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = ((MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value)))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads V56 of the slot-1 row. A missing row or a NULL returns "" without calling
    ''' NumberToWords.FormatAmount at all.
    ''' </summary>
    Function Packed_MRP_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_MRP_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' The MRP is stored in V56 and formatted by NumberToWords.FormatAmount with 2 as
                ' the second argument. Packed_Amount_1 formats V19 the same way, so both amounts
                ' print alike.
                TMPSTR1 = (NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Resolves the V35 code of the slot-1 row to a MASTER1 name through the same IN subquery used
    ''' for the unit lookups.
    ''' </summary>
    Function Packed_Supplier_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Supplier_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' Only the first matching master record is read, and it is returned as stored.
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Returns T25 of the slot-1 row as stored, converted to String by implicit assignment, with no
    ''' formatting or code lookup.
    ''' </summary>
    Function Packed_LotNo_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_LotNo_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads the TrackId column, the only column here addressed by a descriptive name rather than a
    ''' T or V number. It is returned as stored.
    ''' </summary>
    Function Packed_TrackingId_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_TrackingId_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Returns T26 of the slot-1 row as stored. It sits next to T25, which Packed_LotNo_1 reads.
    ''' </summary>
    Function Packed_BCN_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_BCN_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads V19 of the slot-1 row. With TMPVCHCODE 500 and ItemSrno 3 the query is "select V19
    ''' from tran2 where vchcode=500 and srno=1 and v153=3 and trantype=8".
    ''' </summary>
    Function Packed_Amount_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Amount_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' The value goes to NumberToWords.FormatAmount only after the count and NULL
                ' checks pass.
                TMPSTR1 = (NumberToWords.FormatAmount(DatabaseHandles.CacheRecordset.Fields(0).Value, 2))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' The slot-2 functions start here. Each one filters on srno=2 instead of srno=1 but otherwise
    ''' keeps the same query shape. This one returns the MASTER1 NAME for the row's mastercode1.
    ''' </summary>
    Function Packed_ItemName_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_ItemName_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' A NULL NAME is skipped by the check above, so the caller receives "" rather than
                ' an exception.
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Uses the same mastercode1 subquery as Packed_ItemName_2 but selects Alias. Both therefore
    ''' describe the same MASTER1 record.
    ''' </summary>
    Function Packed_ItemAlias_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_ItemAlias_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Selects PrintName from the MASTER1 record that mastercode1 of the slot-2 row points to.
    ''' </summary>
    Function Packed_ItemPrintName_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_ItemPrintName_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads v1 of the slot-2 row and returns it through KPMainQtyFormat. Lower-case v1 and
    ''' upper-case V-names are mixed in these queries, and the lookups rely on the database matching
    ''' them.
    ''' </summary>
    Function Packed_MainQty_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_MainQty_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = (KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Resolves the V4 code of the slot-2 row to a MASTER1 NAME. For a row whose V4 is, say, 12,
    ''' the outer query reads NAME where CODE is 12.
    ''' </summary>
    Function Packed_MainUnit_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_MainUnit_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Same as Packed_AltQty_1 except for srno=2. For voucher 500 and item 3, the slot-1 row is
    ''' ignored and only the slot-2 row's V5 is formatted.
    ''' </summary>
    Function Packed_AltQty_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_AltQty_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = (KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Resolves the V7 code of the slot-2 row to a MASTER1 NAME, mirroring Packed_AltUnit_1.
    ''' </summary>
    Function Packed_AltUnit_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_AltUnit_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads V8 of the slot-2 row and formats it with KPSubQtyFormat, mirroring Packed_SubQty_1.
    ''' </summary>
    Function Packed_SubQty_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_SubQty_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = (KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Resolves the V10 code of the slot-2 row to a MASTER1 NAME, mirroring Packed_SubUnit_1.
    ''' </summary>
    Function Packed_SubUnit_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_SubUnit_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                TMPSTR1 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If

        Return TMPSTR1

    End Function

    ''' <summary>
    ''' Reads T27 of the slot-2 row, the slot-2 counterpart of Packed_Param1_1.
    ''' </summary>
    Function Packed_Param1_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String

        Dim TMPSTR As String, TMPSTR1 As String = ""

        TMPSTR = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(TMPSTR, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

        Packed_Param1_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If (Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value)) Then
                ' MasterParameterCode2Name turns the stored T27 value into the returned text. This
                ' happens only when a row exists and T27 is not NULL, and otherwise "" is
                ' returned.
                TMPSTR1 = (MasterParameterCode2Name(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return TMPSTR1

    End Function


End Class
