' Fetches single fields of packed item rows (tran2 rows with trantype 8) for printing, and each
' method returns one value as text. Every method filters on voucher code, a serial number and the
' V153 column matched against ItemSrno. It then returns the column as stored, formats it as a
' quantity or amount, or uses it as a code to read NAME, PrintName or Alias from MASTER1. All
' methods share DatabaseHandles.CacheRecordset and CacheConnection, closing the recordset if it is
' open and reopening it with their own query, so calls must run one at a time and each call
' discards the previous result. A missing row or a NULL value yields an empty string, and the _1
' methods fix the serial number at 1 instead of taking an optional one that defaults to 0.
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the PrintName of the MASTER1 record whose code sits in mastercode1 of the matching
    ''' packed row. When SrNo is left out it defaults to 0, so only rows stored with srno 0 match
    ''' unless the caller passes another value.
    ''' </summary>
    Public Function Packed_ItemPrintName(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        ' Starts empty so every path that finds no row, or finds NULL, returns "" rather than
        ' Nothing.
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' The three numbers are joined straight into the SQL text. For example, TMPVCHCODE 1001
        ' and ItemSrno 3 with no SrNo give "... where vchcode=1001 and srno=0 and v153=3 and
        ' trantype=8". The inner select supplies the codes, and the outer one reads PrintName from
        ' MASTER1 for them.
        Sqlt = "SELECT PrintName FROM MASTER1 WHERE CODE IN ( select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"

        ' State 1 is the ADO open state. Opening a recordset that is still open raises an error,
        ' so whatever an earlier call left in the shared recordset is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The recordset stays open after the method returns and is only closed by the next call
        ' that reuses it.
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        ' Only the current record right after Open is read. If the subquery matches several master
        ' codes, only that first returned row is used, and the query sets no order.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' CStr on a DBNull value throws, so NULL columns are skipped and the empty default is
            ' returned.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads V1 of the matching packed row and formats it with KPMainQtyFormat. The query and the
    ''' empty-result rules are the same as in Packed_ItemPrintName.
    ''' </summary>
    Public Function Packed_MainQty(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' The value comes from tran2 itself, with no MASTER1 lookup, so there is one row per
        ' matching packed line.
        Sqlt = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' CDbl turns the stored value into a Double before formatting. A value that cannot
                ' convert would throw here rather than return "".
                RetStr = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the NAME of the MASTER1 record whose code is held in V4 of the matching packed row,
    ''' the same code-to-name pattern used for the item name.
    ''' </summary>
    Public Function Packed_MainUnit(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' V4 is used only as a key into MASTER1. If no master record has that code, no row comes
        ' back and the result is "".
        Sqlt = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads V5 of the matching packed row and formats it with KPAltQtyFormat, following the same
    ''' pattern as Packed_MainQty.
    ''' </summary>
    Public Function Packed_AltQty(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select V5 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Numeric conversion happens before the call, so KPAltQtyFormat always receives a
                ' Double.
                RetStr = KPAltQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the MASTER1 NAME for the code stored in V7. This pairs with Packed_AltQty as
    ''' Packed_MainUnit pairs with Packed_MainQty.
    ''' </summary>
    Public Function Packed_AltUnit(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V7 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads V8 of the matching packed row and formats it with KPSubQtyFormat.
    ''' </summary>
    Public Function Packed_SubQty(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select V8 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = KPSubQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the MASTER1 NAME for the code stored in V10. This pairs with Packed_SubQty.
    ''' </summary>
    Public Function Packed_SubUnit(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V10 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads T27 as text and hands it to MasterParameterCode2Name, returning whatever that call
    ''' produces. Packed_Param2 through Packed_Param5 repeat this with T28 to T31.
    ''' </summary>
    Public Function Packed_Param1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T27 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The conversion to a name happens only for non-NULL values, so
                ' MasterParameterCode2Name never receives DBNull.
                RetStr = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Same as Packed_Param1 but reads T28.
    ''' </summary>
    Public Function Packed_Param2(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T28 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Same as Packed_Param1 but reads T29.
    ''' </summary>
    Public Function Packed_Param3(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T29 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Same as Packed_Param1 but reads T30.
    ''' </summary>
    Public Function Packed_Param4(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T30 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Same as Packed_Param1 but reads T31.
    ''' </summary>
    Public Function Packed_Param5(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T31 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = MasterParameterCode2Name(CStr(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' MRP from V56. It goes through NumberToWords.FormatAmount with 2 as the second argument,
    ''' the same call Packed_Amount uses, so both print in one style.
    ''' </summary>
    Public Function Packed_MRP(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select V56 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        ' No row or a NULL V56 leaves the result empty, so the FormatAmount call is reached only
        ' with a real value.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the NAME of the MASTER1 record whose code is in V35 of the matching packed row. The
    ''' SQL uses lower-case table names, but the lookup is the same as in the unit methods.
    ''' </summary>
    Public Function Packed_Supplier(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' As with the other MASTER1 lookups, a V35 code with no master record gives an empty
        ' string, not an error.
        Sqlt = "select name from master1 where code in (select V35 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If

        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns T25 of the matching packed row as stored, with no formatting or lookup.
    ''' </summary>
    Public Function Packed_LotNo(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T25 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the TrackId column of the matching packed row as plain text.
    ''' </summary>
    Public Function Packed_TrackingId(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' Unlike its neighbours, this column is addressed by name rather than by a numbered V or T
        ' field.
        Sqlt = "select TrackId from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns T26 of the matching packed row as stored text.
    ''' </summary>
    Public Function Packed_BCN(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select T26 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads V19 and formats it through NumberToWords.FormatAmount with 2 as the second argument,
    ''' the same call Packed_MRP makes on V56.
    ''' </summary>
    Public Function Packed_Amount(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long, Optional ByVal SrNo As Long = 0) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select V19 from tran2 where vchcode=" & TMPVCHCODE & " and srno=" & SrNo & " and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The CDbl conversion runs before formatting, so a non-numeric stored value would
                ' throw instead of yielding "".
                RetStr = NumberToWords.FormatAmount(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value), 2)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the MASTER1 NAME of the item in mastercode1, with srno fixed at 1 and no SrNo
    ''' parameter. Calling it with TMPVCHCODE 1001 and ItemSrno 3 matches only the row with vchcode
    ''' 1001, srno 1 and v153 3.
    ''' </summary>
    Public Function Packed_ItemName_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' The literal srno=1 replaces the optional argument used by the methods above, so rows
        ' with any other serial number are never read here.
        Sqlt = "SELECT NAME FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Same lookup as Packed_ItemName_1, but returns the Alias column of MASTER1.
    ''' </summary>
    Public Function Packed_ItemAlias_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        ' A NULL Alias returns "" rather than falling back to the name.
        Sqlt = "SELECT Alias FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the same value as Packed_ItemPrintName called with SrNo 1, because the query text
    ''' differs only in the literal serial number.
    ''' </summary>
    Public Function Packed_ItemPrintName_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "SELECT PrintName FROM MASTER1 WHERE CODE IN (select mastercode1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Reads V1 for srno 1 and formats it with KPMainQtyFormat. It matches Packed_MainQty with SrNo
    ''' set to 1.
    ''' </summary>
    Public Function Packed_MainQty_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "select v1 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = KPMainQtyFormat(CDbl(DatabaseHandles.CacheRecordset.Fields(0).Value))
            End If
        End If

        Return RetStr
    End Function

    ''' <summary>
    ''' Returns the MASTER1 NAME for the code in V4 with srno fixed at 1. It matches Packed_MainUnit
    ''' called with SrNo 1.
    ''' </summary>
    Public Function Packed_MainUnit_1(ByVal TMPVCHCODE As Long, ByVal ItemSrno As Long) As String
        Dim RetStr As String = ""

        Dim Sqlt As String
        Dim tempserial As String

        Sqlt = "SELECT NAME FROM MASTER1 WHERE CODE IN (select V4 from tran2 where vchcode=" & TMPVCHCODE & " and srno=1 and v153=" & ItemSrno & " and trantype=8)"

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(Sqlt, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        tempserial = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' As in every method here, only a positive RecordCount and a non-NULL first field lead
            ' to a value, and any other case returns "".
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                RetStr = CStr(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If

        Return RetStr
    End Function


End Class
