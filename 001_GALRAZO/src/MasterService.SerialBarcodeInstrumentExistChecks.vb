' Answers three lookups on the cache connection: whether a serial number is already recorded for
' an item, whether a serial still holds stock as of a date, and whether a payment instrument
' number is used on another voucher. Each function opens its own client-side recordset, builds its
' SQL with single quotes in text arguments doubled, and keeps no state between calls. On a runtime
' error the two serial checks return without raising, keeping whatever result was set before the
' error.
Partial Public Class MasterService
    Public Function SerialNumberIsExist(ByVal ItemMasterCode As Long, ByVal SerialNo As String) As Boolean
        On Error GoTo ErrHand
        '-----------------------------------------------------------------------------------------------------
        '   Purpose : To Check and return true if IMEI No is Already in use for given SerialNo
        '-----------------------------------------------------------------------------------------------------
10:     SerialNumberIsExist = False


        Dim SqlStr As String, cn As New ADODB.Recordset
        cn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

15:     SqlStr = "select count(serialno) as m from itemserialnumer where itemcode=" & ItemMasterCode & " and serialno='" & Replace(SerialNo, "'", "''") & "' "

        If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
20:     cn.Open(SqlStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
25:     If cn.RecordCount > 0 Then
30:         If Not IsDBNull(cn.Fields("m").Value) Then
                ' A COUNT query returns one row even when nothing matches, so this value decides
                ' the result, not RecordCount.
                If cn.Fields("m").Value > 0 Then
                    SerialNumberIsExist = True
                Else
35:
                    SerialNumberIsExist = False
                End If
            End If
        Else
45:
            SerialNumberIsExist = False

        End If
        cn.Close()
        Exit Function
ErrHand:

    End Function
    ''' <summary>
    ''' The subquery m sums mainqty over every row with this serial, for any item and any date,
    ''' while the outer rows must belong to this item, be dated on or before RepDate and have
    ''' positive mainqty. Example: an inward row of 1 and an outward row of -1 keep the inward row
    ''' but give m = 0, so the result is False.
    ''' </summary>
    Public Function GetBarcodeSerialNumberIfExist(ByVal ItemMasterCode As Long, ByVal SerialNo As String, ByVal RepDate As Date, Optional ByVal RefCodeList As String = "") As Boolean
        On Error GoTo ErrHand
        '-----------------------------------------------------------------------------------------------------
        '   Purpose : To Check and return true if IMEI No is Already in use for given SerialNo
        '-----------------------------------------------------------------------------------------------------
        GetBarcodeSerialNumberIfExist = False


        Dim SqlStr As String, cn As New ADODB.Recordset
        cn.CursorLocation = ADODB.CursorLocationEnum.adUseClient

15:     SqlStr = "select serialno,(select sum(mainqty) from itemserialnumer as i where i.serialno=itemserialnumer.serialno) as m  from itemserialnumer where itemcode=" & ItemMasterCode & " and serialno='" & Replace(SerialNo, "'", "''") & "' and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False)
        ' RefCodeList goes into NOT IN unchanged, so the caller must pass it already formatted as
        ' a SQL list of serial values.
        If Len(RefCodeList) > 0 Then SqlStr = SqlStr & " and SerialNo not in (" & RefCodeList & ")"
        SqlStr = SqlStr & " and  mainqty>0"

        If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
20:     cn.Open(SqlStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
25:     If cn.RecordCount > 0 Then
30:         If Not IsDBNull(cn.Fields("m").Value) Then
                If cn.Fields("m").Value > 0 Then
                    GetBarcodeSerialNumberIfExist = True
                Else
35:
                    GetBarcodeSerialNumberIfExist = False
                End If
            End If
        Else
45:
            GetBarcodeSerialNumberIfExist = False

        End If
        cn.Close()
        Exit Function
ErrHand:

    End Function

    Public Function IsInstrumentExist(ByVal P_InstType As Integer, ByVal P_InstNo As String, ByRef P_VchNo As String, ByRef P_vDate As String, ByVal P_VchCode As Long) As Boolean
        Dim SqlStr As String, cn As ADODB.Recordset
        ' An empty P_InstNo never matches, because T2 = '' and Len(T2) > 0 cannot both hold, so
        ' the result is False.
        SqlStr = "Select Dated,VchNo from Tran2 Where    V6=" & P_InstType & "   and T2='" & Replace(P_InstNo, "'", "''") & "' and VchCode<>" & P_VchCode & "  and Len(T2)>0"
        cn = New ADODB.Recordset
        cn.CursorLocation = ADODB.CursorLocationEnum.adUseClient
        If cn.State = ADODB.ObjectStateEnum.adStateOpen Then cn.Close()
        cn.Open(SqlStr, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        ' Only the first matching row fills P_vDate and P_VchNo. When nothing matches, both keep
        ' their incoming values.
        If cn.RecordCount > 0 Then
            IsInstrumentExist = True
            P_vDate = cn.Fields(0).Value
            P_VchNo = cn.Fields(1).Value
        Else
            IsInstrumentExist = False
        End If
    End Function


End Class
