' Decides whether a voucher can be modified or deleted by looking in other tables for vouchers
' that depend on it, and returns a message naming the first one found. An empty string means no
' blocking dependency was found. The checks run in a fixed order: item references, test
' certificates, gate-pass references, job details, the voucher it was created from, and vouchers
' created from it. The first match ends the function. Two client-side ADODB recordsets on
' Connection2 are reused for every query and closed in the Finally block.
Imports ADODB

Partial Public Class MasterService

#Region "Delete Record ____________________________________"
    ''' <summary>
    ''' VchoCode is the voucher being edited. When QCVch is True, the check on the voucher this one
    ''' was created from is skipped.
    ''' </summary>
    Public Function RistrictRefModify(ByVal VchoCode As Long, Optional ByVal QCVch As Boolean = False) As String

        ' rsRefDel holds this voucher's own rows. rsref holds rows in other vouchers that point at
        ' them, and each one is reopened for every outer row.
        Dim rsRefDel, rsref As ADODB.Recordset

        Dim sSql As String
        Dim pblnDelete As Boolean = False
        ' The return value stays empty unless a check below finds a dependency.
        RistrictRefModify = ""

        ' Method 1 rows are the references this voucher raises. Later vouchers adjust them as
        ' method 2 rows with the same refcode.
        sSql = "Select refcode from VchItemRef where vchcode=" & VchoCode & " and method=1"

        ' Client-side cursors are used, so RecordCount holds the real row count and the "> 0"
        ' tests can stand in for an EOF check.
        rsRefDel = New ADODB.Recordset : rsRefDel.CursorLocation = CursorLocationEnum.adUseClient
        rsref = New ADODB.Recordset : rsref.CursorLocation = CursorLocationEnum.adUseClient
        Try

        If rsRefDel.State = 1 Then rsRefDel.Close()
        rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)


        If rsRefDel.RecordCount > 0 Then
            While rsRefDel.EOF = False
                If rsref.State = 1 Then rsref.Close()
                ' Any method 2 row with this refcode on a different voucher means the reference is
                ' already adjusted. Excluding VchoCode keeps the voucher's own rows from blocking
                ' itself.
                sSql = "Select refcode,vchno,VchType,Dated from VchItemRef where refcode=" & rsRefDel("refcode").Value & " and method=2 and vchcode <> " & VchoCode & " "
                rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsref.RecordCount > 0 Then
                    pblnDelete = True
                    ' The message uses the first matching row's type name, trimmed number and date
                    ' formatted as dd-MM-yyyy. Exit Function still runs the Finally block, so both
                    ' recordsets get closed.
                    RistrictRefModify = "References are Adjusted in Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "
                    If pblnDelete = True Then Exit Function
                End If
                rsRefDel.MoveNext()
            End While
        End If

        ' Only test certificates with Status 2 block the voucher, and any one of them is enough.
        sSql = "Select Top 1 vchcode FROM TestCertVch   WHERE Status = 2 and vchcode=" & VchoCode & " "
        If rsRefDel.State = 1 Then rsRefDel.Close()
        rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rsRefDel.RecordCount > 0 Then
            pblnDelete = True
            RistrictRefModify = "Test Certificate voucher has been created for this voucher. Not allowed to delete or modify the base voucher."
            If pblnDelete = True Then Exit Function
        End If

        '-----------------gp
        sSql = "Select * from VchItemRef_GatePass where vchcode=" & VchoCode & " and method=1"

        ' Repeats the item-reference check against the gate-pass reference table. Its inner query
        ' selects all columns, so it relies on vchtype, vchno and Dated being among them.
        If rsRefDel.State = 1 Then rsRefDel.Close()
        rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)


        If rsRefDel.RecordCount > 0 Then
            While rsRefDel.EOF = False
                If rsref.State = 1 Then rsref.Close()
                sSql = "Select top 1 * from VchItemRef_GatePass where refcode=" & rsRefDel("refcode").Value & " and method=2 and vchcode <> " & VchoCode & " "
                rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsref.RecordCount > 0 Then
                    pblnDelete = True
                    RistrictRefModify = "References are Adjusted in Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "
                    If pblnDelete = True Then Exit Function
                End If
                rsRefDel.MoveNext()
            End While
        End If

        '--------------End---------------

        sSql = "Select jobid ,vchtype,refcode from vchjobdetails where vchcode=" & VchoCode & " and method=1"

        ' Walks this voucher's job rows. For each row, up to three tran1 lookups run in sequence.
        ' The jobid is quoted with single quotes doubled inside it, while numeric codes are
        ' concatenated directly.
        If rsRefDel.State = 1 Then rsRefDel.Close()
        rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)


        If rsRefDel.RecordCount > 0 Then
            While rsRefDel.EOF = False
                If rsref.State = 1 Then rsref.Close()

                ' For vchtype 39, only TrackFinishGoods rows with rectype 59 or 28 are considered.
                ' Other types accept any rectype for the job on this voucher.
                If rsRefDel("vchtype").Value = 39 Then
                    sSql = "select * from tran1 where vchcode <> " & VchoCode & " and " &
                            " vchcode  =(select top 1 vchcode from TrackFinishGoods where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and vchcode=" & VchoCode & " and (rectype = 59 or rectype = 28))"
                Else : sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from TrackFinishGoods where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and vchcode=" & VchoCode & ")"
                End If


                rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsref.RecordCount > 0 Then
                    pblnDelete = True
                    RistrictRefModify = "References are Adjusted in  Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "
                    If pblnDelete = True Then Exit Function
                End If
'------------------------ Protective
                If rsRefDel("vchtype").Value = 4 Then
                    ' For vchtype 4, the tracked row must carry the same refcode. For other types,
                    ' it must come from a different voucher.
                    sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from TrackFinishGoods where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and refcode=" & rsRefDel("refcode").Value & ")"
                Else : sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from TrackFinishGoods where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and vchcode <> " & VchoCode & ")"
                End If

                ' The first lookup's recordset is still open at this point, so it must be closed
                ' before rsref is reused.
                If rsref.State = 1 Then rsref.Close()
                rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsref.RecordCount > 0 Then
                    pblnDelete = True
                    RistrictRefModify = "References are Adjusted in  Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "
                    If pblnDelete = True Then Exit Function
                End If

'------------------------ DO In Sales Order

                If rsRefDel("vchtype").Value = 11 Then
                    ' Types 11, 4 and 12 build the same query: a method 2 job row with this jobid
                    ' and refcode on another voucher.
                    sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from vchjobdetails where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and refcode =" & rsRefDel("refcode").Value & "  and vchcode <> " & VchoCode & " )"
                End If

                ' For any type other than 11, 4 or 12, sSql is not reassigned, so the previous
                ' query runs again below.
                If rsRefDel("vchtype").Value = 4 Then
                    sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from vchjobdetails where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and refcode =" & rsRefDel("refcode").Value & "  and vchcode <> " & VchoCode & " )"
                End If

                If rsRefDel("vchtype").Value = 12 Then
                    sSql = "select * from tran1 where vchcode  =(select top 1 vchcode from vchjobdetails where jobid='" & Replace(rsRefDel("jobid").Value & "", "'", "''") & "' and method=2 and refcode =" & rsRefDel("refcode").Value & "  and vchcode <> " & VchoCode & " )"
                End If

                ' If that query matched, it would already have exited above, so a repeated query
                ' adds no new match.
                If rsref.State = 1 Then rsref.Close()
                rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsref.RecordCount > 0 Then
                    pblnDelete = True
                    RistrictRefModify = "References are Adjusted in  Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "
                    If pblnDelete = True Then Exit Function
                End If
                rsRefDel.MoveNext()
            End While
        End If

        If QCVch = False Then
            ' Selects this voucher's Tran1 row only when ExternalVchCode names a different
            ' voucher, the type is not 35, and rectype or adjrectype is not 50. For example,
            ' rectype 50 with adjrectype 0 still qualifies.
            sSql = "Select Vchcode,ExternalVchCode from Tran1 where vchcode=" & VchoCode &
                " and ExternalVchCode <> " & VchoCode & " and vchtype <> 35 and (rectype<> 50 or adjrectype <> 50)"
            If rsRefDel.State = 1 Then rsRefDel.Close()
            rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsRefDel.RecordCount > 0 Then
                While rsRefDel.EOF = False
                    If rsref.State = 1 Then rsref.Close()
                    ' Loads the source voucher that this one was created from.
                    sSql = "select * from tran1 where vchcode  =  " & rsRefDel("ExternalVchCode").Value & ""
                    rsref.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                    If rsref.RecordCount > 0 Then
                        pblnDelete = True
                        ' A source of type 42 gives the job-card wording. Any other source type is
                        ' reported as QC.
                        If rsref("vchType").Value = 42 Then
                            RistrictRefModify = "This Vch Created From Open Job Card  Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "

                        Else
                            RistrictRefModify = "This Vch Created From QC  Vchtype : " & MasterData.Vchtype2LongName(rsref("vchtype").Value) & "  Vchno: " & Trim(rsref("vchno").Value) & "  Dated : " & Format(rsref("Dated").Value, "dd-MM-yyyy") & " .Can't Allow to Modify. "

                        End If
                        If pblnDelete = True Then Exit Function
                    End If
                    rsRefDel.MoveNext()
                End While
            End If
        End If

        ' Runs only for positive codes.
        If VchoCode > 0 Then
            ' Looks the other way: it finds vouchers whose ExternalVchCode points back at this
            ' one. Excluding this voucher's own code stops it from matching itself.
            sSql = "Select Vchcode,ExternalVchCode from Tran1 where ExternalVchCode=" & VchoCode &
                    " and VchCode <> " & VchoCode & "  "
            If rsRefDel.State = 1 Then rsRefDel.Close()
            rsRefDel.Open(sSql, Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsRefDel.RecordCount > 0 Then
                pblnDelete = True
                ' The message does not name the dependent voucher. It only says that one exists.
                RistrictRefModify = "QC voucher has been created for this voucher. Not allowed to delete or modify the base voucher."
                If pblnDelete = True Then Exit Function
            End If
        End If
        Finally
            ' Runs on every exit, normal or early. The State check avoids closing a recordset that
            ' was never opened or is already closed.
            If rsref.State = 1 Then rsref.Close()
            If rsRefDel.State = 1 Then rsRefDel.Close()
        End Try
    End Function
#End Region
End Class
