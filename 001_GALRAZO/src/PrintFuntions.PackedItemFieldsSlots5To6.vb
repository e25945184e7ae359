' Reads single columns from the tran2 rows of one voucher and returns each one as a display
' string. The rows are selected by a fixed srno of 5 or 6, trantype 8, and a v153 value equal to
' the caller's ItemSrno. Every function follows the same path: it builds a SQL string from its two
' Long arguments, closes the shared DatabaseHandles.Recordset2 if it is open, reopens it on
' DatabaseHandles.Connection2, and reads field 0 of the row the recordset is positioned on. Some
' functions return the raw column, some resolve a code to a MASTER1 column through an IN subquery,
' and others pass the value to KPMainQtyFormat, KPAltQtyFormat, KPSubQtyFormat,
' NumberToWords.FormatAmount2 or MasterParameterCode2Name. All of them reuse one recordset, so
' each call discards whatever Recordset2 held before and leaves its own result open afterwards. If
' no row is found, or field 0 is DBNull, the function returns an empty string.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Looks up the MASTER1 NAME whose CODE equals mastercode1 of the matching tran2 row. With
    ''' TMPVCHCODE 1201 and ItemSrno 3 the inner query becomes select mastercode1 from tran2 where
    ''' vchcode=1201 and srno=5 and v153=3 and trantype=8. If several tran2 rows match, the IN list
    ''' can return several names, and only the one on the current row is read. There is no ORDER BY,
    ''' so which name that is does not depend on anything in this code.
    ''' </summary>
    Function Packed_ItemName_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        ' Both arguments are Long, so they can add only digits and a possible minus sign to the
        ' text. The srno and trantype filters are literals written into the string itself.
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        ' State 1 is the ADO open state. The close is needed because opening a recordset that is
        ' already open raises an error. It also ends any result another caller was still reading
        ' from Recordset2.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemName_5 = ""
        ' A RecordCount above zero is the only test for a row. With no row, the empty RetVal set
        ' at the top is returned unchanged.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Without this check a NULL NAME would fail the String assignment below. With it, a
            ' NULL NAME simply gives the empty string.
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The Object in field 0 is converted to String implicitly on assignment.
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Runs the same mastercode1 lookup as Packed_ItemName_5 but returns MASTER1.Alias. A missing
    ''' row or a NULL Alias gives an empty string.
    ''' </summary>
    Function Packed_ItemAlias_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Runs the same mastercode1 lookup again and returns MASTER1.PrintName instead of NAME or
    ''' Alias.
    ''' </summary>
    Function Packed_ItemPrintName_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads v1 of the matching tran2 row directly, with no MASTER1 join, and passes it to
    ''' KPMainQtyFormat as a Double. A stored 12.5 reaches the formatter as 12.5, and whatever
    ''' string it returns is passed back unchanged.
    ''' </summary>
    Function Packed_MainQty_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainQty_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' CDbl accepts numbers and numeric text. Nothing here catches an exception, so a
                ' non-null value that cannot be converted propagates out of this function.
                RetVal = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Resolves column V4 of the matching row to a MASTER1 NAME. The subquery has the same form as
    ''' the item-name lookup, but it reads V4 instead of mastercode1.
    ''' </summary>
    Function Packed_MainUnit_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        ' If V4 holds a code that has no MASTER1 row, the outer query returns nothing and the
        ' result is an empty string, just as when no tran2 row matches.
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads V5 and formats it through KPAltQtyFormat in the same way that v1 goes through
    ''' KPMainQtyFormat.
    ''' </summary>
    Function Packed_AltQty_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltQty_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Resolves V7 to a MASTER1 NAME, following the same pattern as the V4 lookup in
    ''' Packed_MainUnit_5.
    ''' </summary>
    Function Packed_AltUnit_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads V8 and passes it as a Double to KPSubQtyFormat. A NULL V8 skips the formatter and
    ''' yields an empty string.
    ''' </summary>
    Function Packed_SubQty_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubQty_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Resolves V10 through MASTER1 to a NAME. An unmatched code or a NULL NAME gives an empty
    ''' string.
    ''' </summary>
    Function Packed_SubUnit_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads column T27 and turns it into a name with MasterParameterCode2Name. CStr makes sure the
    ''' argument is a String whatever type the provider returns. The formatter is called only when
    ''' T27 is not NULL.
    ''' </summary>
    Function Packed_Param1_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param1_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The value returned by MasterParameterCode2Name is returned as is, so an unknown
                ' code yields whatever that function produces for it.
                RetVal = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Works exactly like Packed_Param1_5 but reads T28.
    ''' </summary>
    Function Packed_Param2_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param2_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Works exactly like Packed_Param1_5 but reads T29.
    ''' </summary>
    Function Packed_Param3_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param3_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Works exactly like Packed_Param1_5 but reads T30.
    ''' </summary>
    Function Packed_Param4_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param4_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Works exactly like Packed_Param1_5 but reads T31. T27 to T31 map in order to Param1 to
    ''' Param5 for slot 5.
    ''' </summary>
    Function Packed_Param5_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param5_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = MasterParameterCode2Name(CStr(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Reads V56, converts it to a Double and passes it to NumberToWords.FormatAmount2 with 2 as
    ''' the second argument. The formatted text is returned.
    ''' </summary>
    Function Packed_MRP_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MRP_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Resolves V35 through master1 to a name. The lower-case SQL selects the same columns as the
    ''' upper-case form used elsewhere.
    ''' </summary>
    Function Packed_Supplier_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Supplier_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Returns T25 as stored, converted to String, with no lookup or formatting.
    ''' </summary>
    Function Packed_LotNo_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_LotNo_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns the TrackId column as stored. Only a NULL or a missing row produces an empty string.
    ''' </summary>
    Function Packed_TrackingId_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns T26 unformatted. Like T25, it is read straight from tran2 without a MASTER1 join.
    ''' </summary>
    Function Packed_BCN_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_BCN_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Formats V19 the same way as V56 in Packed_MRP_5, through FormatAmount2 with 2 as the second
    ''' argument.
    ''' </summary>
    Function Packed_Amount_5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=5 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Amount_5 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' A V19 of 0 is not NULL, so it still reaches FormatAmount2 instead of producing
                ' an empty string.
                RetVal = NumberToWords.FormatAmount2(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' The functions from here on repeat the slot-5 queries with srno=6. With TMPVCHCODE 1201 and
    ''' ItemSrno 3 the filter becomes vchcode=1201 and srno=6 and v153=3 and trantype=8, so a row
    ''' stored under srno 5 is never read here.
    ''' </summary>
    Function Packed_ItemName_6(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        ' This close also clears any Recordset2 result left by the slot-5 functions, because both
        ' slots share the same recordset object.
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemName_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns MASTER1.Alias for the srno 6 row, using the same mastercode1 subquery as
    ''' Packed_ItemName_6.
    ''' </summary>
    Function Packed_ItemAlias_6(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Returns MASTER1.PrintName for the srno 6 row. No match or a NULL value gives an empty
    ''' string.
    ''' </summary>
    Function Packed_ItemPrintName_6(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Reads v1 of the srno 6 row and formats it through KPMainQtyFormat. A CDbl conversion failure
    ''' propagates exactly as in Packed_MainQty_5.
    ''' </summary>
    Function Packed_MainQty_6(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainQty_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Return RetVal
    End Function
    ''' <summary>
    ''' Resolves V4 of the srno 6 row through MASTER1 to a NAME. This is the last slot-6 field
    ''' handled here, so callers needing other slot-6 columns cannot get them from these functions.
    ''' </summary>
    Function Packed_MainUnit_6(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetVal As String = "" : Dim sql As String
        sql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=6 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_6 = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                RetVal = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Return RetVal
    End Function

End Class
