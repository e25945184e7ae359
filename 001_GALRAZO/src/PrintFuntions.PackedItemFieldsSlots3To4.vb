' Fetches single printable values for the packed-item slots 3 and 4 of a stock transfer document,
' each function reading one column of a tran2 row chosen by voucher code, slot number (srno), item
' serial (v153) and trantype 8. Some functions read the column directly and some pass a code
' column through a subquery into master1 to get a name, alias or print name. All of them share
' DatabaseHandles.CacheRecordset and CacheConnection: each call closes the recordset if it is
' open, reopens it with its own query and copies field 0 of the current row into a string. Because
' the recordset is shared, each call discards the previous result set, so callers must keep the
' returned string rather than the recordset. Numeric columns go through formatting helpers and
' parameter codes through MasterParameterCode2Name, while null or absent values come back as an
' empty string.
Imports System.Math
Imports ADODB
Imports System.Data.OleDb
Imports VB = Microsoft.VisualBasic


Partial Public Class PrintFuntions


#Region "Reading Query and returning rs"
#Region "STOCK TRANSFER CHALLAN"
#Region "Packed Functions_3"
    ''' <summary>
    ''' Resolves the V35 code on the slot-3 row to a master1 name through an IN subquery. If V35 is
    ''' null or matches no master1 code, the outer query is empty and the result is "". If several
    ''' tran2 rows match the filter, the IN list can yield several names, and only the one on the
    ''' first row of the recordset is returned.
    ''' </summary>
    Function Packed_Supplier_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim SupplierName As String = ""
        Dim Q1 As String
        ' The two Long arguments are concatenated as plain digits. For example, TMPVCHCODE 1205
        ' and ItemSrno 2 give "...where vchcode=1205 and srno=3 and v153=2 and trantype=8)". The
        ' slot number and trantype are fixed in the text, so slot 4 needs its own copy of the
        ' function.
        Q1 = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8)"
        ' An ADO Recordset that is already open cannot be opened again, so the close must come
        ' first. The check on State keeps the first call, when nothing is open, from failing on
        ' Close.
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        ' A dynamic cursor with optimistic locking is opened, although the function only reads
        ' field 0 of the first row and never moves or edits the recordset.
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Supplier_3 = ""
        ' The nested single-line If means the DBNull test, and so any access to Fields(0), runs
        ' only when RecordCount reports a positive count. Otherwise SupplierName stays "". The
        ' field value is an Object and is turned into a String by implicit conversion on
        ' assignment.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then SupplierName = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return SupplierName
    End Function
    ''' <summary>
    ''' Returns the T25 column of the matching slot-3 row as it is stored, with no master lookup or
    ''' formatting. Null or no row gives "".
    ''' </summary>
    Function Packed_LotNo_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim LotNo As String = ""
        Dim Q1 As String
        Q1 = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_LotNo_3 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then LotNo = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return LotNo
    End Function
    ''' <summary>
    ''' Reads the TrackId column of the slot-3 row unchanged, using the same close, open and
    ''' first-row read as the other functions.
    ''' </summary>
    Function Packed_TrackingId_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TrackingId As String = ""
        Dim Q1 As String
        Q1 = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_3 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TrackingId = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return TrackingId
    End Function
    ''' <summary>
    ''' Returns the T26 column of the slot-3 row. It follows the same filter as Packed_LotNo_3, so
    ''' the two functions read different columns of the same row.
    ''' </summary>
    Function Packed_BCN_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim BCN As String = ""
        Dim Q1 As String
        Q1 = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_BCN_3 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then BCN = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return BCN
    End Function
    ''' <summary>
    ''' Reads V19 from the slot-3 row and formats it for printing, unlike the text columns above,
    ''' which are returned raw.
    ''' </summary>
    Function Packed_Amount_3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Amount As String = ""
        Dim Q1 As String
        Q1 = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=3 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Amount_3 = ""
        ' Only a null is skipped, so a stored 0 is still passed as 0.0 to
        ' NumberToWords.FormatAmount with a second argument of 2 and prints as whatever that
        ' helper makes of zero, not as a blank. CDbl raises an error if the column holds something
        ' that cannot be read as a number.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
        Return Amount
    End Function
#End Region

#Region "Packed Functions_4"
    ''' <summary>
    ''' Slot-4 functions start here. They repeat the slot-3 pattern with srno=4 in every query and
    ''' add item, unit, quantity, parameter and MRP columns. This one maps the row's mastercode1 to
    ''' the master1 NAME.
    ''' </summary>
    Function Packed_ItemName_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemName As String = ""
        Dim Q1 As String
        Q1 = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemName_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then ItemName = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return ItemName
    End Function
    ''' <summary>
    ''' Uses the same mastercode1 subquery as Packed_ItemName_4 but returns master1's Alias column.
    ''' A null alias gives "" even when the item exists.
    ''' </summary>
    Function Packed_ItemAlias_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemAlias As String = ""
        Dim Q1 As String
        Q1 = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemAlias_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then ItemAlias = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return ItemAlias
    End Function
    ''' <summary>
    ''' Returns master1's PrintName for the slot-4 item. It runs a full round trip of its own
    ''' instead of sharing a query with the name and alias lookups, so each of the three values
    ''' costs a separate query.
    ''' </summary>
    Function Packed_ItemPrintName_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim ItemPrintName As String = ""
        Dim Q1 As String
        Q1 = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_ItemPrintName_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then ItemPrintName = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return ItemPrintName
    End Function
    ''' <summary>
    ''' Reads the main quantity column v1 and hands it, as a Double, to KPMainQtyFormat. The
    ''' returned string is whatever that helper produces. A null column skips the helper and yields
    ''' "".
    ''' </summary>
    Function Packed_MainQty_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim MainQty As String = ""
        Dim Q1 As String
        Q1 = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainQty_4 = ""
        ' CDbl is applied before formatting, so a text value in v1 that cannot be read as a number
        ' raises an error here instead of being returned as text.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then MainQty = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return MainQty
    End Function
    ''' <summary>
    ''' The unit is stored on the row as a code in V4 and resolved to a name through master1. A V4
    ''' with no matching master1 code gives "".
    ''' </summary>
    Function Packed_MainUnit_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim MainUnit As String = ""
        Dim Q1 As String
        Q1 = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MainUnit_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then MainUnit = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return MainUnit
    End Function
    ''' <summary>
    ''' Alternate quantity from V5, formatted through KPAltQtyFormat. It mirrors Packed_MainQty_4
    ''' but uses a different column and helper.
    ''' </summary>
    Function Packed_AltQty_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim AltQty As String = ""
        Dim Q1 As String
        Q1 = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltQty_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then AltQty = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return AltQty
    End Function
    ''' <summary>
    ''' Resolves the V7 code to a master1 name for the alternate unit. The column pairs follow a
    ''' fixed layout: quantity V5 with unit V7, main quantity v1 with unit V4, and sub quantity V8
    ''' with unit V10.
    ''' </summary>
    Function Packed_AltUnit_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim AltUnit As String = ""
        Dim Q1 As String
        Q1 = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_AltUnit_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then AltUnit = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return AltUnit
    End Function
    ''' <summary>
    ''' Sub quantity from V8, converted with CDbl and formatted by KPSubQtyFormat. The null check
    ''' means an empty column prints as "" rather than as a formatted zero.
    ''' </summary>
    Function Packed_SubQty_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim SubQty As String = ""
        Dim Q1 As String
        Q1 = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubQty_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then SubQty = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return SubQty
    End Function
    ''' <summary>
    ''' Looks up the master1 name for the V10 code of the slot-4 row, using the same close, open and
    ''' first-row read sequence.
    ''' </summary>
    Function Packed_SubUnit_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim SubUnit As String = ""
        Dim Q1 As String
        Q1 = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_SubUnit_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then SubUnit = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return SubUnit
    End Function

    ''' <summary>
    ''' The five parameter functions read consecutive text columns, T27 to T31 for Param1 to Param5.
    ''' Each passes the stored code as a string to MasterParameterCode2Name and returns that
    ''' function's result.
    ''' </summary>
    Function Packed_Param1_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Param1 As String = ""
        Dim Q1 As String
        Q1 = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param1_4 = ""
        ' CStr turns the field value into text before the lookup. A null is never passed on
        ' because the DBNull check comes first.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Param1 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return Param1
    End Function
    ''' <summary>
    ''' Param2 reads T28 of the slot-4 row and resolves it through MasterParameterCode2Name, the
    ''' same way as Param1.
    ''' </summary>
    Function Packed_Param2_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Param2 As String = ""
        Dim Q1 As String
        Q1 = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param2_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Param2 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return Param2
    End Function
    ''' <summary>
    ''' Param3 reads T29 and resolves it in the same way as the other parameter functions.
    ''' </summary>
    Function Packed_Param3_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Param3 As String = ""
        Dim Q1 As String
        Q1 = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param3_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Param3 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return Param3
    End Function
    ''' <summary>
    ''' Param4 reads T30. Only the column name differs from the neighbouring parameter functions.
    ''' </summary>
    Function Packed_Param4_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Param4 As String = ""
        Dim Q1 As String
        Q1 = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param4_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Param4 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return Param4
    End Function
    ''' <summary>
    ''' Param5 reads T31, the last of the consecutive parameter columns.
    ''' </summary>
    Function Packed_Param5_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Param5 As String = ""
        Dim Q1 As String
        Q1 = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Param5_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Param5 = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
        Return Param5
    End Function

    ''' <summary>
    ''' Reads V56, converts it with CDbl and formats it with FormatAmount and a second argument of
    ''' 2, the same call used for the amount columns.
    ''' </summary>
    Function Packed_MRP_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim MRP As String = ""
        Dim Q1 As String
        Q1 = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_MRP_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then MRP = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
        Return MRP
    End Function
    ''' <summary>
    ''' Slot-4 counterpart of Packed_Supplier_3. It resolves V35 through master1 with srno=4, so the
    ''' two functions differ only in that literal.
    ''' </summary>
    Function Packed_Supplier_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim SupplierName As String = ""
        Dim Q1 As String
        Q1 = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8)"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Supplier_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then SupplierName = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return SupplierName
    End Function
    ''' <summary>
    ''' Returns T25 of the slot-4 row unchanged, matching Packed_LotNo_3 except for the slot number.
    ''' </summary>
    Function Packed_LotNo_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim LotNo As String = ""
        Dim Q1 As String
        Q1 = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_LotNo_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then LotNo = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return LotNo
    End Function
    ''' <summary>
    ''' Returns the slot-4 TrackId. An item with no slot-4 row for this voucher and serial gives "",
    ''' not an error.
    ''' </summary>
    Function Packed_TrackingId_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim TrackingId As String = ""
        Dim Q1 As String
        Q1 = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_TrackingId_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then TrackingId = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return TrackingId
    End Function
    ''' <summary>
    ''' Returns the T26 column for slot 4, the same column Packed_BCN_3 reads for slot 3.
    ''' </summary>
    Function Packed_BCN_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim BCN As String = ""
        Dim Q1 As String
        Q1 = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_BCN_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then BCN = DatabaseHandles.CacheRecordset.Fields(0).Value
        Return BCN
    End Function
    ''' <summary>
    ''' Reads V19 for slot 4 and formats it like Packed_Amount_3. Like every function here, it
    ''' leaves CacheRecordset open on its own query, and the next call in either slot closes it
    ''' first.
    ''' </summary>
    Function Packed_Amount_4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim Amount As String = ""
        Dim Q1 As String
        Q1 = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=4 and v153=" & ItemSrno & " and trantype=8"
        If DatabaseHandles.CacheRecordset.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Q1, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Packed_Amount_4 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then If IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) = False Then Amount = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
        Return Amount
    End Function
#End Region
#End Region
#End Region


End Class
