' Reads one field at a time from the srno 2 and srno 3 rows of tran2 and returns it as print-ready
' text. The rows are picked by voucher code, item serial (column v153) and trantype 8. Every
' function follows the same path: build a SQL string from its two Long arguments, close the shared
' DatabaseHandles.Recordset2 if it is open, reopen it on DatabaseHandles.Connection2, and read the
' first field of the current record. Raw values are turned into text by MasterParameterCode2Name,
' by a master1 subquery, by NumberToWords.FormatAmount, by a KP quantity formatter, or by plain
' conversion to String. Because all of them reuse one recordset, each call discards whatever
' Recordset2 held before and leaves it open on its own query after returning.
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Management
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the T28 value of the srno 2 row mapped through MasterParameterCode2Name. For
    ''' example, TMPVCHCODE 1045 and ItemSrno 3 give the query text select T28 from tran2 where
    ''' vchcode=1045 and srno=2 and v153=3 and trantype=8.
    ''' </summary>
    Public Function Packed_Param2_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        ' Both Long arguments are concatenated straight into the SQL text, and a Long always
        ' renders as digits with an optional leading minus, so ItemSrno -7 gives v153=-7. Only
        ' vchcode and v153 vary; srno and trantype are literals.
        sSql = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        ' Recordset2 is shared by every lookup in this class, and ADO refuses to Open a recordset
        ' that is already open, so it is closed first. A caller that was still walking Recordset2
        ' loses its rows at this point.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        ' The cursor and lock options are passed to Open, but the rows are only read. An error
        ' from Open is not caught here and passes straight to the caller.
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        ' The value is read only when RecordCount reports a positive count. When no row matches,
        ' retval keeps its initial empty string.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' Fields(0) is the single selected column of the current record, which right after
            ' Open is the first matching row, so any further matches are ignored. A NULL column
            ' also yields the empty string, so callers cannot tell it apart from a missing row.
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        ' The result is returned by assigning it to the function name.
        Packed_Param2_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Same lookup as Packed_Param2_2, but on column T29 of the srno 2 row. A stored NULL T29
    ''' prints as the empty string.
    ''' </summary>
    Public Function Packed_Param3_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The raw field Object goes to MasterParameterCode2Name unconverted, and whatever
                ' that returns becomes the printed text.
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param3_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T30 of the srno 2 row and maps it through MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param4_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param4_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T31 of the srno 2 row. Across this file, each ParamN function reads column T(26+N), so
    ''' Param5 reads 26+5 = T31 and Param1 reads T27.
    ''' </summary>
    Public Function Packed_Param5_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param5_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' MRP of the srno 2 row. V56 goes through NumberToWords.FormatAmount with 2 as the second
    ''' argument.
    ''' </summary>
    Public Function Packed_MRP_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' CDbl turns the field Object into a Double before formatting. A stored value that
                ' cannot convert makes CDbl raise InvalidCastException, and nothing here catches
                ' it.
                retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Packed_MRP_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Resolves the V35 code of the srno 2 row to a master1 name in a single query. A NULL V35, or
    ''' a V35 that matches no master1 code, makes the IN subquery return no row, and so the function
    ''' returns the empty string.
    ''' </summary>
    Public Function Packed_Supplier_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        ' If several srno 2 rows match, the subquery yields several codes and only the first
        ' master1 row returned is used. The query has no ORDER BY, so that order is not fixed.
        sSql = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' The name is assigned to the String result as stored, with no formatting.
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_Supplier_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Returns T25 of the srno 2 row as stored, implicitly converted to String. No master lookup or
    ''' number formatting is applied.
    ''' </summary>
    Public Function Packed_LotNo_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' Assigning the field Object to a String relies on implicit conversion, so a
                ' numeric value comes back in its default string form.
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_LotNo_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Returns the TrackId column of the srno 2 row, changed only by conversion to String.
    ''' </summary>
    Public Function Packed_TrackingId_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_TrackingId_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Returns T26 of the srno 2 row as stored. T25 and T26 are the two T columns in this file that
    ''' skip MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_BCN_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_BCN_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Formats V19 of the srno 2 row the same way Packed_MRP_2 formats V56: through
    ''' NumberToWords.FormatAmount with 2 as the second argument.
    ''' </summary>
    Public Function Packed_Amount_2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=2 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' A V19 of 0 is not NULL, so it is formatted rather than left empty. Only a NULL
                ' or a missing row gives the empty string.
                retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Packed_Amount_2 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Opens the srno 3 functions. The mastercode1 of the srno 3 row is resolved to master1.NAME in
    ''' one nested query. For TMPVCHCODE 1045 and ItemSrno 3, the inner query filters on
    ''' vchcode=1045 and srno=3 and v153=3 and trantype=8.
    ''' </summary>
    Public Function Packed_ItemName_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' As with the supplier lookup, a mastercode1 that is NULL or has no master1 match
                ' returns no row, and the item name prints empty.
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_ItemName_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Same nested lookup as Packed_ItemName_3, but returns master1.Alias. If the Alias is NULL,
    ''' the result is the empty string even though the item row exists.
    ''' </summary>
    Public Function Packed_ItemAlias_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_ItemAlias_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Returns master1.PrintName for the srno 3 item. A NULL PrintName gives the empty string, and
    ''' the code does not fall back to NAME.
    ''' </summary>
    Public Function Packed_ItemPrintName_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_ItemPrintName_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads v1 of the srno 3 row as a Double and passes it to KPMainQtyFormat, whose string
    ''' becomes the result.
    ''' </summary>
    Public Function Packed_MainQty_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' A NULL never reaches CDbl because of the IsDBNull check above. A stored 12
                ' reaches KPMainQtyFormat as the Double 12.
                retval = KPMainQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_MainQty_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Resolves the V4 code of the srno 3 row to a master1 NAME. The quantity and its unit come
    ''' from separate functions, each running its own query against Recordset2.
    ''' </summary>
    Public Function Packed_MainUnit_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_MainUnit_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads V5 of the srno 3 row, converts it with CDbl and formats it with KPAltQtyFormat. Each
    ''' quantity column has its own formatter, so changing one format leaves the others alone.
    ''' </summary>
    Public Function Packed_AltQty_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = KPAltQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_AltQty_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Resolves V7 of the srno 3 row to a master1 NAME. A V7 with no master1 match returns the
    ''' empty string.
    ''' </summary>
    Public Function Packed_AltUnit_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_AltUnit_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads V8 of the srno 3 row, converts it with CDbl and formats it with KPSubQtyFormat.
    ''' </summary>
    Public Function Packed_SubQty_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = KPSubQtyFormat(CDbl(DatabaseHandles.Recordset2.Fields(0).Value))
            End If
        End If
        Packed_SubQty_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Resolves V10 of the srno 3 row to a master1 NAME through the same IN subquery pattern as the
    ''' other unit lookups.
    ''' </summary>
    Public Function Packed_SubUnit_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Packed_SubUnit_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T27 of the srno 3 row, 26+1 under the ParamN column rule, and maps it through
    ''' MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param1_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param1_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Identical to Packed_Param2_2 except for srno=3 in the WHERE clause, so both read column T28.
    ''' </summary>
    Public Function Packed_Param2_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param2_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T29 of the srno 3 row through MasterParameterCode2Name, matching Packed_Param3_2 on
    ''' srno 2.
    ''' </summary>
    Public Function Packed_Param3_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param3_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T30 of the srno 3 row through MasterParameterCode2Name.
    ''' </summary>
    Public Function Packed_Param4_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param4_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Reads T31 of the srno 3 row through MasterParameterCode2Name. Missing and NULL values both
    ''' print as empty.
    ''' </summary>
    Public Function Packed_Param5_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                retval = MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields(0).Value)
            End If
        End If
        Packed_Param5_3 = retval
        Exit Function
    End Function
    ''' <summary>
    ''' Formats V56 of the srno 3 row exactly as Packed_MRP_2 does. The srno 2 and srno 3 variants
    ''' differ only in the srno literal, so a format change made to one needs repeating in the other
    ''' to keep the two slots consistent.
    ''' </summary>
    Public Function Packed_MRP_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TMPSRNO As String, retval As String
        Dim sSql As String

        retval = ""
        sSql = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sSql, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        TMPSRNO = ""
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) = False Then
                ' FormatAmount receives the Double and 2, just as the Amount and srno 2 MRP
                ' lookups pass it.
                retval = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
            End If
        End If
        Packed_MRP_3 = retval
        Exit Function
    End Function
End Class
