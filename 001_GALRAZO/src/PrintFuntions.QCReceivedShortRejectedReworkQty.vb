' Fetches single fields of one quality-check line from VchQCItems, chosen by voucher code and
' serial number, and returns them as strings for printing. Each function builds a one-column
' query, closes the shared DatabaseHandles.CacheRecordset if it is open, reopens it on
' DatabaseHandles.CacheConnection and reads the first column. Numeric columns come in triples that
' pass through KPMainQtyFormat, KPAltQtyFormat or KPSubQtyFormat. Text columns come back
' unchanged. A missing row or a database null gives an empty string, and every call replaces
' whatever the shared recordset held before.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SqlClient
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns column V1 of the matching line, formatted by KPMainQtyFormat. V1, V2 and V3 form the
    ''' first triple, read by this function and the next two.
    ''' </summary>
    Function QC_Rec_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        ' Starts empty, so a missing row or a null column falls through to an empty result without
        ' a separate branch.
        Dim strItemCode As String = ""
        Dim mSql As String

        ' The numbers are joined in as decimal text. For voucher 105 and serial 3 the query is
        ' select V1 from VchQCItems where Vchcode=105 and SrNo=3. The trailing empty string adds
        ' nothing.
        mSql = "select V1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        ' State 1 is the ADO open state. Calling Open on an already open Recordset raises an
        ' error, so the query left by any earlier call on the shared cache recordset is closed
        ' first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        ' The shared connection must already be usable here. If several rows share the same
        ' Vchcode and SrNo, Fields(0) reads the one the recordset is positioned on after Open,
        ' which is the first.
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        ' The function name is set here, but the value actually returned is the one assigned at
        ' the end.
        QC_Rec_Main_Qty = ""
        ' When no line matches the voucher and serial, the count is zero and the empty string from
        ' the declaration is kept.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' A null in V1 is never handed to the formatter. It leaves the result empty instead.
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' Option Strict Off lets the Object field value go to KPMainQtyFormat with no
                ' explicit conversion.
                strItemCode = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        ' This assignment is the function's result: either the formatted value or the empty
        ' string.
        QC_Rec_Main_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Same lookup as QC_Rec_Main_Qty, but reads V2 and formats it with KPAltQtyFormat. The middle
    ''' column of every triple in this file goes through the alt formatter.
    ''' </summary>
    Function QC_Rec_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        ' For voucher 42 and serial 1 the text becomes select V2 from VchQCItems where Vchcode=42
        ' and SrNo=1.
        mSql = "select V2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        ' Reopening here discards the V1 result of a preceding QC_Rec_Main_Qty call, so a caller
        ' must copy each value out before asking for the next one.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Rec_Alt_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Rec_Alt_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V3, the last column of the first triple, through KPSubQtyFormat. Printing all three
    ''' values of a triple costs three separate queries and three reopenings of the cache recordset.
    ''' </summary>
    Function QC_Rec_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V3 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Rec_Sub_Qty = ""
        ' A zero count and a null field lead to the same empty string, so the caller cannot tell a
        ' missing line from an empty column.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Rec_Sub_Qty = strItemCode
    End Function

    ''' <summary>
    ''' Starts the second triple at V11 with the main formatter. For a triple that starts at column
    ''' N, main reads N, alt reads N+1 and sub reads N+2.
    ''' </summary>
    Function QC_Short_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        ' Only the column name differs from the first triple's main query. The key is still the
        ' voucher code and serial pair.
        mSql = "select V11 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Short_Main_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Short_Main_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V12, the middle of the triple that starts at V11, through KPAltQtyFormat.
    ''' </summary>
    Function QC_Short_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V12 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Short_Alt_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Short_Alt_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V13, which closes the triple that starts at V11, through KPSubQtyFormat.
    ''' </summary>
    Function QC_Short_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V13 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Short_Sub_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Short_Sub_Qty = strItemCode
    End Function

    ''' <summary>
    ''' Third triple, starting at V14. By the N, N+1, N+2 pattern, main is V14, alt is V15 and sub
    ''' is V16.
    ''' </summary>
    Function QC_Rejected_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        ' With voucher 7 and serial 2 this yields select V14 from VchQCItems where Vchcode=7 and
        ' SrNo=2.
        mSql = "select V14 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Rejected_Main_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Rejected_Main_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V15 through KPAltQtyFormat, with the same empty-string result for a missing row or a
    ''' null.
    ''' </summary>
    Function QC_Rejected_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V15 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Rejected_Alt_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Rejected_Alt_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V16 through KPSubQtyFormat, the last of the triple that starts at V14.
    ''' </summary>
    Function QC_Rejected_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V16 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Rejected_Sub_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Rejected_Sub_Qty = strItemCode
    End Function

    ''' <summary>
    ''' Fourth triple, starting at V17. This main value reads V17 through KPMainQtyFormat.
    ''' </summary>
    Function QC_Accepted_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V17 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Accepted_Main_Qty = ""
        ' The check is on the row count of the freshly opened query only. Nothing from an earlier
        ' call counts here, because the recordset was closed and reopened above.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Accepted_Main_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V18 through KPAltQtyFormat, the middle of the triple that starts at V17.
    ''' </summary>
    Function QC_Accepted_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V18 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Accepted_Alt_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Accepted_Alt_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V19 through KPSubQtyFormat, the last of the triple that starts at V17.
    ''' </summary>
    Function QC_Accepted_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V19 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Accepted_Sub_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_Accepted_Sub_Qty = strItemCode
    End Function

    ''' <summary>
    ''' Fifth and last numeric triple, starting at V20. This main value reads V20 through
    ''' KPMainQtyFormat.
    ''' </summary>
    Function QC_ReWork_Main_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V20 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_ReWork_Main_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPMainQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_ReWork_Main_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V21 through KPAltQtyFormat, following the same pattern as the other middle columns.
    ''' </summary>
    Function QC_ReWork_Alt_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V21 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_ReWork_Alt_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPAltQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_ReWork_Alt_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Reads V22 through KPSubQtyFormat. No numeric column above V22 is read in this file.
    ''' </summary>
    Function QC_ReWork_Sub_Qty(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select V22 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_ReWork_Sub_Qty = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = KPSubQtyFormat(DatabaseHandles.CacheRecordset.Fields(0).Value)
            End If
        End If
        QC_ReWork_Sub_Qty = strItemCode
    End Function
    ''' <summary>
    ''' Returns Narration1 as stored, with no formatter. This is the first of the two-column text
    ''' pairs that end the file.
    ''' </summary>
    Function QC_Narration_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select Narration1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Narration_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The field value is assigned straight to the String variable. Under Option Strict
                ' Off a non-text column would be converted by the usual implicit VB rules instead
                ' of being rejected at compile time.
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Narration_1 = strItemCode
    End Function
    ''' <summary>
    ''' Returns Narration2, the second column of the narration pair, unformatted.
    ''' </summary>
    Function QC_Narration_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        ' Same key as the numeric readers, so narration and quantities for a line are read with
        ' the same voucher and serial pair.
        mSql = "select Narration2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Narration_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Narration_2 = strItemCode
    End Function

    ''' <summary>
    ''' Returns DesShort1 as stored. Like every text reader here, a null becomes an empty string,
    ''' never Nothing.
    ''' </summary>
    Function QC_Short_Desc_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesShort1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Short_Desc_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Short_Desc_1 = strItemCode
    End Function
    ''' <summary>
    ''' Returns DesShort2, the second column of the DesShort pair.
    ''' </summary>
    Function QC_Short_Desc_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesShort2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Short_Desc_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Short_Desc_2 = strItemCode
    End Function

    ''' <summary>
    ''' Returns DesReject1 unformatted. Each text pair is numbered 1 and 2 in its column names.
    ''' </summary>
    Function QC_Reject_Desc_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesReject1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Reject_Desc_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Reject_Desc_1 = strItemCode
    End Function
    ''' <summary>
    ''' Returns DesReject2, completing the DesReject pair.
    ''' </summary>
    Function QC_Reject_Desc_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesReject2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Reject_Desc_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Reject_Desc_2 = strItemCode
    End Function

    ''' <summary>
    ''' Returns DesRework1 as stored.
    ''' </summary>
    Function QC_ReWork_Desc_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesRework1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_ReWork_Desc_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_ReWork_Desc_1 = strItemCode
    End Function
    ''' <summary>
    ''' Returns DesRework2, the second column of the DesRework pair.
    ''' </summary>
    Function QC_ReWork_Desc_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesRework2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        ' As with every reader above, this closes the shared recordset left open by the previous
        ' call before running its own query.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_ReWork_Desc_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_ReWork_Desc_2 = strItemCode
    End Function

    ''' <summary>
    ''' Returns DesAccMat1 unformatted.
    ''' </summary>
    Function QC_Accepted_Desc_1(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesAccMat1 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Accepted_Desc_1 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Accepted_Desc_1 = strItemCode
    End Function
    ''' <summary>
    ''' Returns DesAccMat2, the last text column read. Its recordset stays open after return until
    ''' the next call in this file closes it.
    ''' </summary>
    Function QC_Accepted_Desc_2(ByVal TMPVCHCODE As Long, ByVal TMPSrNo As Long) As String
        Dim strItemCode As String = ""
        Dim mSql As String

        mSql = "select DesAccMat2 from VchQCItems where Vchcode=" & TMPVCHCODE & " and SrNo=" & TMPSrNo & ""
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        QC_Accepted_Desc_2 = ""
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.CacheRecordset.Fields(0).Value) Then
                ' The conversion to String happens on this assignment, so a text column holding an
                ' empty value returns an empty string, the same as a null.
                strItemCode = DatabaseHandles.CacheRecordset.Fields(0).Value
            End If
        End If
        QC_Accepted_Desc_2 = strItemCode
    End Function

End Class
