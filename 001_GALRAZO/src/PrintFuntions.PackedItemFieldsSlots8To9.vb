' Reads single columns of packed-item lines from the tran2 table so they can be printed. Each
' function returns one field as a string for one voucher (vchcode), one line slot (srno 8 or 9)
' and one item serial (matched against v153), and every query is limited to trantype 8. Each
' function builds its SQL text, reuses the shared DatabaseHandles.CacheRecordset on
' DatabaseHandles.CacheConnection, closes it if it is open, runs the query and returns the first
' column of the current row. It returns an empty string when no row or only a Null comes back.
' Some columns are codes that a subquery resolves to master1 text, and numeric columns go through
' formatting helpers first. Because the recordset is shared, each call discards the result of the
' one before, so calls must run one at a time.
Imports ADODB

Partial Public Class PrintFuntions
    ''' <summary>
    ''' Resolves the V35 code of the slot 8 line to a master1 name through an IN subquery. If
    ''' several tran2 rows match, the subquery can yield several codes. Only the row the recordset
    ''' is positioned on after Open is read, and with no ORDER BY the database decides which row
    ''' that is.
    ''' </summary>
    Public Function Packed_Supplier_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        ' Default result, which stays empty when the query finds no row or the column is Null.
        Packed_Supplier_8 = ""
        ' The numeric arguments are concatenated straight into the SQL text. For TMPVCHCODE=1024
        ' and ItemSrno=3 the inner query becomes "select V35 from tran2 where vchcode=1024 and
        ' srno=8 and v153=3 and trantype=8".
        Dim Str = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8)"
        ' State 1 is adStateOpen. ADO raises an error if Open is called on a recordset that is
        ' already open, so the previous query's rows must be closed first. Any caller still
        ' reading this shared recordset loses its data at this point.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' Opens with a dynamic cursor and optimistic locking, but the function only reads the
        ' first field. Errors from the provider or the SQL are not caught here and propagate to
        ' the caller.
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' Resets the result again, so an empty string is what remains unless the checks below
        ' succeed.
        Packed_Supplier_8 = ""
        ' The value is read only when RecordCount is positive. An empty result leaves the empty
        ' string, and so does a count of -1, which ADO returns when it cannot determine the number
        ' of rows.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The DBNull check must come before the assignment, because implicitly converting
            ' DBNull to String would raise an error.
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The field value is converted implicitly to the String return type.
                Packed_Supplier_8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column T25 of the slot 8 line exactly as stored, with no lookup or formatting. A
    ''' missing row or a Null gives an empty string.
    ''' </summary>
    Public Function Packed_LotNo_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_LotNo_8 = ""
        ' Same filter as the supplier query but without the master1 subquery, so the column comes
        ' directly from tran2.
        Dim Str = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_LotNo_8 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_LotNo_8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function


    ''' <summary>
    ''' Returns the TrackId column of the slot 8 line unchanged, with the same empty-string result
    ''' when no row or a Null is found.
    ''' </summary>
    Public Function Packed_TrackingId_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_TrackingId_8 = ""
        Dim Str = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_8 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_TrackingId_8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns column T26 of the slot 8 line unchanged. No master1 lookup is done.
    ''' </summary>
    Public Function Packed_BCN_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_BCN_8 = ""
        Dim Str = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_BCN_8 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_BCN_8 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns numeric column V19 of the slot 8 line as text from the amount formatter instead of
    ''' the raw value.
    ''' </summary>
    Public Function Packed_Amount_8(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Amount_8 = ""
        Dim Str = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=8 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Amount_8 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CDbl converts the field to Double before NumberToWords.FormatAmount2 is called
                ' with 2 as its second argument. A value that CDbl cannot convert raises an error
                ' to the caller instead of returning an empty string.
                Packed_Amount_8 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
    ''' <summary>
    ''' Slot 9 functions follow the same close, open and check sequence with srno=9. Here the line's
    ''' mastercode1 is resolved to the NAME column of master1.
    ''' </summary>
    Public Function Packed_ItemName_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_ItemName_9 = ""
        ' With TMPVCHCODE=1024 and ItemSrno=3 the subquery reads "select mastercode1 from tran2
        ' where vchcode=1024 and srno=9 and v153=3 and trantype=8", and its codes feed the outer
        ' master1 query.
        Dim Str = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemName_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_ItemName_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same mastercode1 lookup as Packed_ItemName_9 but returns the Alias column of
    ''' master1. A Null alias gives an empty string.
    ''' </summary>
    Public Function Packed_ItemAlias_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_ItemAlias_9 = ""
        Dim Str = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_ItemAlias_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same mastercode1 lookup again and returns the PrintName column of master1.
    ''' </summary>
    Public Function Packed_ItemPrintName_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_ItemPrintName_9 = ""
        Dim Str = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_ItemPrintName_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads numeric column v1 of the slot 9 line and returns whatever text KPMainQtyFormat
    ''' produces for it.
    ''' </summary>
    Public Function Packed_MainQty_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_MainQty_9 = ""
        Dim Str = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MainQty_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The conversion to Double happens before the formatter is called. A non-numeric
                ' stored value therefore raises an error here.
                Packed_MainQty_9 = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function

    ''' <summary>
    ''' Treats V4 of the line as a master1 code and resolves it to that record's NAME.
    ''' </summary>
    Public Function Packed_MainUnit_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_MainUnit_9 = ""
        Dim Str = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_MainUnit_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads numeric column V5 and formats it with KPAltQtyFormat after converting it to Double.
    ''' </summary>
    Public Function Packed_AltQty_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_AltQty_9 = ""
        Dim Str = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_AltQty_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_AltQty_9 = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function

    ''' <summary>
    ''' Resolves V7 through master1 to a name, just as V4 is resolved for the main unit.
    ''' </summary>
    Public Function Packed_AltUnit_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_AltUnit_9 = ""
        Dim Str = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_AltUnit_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads numeric column V8 and formats it with KPSubQtyFormat after converting it to Double.
    ''' </summary>
    Public Function Packed_SubQty_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_SubQty_9 = ""
        Dim Str = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubQty_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_SubQty_9 = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function
    ''' <summary>
    ''' Unlike the main and alternate units, V10 is returned exactly as stored in tran2, with no
    ''' master1 lookup.
    ''' </summary>
    Public Function Packed_SubUnit_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_SubUnit_9 = ""
        Dim Str = "select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_SubUnit_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' The five parameter functions read T27 through T31 in order (Param1 to Param5). Each passes
    ''' the text to MasterParameterCode2Name and returns that function's result.
    ''' </summary>
    Public Function Packed_Param1_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Param1_9 = ""
        Dim Str = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param1_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' CStr makes the field a String before the call. Nulls never reach the lookup
                ' because of the DBNull check above.
                Packed_Param1_9 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T28, the second of the five parameter columns, through the same code-to-name lookup.
    ''' </summary>
    Public Function Packed_Param2_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Param2_9 = ""
        Dim Str = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param2_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_Param2_9 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T29, the third parameter column, through the same lookup.
    ''' </summary>
    Public Function Packed_Param3_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Param3_9 = ""
        Dim Str = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param3_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_Param3_9 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T30, the fourth parameter column, through the same lookup.
    ''' </summary>
    Public Function Packed_Param4_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Param4_9 = ""
        Dim Str = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param4_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_Param4_9 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function
    ''' <summary>
    ''' Reads T31, the fifth parameter column, through the same lookup.
    ''' </summary>
    Public Function Packed_Param5_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Param5_9 = ""
        Dim Str = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Param5_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_Param5_9 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If
    End Function

    ''' <summary>
    ''' Reads numeric column V56 and formats it the same way as the amount, through
    ''' NumberToWords.FormatAmount2 with 2.
    ''' </summary>
    Public Function Packed_MRP_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_MRP_9 = ""
        Dim Str = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_MRP_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' As with the amount, CDbl runs first, so a stored value that is not numeric
                ' raises an error instead of giving an empty string.
                Packed_MRP_9 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Uses the same V35-to-master1 name lookup as Packed_Supplier_8, here for the slot 9 line.
    ''' </summary>
    Public Function Packed_Supplier_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Supplier_9 = ""
        Dim Str = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Supplier_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_Supplier_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns T25 of the slot 9 line unchanged, matching Packed_LotNo_8.
    ''' </summary>
    Public Function Packed_LotNo_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_LotNo_9 = ""
        Dim Str = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_LotNo_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_LotNo_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns TrackId of the slot 9 line unchanged, matching Packed_TrackingId_8.
    ''' </summary>
    Public Function Packed_TrackingId_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_TrackingId_9 = ""
        Dim Str = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_TrackingId_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns T26 of the slot 9 line unchanged, matching Packed_BCN_8.
    ''' </summary>
    Public Function Packed_BCN_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_BCN_9 = ""
        Dim Str = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_BCN_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                Packed_BCN_9 = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns V19 of the slot 9 line through the amount formatter, matching Packed_Amount_8.
    ''' </summary>
    Public Function Packed_Amount_9(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Packed_Amount_9 = ""
        Dim Str = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=9 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Str, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        Packed_Amount_9 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then
                ' The result is the formatter's output for the Double value of V19. A missing row
                ' or a Null skips the call and leaves an empty string.
                Packed_Amount_9 = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If
    End Function
End Class
