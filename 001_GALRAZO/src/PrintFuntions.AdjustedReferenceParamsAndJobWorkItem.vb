' Builds printable strings from voucher-item reference rows in vchitemref, working through the
' shared DatabaseHandles.Recordset2 on Connection2. Each function closes Recordset2 if it is open
' and then reopens it with SQL built by concatenating the numeric codes, so any recordset a caller
' had open there is lost after a call. Some functions follow the refcode link to another reference
' row and return its voucher number or date. Others read the first method=2, V6=2 row of a voucher
' item and turn a parameter code into a name through MasterParameterCode2Name, or format its
' quantity. The two job-work functions first collect the linked voucher/item pairs, then query
' each pair and join the results into one {TEXT,...} token, with "<NewRow>" after each row.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Public Class PrintFuntions

    ''' <summary>
    ''' Returns the vchno (the second selected column) of one vchitemref row whose refcode matches a
    ''' method=1 row for this voucher and item serial. The query has TOP 1 but no ORDER BY, so when
    ''' several rows match, the database decides which one comes first.
    ''' </summary>
    Public Function Adj_Reference_No(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String

        Dim SqlStr As String
        Dim strRefno As String

        ' Stays empty when no row matches or when vchno is NULL.
        Adj_Reference_No = ""

        SqlStr = "select top 1   refno , vchno  from vchitemref where refcode in( select refcode from vchitemref where vchcode= " & TMPVCHCODE & " and method=1  and itemsrno = " & TMPItmSRNO & "  ) "

        ' Open on an ADO recordset that is already open raises an error, so the shared Recordset2
        ' is closed before every reuse.
        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        strRefno = ""

        ' The function assigns a value only when the count is positive and the column is not NULL;
        ' otherwise the empty default set above is kept.
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                Adj_Reference_No = DatabaseHandles.Recordset2.Fields(1).Value
            End If

        End If

    End Function

    ''' <summary>
    ''' Same lookup as Adj_Reference_No, except that the subquery filters only on vchcode, with no
    ''' item serial or method condition. Any refcode used anywhere on the voucher can therefore
    ''' match. The vchno found is trimmed before it is returned.
    ''' </summary>
    Public Function Ref_No_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String

        Dim SqlStr As String
        Dim strRefno As String

        Ref_No_Adjust = ""

        SqlStr = "select top 1   refno , vchno  from vchitemref where refcode in( select refcode from vchitemref where vchcode= " & TMPVCHCODE & "   ) "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        strRefno = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                Ref_No_Adjust = Trim(DatabaseHandles.Recordset2.Fields(1).Value)
            End If

        End If

    End Function

    ''' <summary>
    ''' Follows the same vchcode-only refcode link as Ref_No_Adjust, but returns the dated column of
    ''' the first matching row.
    ''' </summary>
    Public Function Ref_Date_Adjust(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String

        Dim SqlStr As String
        Dim strRefno As String
        Ref_Date_Adjust = ""

        SqlStr = "select top 1  refno , dated  from vchitemref where refcode in( select refcode from vchitemref where vchcode= " & TMPVCHCODE & "   ) "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        strRefno = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                ' The date is formatted with a two-digit day, a two-digit month and a four-digit
                ' year, separated by hyphens.
                Ref_Date_Adjust = Format((DatabaseHandles.Recordset2.Fields(1).Value), "dd-MM-yyyy")
            End If

        End If

    End Function

    ''' <summary>
    ''' Reads para1 from the first row, ordered by srno, that has method=2 and V6=2 for this voucher
    ''' item, and returns the name that MasterParameterCode2Name gives for that code.
    ''' </summary>
    Public Function Reference_Param1(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim SqlStr As String
        Dim strRefno As String

        strRefno = ""

        SqlStr = "select top 1  para1 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_Param1 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                strRefno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        ' The mapping call runs even when no row or only a NULL was found; in that case it
        ' receives an empty string.
        Reference_Param1 = MasterParameterCode2Name(strRefno)

    End Function

    ''' <summary>
    ''' Same as Reference_Param1, but for the para2 column.
    ''' </summary>
    Public Function Reference_Param2(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim SqlStr As String
        Dim strRefno As String

        strRefno = ""

        SqlStr = "select top 1  para2 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_Param2 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                strRefno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Reference_Param2 = MasterParameterCode2Name(strRefno)

    End Function

    ''' <summary>
    ''' Same as Reference_Param1, but for the para3 column.
    ''' </summary>
    Public Function Reference_Param3(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim SqlStr As String
        Dim strRefno As String

        strRefno = ""


        SqlStr = "select top 1  para3 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_Param3 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                strRefno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Reference_Param3 = MasterParameterCode2Name(strRefno)

    End Function
    ''' <summary>
    ''' Same as Reference_Param1, but for the para4 column.
    ''' </summary>
    Public Function Reference_Param4(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim SqlStr As String
        Dim strRefno As String

        strRefno = ""


        SqlStr = "select  top 1  para4 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_Param4 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                strRefno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If
        Reference_Param4 = MasterParameterCode2Name(strRefno)
    End Function


    ''' <summary>
    ''' Same as Reference_Param1, but for the para5 column.
    ''' </summary>
    Public Function Reference_Param5(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String
        Dim SqlStr As String
        Dim strRefno As String
        strRefno = ""

        SqlStr = "select top 1  para5 from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_Param5 = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                strRefno = DatabaseHandles.Recordset2.Fields(0).Value
            End If
        End If

        Reference_Param5 = MasterParameterCode2Name(strRefno)
    End Function

    ''' <summary>
    ''' Returns the MainQty of the first method=2, V6=2 row for the voucher item, formatted to two
    ''' decimals by NumberToWords.FormatAmount with any minus sign removed.
    ''' </summary>
    Public Function Reference_MainQty(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long, Optional ByVal Srno As Long = 1) As String

        Dim SqlStr As String
        Dim strRefno As String

        strRefno = ""

        SqlStr = "select top 1  MainQty from vchitemref where vchcode=" & TMPVCHCODE & "  and itemsrno=" & TMPItmSRNO & "   and method=2 and V6=2 order by srno"

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        Reference_MainQty = ""

        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                ' The value is formatted once as stored; a negative value is then formatted again
                ' after being multiplied by -1. For example, -12.5 ends up as FormatAmount(12.5,
                ' 2).
                Reference_MainQty = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value), 2)
                If DatabaseHandles.Recordset2.Fields(0).Value < 0 Then
                    Reference_MainQty = NumberToWords.FormatAmount(CDbl(DatabaseHandles.Recordset2.Fields(0).Value * -1), 2)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Lists the item names of every method=1 reference row that shares a refcode with this voucher
    ''' item. Each name is taken from tran2 (trantype=1) and master1, and the result is packed as
    ''' one TEXT token with one "&lt;NewRow&gt;" per tran2 row.
    ''' </summary>
    Public Function Job_Work_Item(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim SqlStr As String
        Dim vchcode(), itmsrno() As String
        Dim i, CurInx As Integer
        Dim strRefno As String

        SqlStr = "select vchcode,itemsrno from vchitemref as vi where  vi.refcode in " & _
                    " (select refcode from vchitemref where  vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPItmSRNO & ") and vi.method=1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The pairs are copied into arrays because the per-pair queries below reopen Recordset2
        ' and would discard this result set. ReDim to 1000 gives 1001 slots (indices 0 to 1000); a
        ' 1002nd linked row would index past the end and raise an error.
        ReDim vchcode(1000), itmsrno(1000)

        CurInx = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                ' A row with a NULL vchcode leaves its slot as Nothing, but CurInx still advances
                ' past it.
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    vchcode(CurInx) = DatabaseHandles.Recordset2.Fields(0).Value
                    itmsrno(CurInx) = DatabaseHandles.Recordset2.Fields(1).Value
                End If
                CurInx = CurInx + 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If

        strRefno = ""
        ' The loop walks every slot up to UBound, not only the CurInx slots that were filled; the
        ' check below skips the unused ones.
        For i = 0 To UBound(vchcode)

            ' For strings, Nothing compares equal to "", so both empty slots and empty vchcode
            ' values are skipped here.
            If vchcode(i) <> Nothing Then
                ' The item name comes from a correlated subquery on master1 using
                ' tran2.mastercode1. Only column 1, the name, is used below.
                SqlStr = "select mastercode1,(select name from master1 where code=tran2.mastercode1) as iname from tran2 where vchcode=" & vchcode(i) & " and srno=" & itmsrno(i) & " and trantype=1"

                If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    While Not DatabaseHandles.Recordset2.EOF
                        ' A NULL name still adds a "<NewRow>" marker, so the output keeps one line
                        ' per tran2 row. For example, names A, NULL and B give
                        ' "A<NewRow><NewRow>B<NewRow>".
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                            strRefno = strRefno & DatabaseHandles.Recordset2.Fields(1).Value & "<NewRow>"
                        End If
                        If IsDBNull(DatabaseHandles.Recordset2.Fields(1).Value) Then
                            strRefno = strRefno & "<NewRow>"
                        End If
                        DatabaseHandles.Recordset2.MoveNext()
                    End While
                End If
            End If

        Next
        ' Even NULL-only rows leave "<NewRow>" text, so the token is built whenever at least one
        ' tran2 row was found. If no row was found, the function is never assigned and returns
        ' Nothing.
        If Len(Trim(strRefno)) > 0 Then
            ' CharSize and CharAlign are appended as the last two fields of the token; strRefno
            ' goes in unchanged.
            Job_Work_Item = "{TEXT," & (strRefno) & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function

    ''' <summary>
    ''' Uses the same refcode linkage as Job_Work_Item, but reads itemparameterdetails for each
    ''' linked pair. Each row becomes the item name followed by ";"-separated parameter names, lot
    ''' number and barcode, as the inventory settings enable them, and ends with "&lt;NewRow&gt;".
    ''' </summary>
    Public Function Job_Work_Item_With_Param(ByVal TMPVCHCODE As Long, ByVal TMPItmSRNO As Long) As String
        Dim SqlStr As String
        Dim vchcode(), itmsrno() As String
        Dim i, CurInx As Integer
        Dim strRefno As String
        Dim NumberofParameter As Integer
        Dim blnLotNumber, blnBarcode, blnTrackingNo As Boolean

        SqlStr = "select vchcode,itemsrno from vchitemref as vi where  vi.refcode in " & _
                    " (select refcode from vchitemref where  vchcode=" & TMPVCHCODE & " and itemsrno=" & TMPItmSRNO & ") and vi.method=1 "

        If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' The pairs are copied out before Recordset2 is reused, with the same 1001-slot limit as
        ' in Job_Work_Item.
        ReDim vchcode(1000), itmsrno(1000)

        CurInx = 0
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            While Not DatabaseHandles.Recordset2.EOF
                If Not IsDBNull(DatabaseHandles.Recordset2.Fields(0).Value) Then
                    vchcode(CurInx) = DatabaseHandles.Recordset2.Fields(0).Value
                    itmsrno(CurInx) = DatabaseHandles.Recordset2.Fields(1).Value
                End If
                CurInx = CurInx + 1
                DatabaseHandles.Recordset2.MoveNext()
            End While
        End If
        ' The inventory settings are read once, before the loop, so every row is formatted with
        ' the same options.
        NumberofParameter = AppGlobals.InventorySettings.udtInvParameterDet.NumberofParameter
        blnLotNumber = AppGlobals.InventorySettings.udtInvParameterDet.MaintainLotNumber
        blnBarcode = AppGlobals.InventorySettings.udtInvParameterDet.MaintainBarcode
        blnTrackingNo = AppGlobals.InventorySettings.udtInvParameterDet.MaintainTrackingNo
        strRefno = ""
        For i = 0 To UBound(vchcode)

            If vchcode(i) <> Nothing Then
                ' The item name is resolved inside the query from master1, keyed by
                ' itemparameterdetails.itemcode.
                SqlStr = " select itemcode,(select name from master1 where code=itemparameterdetails.itemcode) as iname"
                SqlStr = SqlStr & ",para1,para2,para3,para4,para5,lotno,bcn,TrackingID "
                SqlStr = SqlStr & " from itemparameterdetails where vchcode=" & vchcode(i) & " and itemsrno=" & itmsrno(i) & ""

                If DatabaseHandles.Recordset2.State = ADODB.ObjectStateEnum.adStateOpen Then DatabaseHandles.Recordset2.Close()
                DatabaseHandles.Recordset2.Open(SqlStr, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If DatabaseHandles.Recordset2.RecordCount > 0 Then
                    While Not DatabaseHandles.Recordset2.EOF
                        ' With a NULL name, the row text begins directly with the first ";"
                        ' separator, if any.
                        If Not IsDBNull(DatabaseHandles.Recordset2.Fields("iname").Value) Then
                            strRefno = strRefno & DatabaseHandles.Recordset2.Fields("iname").Value
                        End If
                        ' NumberofParameter sets how many of para1 to para5, counted from para1,
                        ' are appended; a value outside 1 to 5 appends none. A NULL parameter is
                        ' skipped with no placeholder, so later values move left. For example,
                        ' with NumberofParameter=2, para1 mapping to Red, para2 NULL and lot L7
                        ' enabled, the row is "name;Red;L7<NewRow>".
                        If NumberofParameter = 1 Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                        ElseIf NumberofParameter = 2 Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                        ElseIf NumberofParameter = 3 Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                        ElseIf NumberofParameter = 4 Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                        ElseIf NumberofParameter = 5 Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para1").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para1").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para2").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para2").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para3").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para3").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para4").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para4").Value)
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("Para5").Value) Then strRefno = strRefno & ";" & MasterParameterCode2Name(DatabaseHandles.Recordset2.Fields("Para5").Value)
                        End If
                        ' The lot number is appended as stored, with no name mapping, and only
                        ' when MaintainLotNumber is set.
                        If blnLotNumber Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("lotno").Value) Then
                                strRefno = strRefno & ";" & DatabaseHandles.Recordset2.Fields("lotno").Value
                            End If
                        End If
                        ' The barcode (bcn) is appended raw after the lot number when
                        ' MaintainBarcode is set.
                        If blnBarcode Then
                            If Not IsDBNull(DatabaseHandles.Recordset2.Fields("bcn").Value) Then
                                strRefno = strRefno & ";" & DatabaseHandles.Recordset2.Fields("bcn").Value
                            End If
                        End If

                        ' Every row ends with "<NewRow>", whether or not any part of it was
                        ' present.
                        strRefno = strRefno & "<NewRow>"

                        DatabaseHandles.Recordset2.MoveNext()
                    End While
                End If
            End If

        Next
        ' As in Job_Work_Item, the token is built only when some row text was collected; otherwise
        ' the function returns Nothing.
        If Len(Trim(strRefno)) > 0 Then
            Job_Work_Item_With_Param = "{TEXT," & (strRefno) & "," & CharSize & "," & CharAlign & "}"
        End If

    End Function

End Class
