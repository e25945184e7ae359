' Reads item stock balances and walks the account-group tree stored in master1. Stock figures are
' database sums. Bundle quantities come from MasterBundle. Stock quantities come from tran2 plus
' opening quantities in masteropnitem, counted up to a report date. The group checks follow
' ParentGrp links upward for a fixed number of levels and compare against fixed group codes, while
' getAllUnderGrp follows them downward and collects descendant codes. All queries except the one
' in getCheckUnderBankGrp run on DatabaseHandles.CacheConnection with client-side cursors and with
' values concatenated into the SQL text. Each method uses only local recordsets, so the calls need
' no set order.
Imports ADODB
Imports ADODB.CursorLocationEnum
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Partial Public Class MasterService

    ''' <summary>
    ''' Returns the main, alt and sub bundle stock of an item in one MC, plus a display string
    ''' labelled with the item's unit names. StkBalance holds the same figure as MainStkBalance.
    ''' </summary>
    Function GetStk_BalanceBudle(ItemMasterCode As Long, MCMasterCode As Long, RepDate As Date, Optional ByVal CurrentVchcode As Double = 0, Optional ByVal CurrentSkt As Double = 0, Optional ByVal FreeQty As Double = 0) As udtStkBalanceBudle
        ' Any runtime error jumps to ErrPart, which simply ends the function. The caller then gets
        ' whatever fields were filled before the failure, for example the sums without
        ' StkBalanceString.
        On Error GoTo ErrPart
        Dim StkBalance As Double
        GetStk_BalanceBudle.StkBalance = 0
        Dim rs As New ADODB.Recordset, str As String
        Dim NoSTKStatus As Boolean = False

        rs.CursorLocation = adUseClient
        If rs.State = 1 Then rs.Close()
        ' The b38 flag of the Configuration2 row with code 6 and type 6 selects the query. When it
        ' is set, only bundle rows dated on or before RepDate count. When it is clear or the row
        ' is missing, rows of every date count.
        rs.Open("Select b38 FROM Configuration2 where masterCode = 6 and MasterType = 6", DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If rs.RecordCount > 0 Then NoSTKStatus = rs.Fields("b38").Value

        If NoSTKStatus = False Then
            ' The vchcode filter leaves out the rows of the voucher passed as CurrentVchcode, so
            ' editing a voucher does not count its own rows. Rows with vchcode 0 always count, and
            ' with CurrentVchcode left at 0 every row matches.
            str = "select sum(MainQty) as mq,sum(AltQty) as aq,sum(SubQty) as sq from  MasterBundle as t  where t.griditemcode=" & ItemMasterCode & " and t.mccode = " & MCMasterCode & " and (t.vchcode <> " & CurrentVchcode & " or t.vchcode=0) "
        Else
            str = "select sum(MainQty) as mq,sum(AltQty) as aq,sum(SubQty) as sq from  MasterBundle as t  where t.griditemcode=" & ItemMasterCode & " and t.mccode = " & MCMasterCode & " and (t.vchcode <> " & CurrentVchcode & " or t.vchcode=0)  and  t.dated <=  " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
        End If

        If rs.State = 1 Then rs.Close()
        rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If rs.RecordCount > 0 Then
            StkBalance = 0
            ' An aggregate with no matching rows still returns one row, but of NULLs. In that case
            ' the balances keep their default of zero.
            If Not IsDBNull(rs.Fields("mq").Value) Then
                GetStk_BalanceBudle.StkBalance = rs.Fields("mq").Value
                GetStk_BalanceBudle.MainStkBalance = rs.Fields("mq").Value
                GetStk_BalanceBudle.AltStkBalance = rs.Fields("aq").Value
                GetStk_BalanceBudle.SubStkBalance = rs.Fields("sq").Value
            End If
        End If
        rs.Close()
        If rs.State = 1 Then rs.Close()
        ' Fetches the names of the units whose codes sit in v1, v4 and v8 of the item's master1
        ' row. They label the main, alt and sub figures in the string.
        rs.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If rs.RecordCount > 0 Then
            ' If all three names match, only the main quantity is shown. If alt matches sub, main
            ' and alt are shown. If main differs from sub, all three are shown. Main equal to sub
            ' with a different alt leaves StkBalanceString unset.
            If rs.Fields("Mainqty").Value = rs.Fields("Altqty").Value And rs.Fields("Mainqty").Value = rs.Fields("SubQty").Value Then
                ' Example: MainStkBalance 12.5 with all three unit names "Pcs" gives "( Cur .Stock
                ' 12.50 Pcs)".
                GetStk_BalanceBudle.StkBalanceString = "( Cur .Stock " & FormatNumber(GetStk_BalanceBudle.MainStkBalance, 2) & " " & rs.Fields("Mainqty").Value & ")"
            ElseIf rs.Fields("Mainqty").Value <> rs.Fields("Altqty").Value And rs.Fields("Altqty").Value = rs.Fields("SubQty").Value Then
                GetStk_BalanceBudle.StkBalanceString = "( Cur .Stock " & FormatNumber(GetStk_BalanceBudle.MainStkBalance, 2) & " " & rs.Fields("Mainqty").Value & " " & FormatNumber(GetStk_BalanceBudle.AltStkBalance, 2) & " " & rs.Fields("Altqty").Value & ")"
            ElseIf rs.Fields("Mainqty").Value <> rs.Fields("SubQty").Value Then
                GetStk_BalanceBudle.StkBalanceString = "( Cur .Stock " & FormatNumber(GetStk_BalanceBudle.MainStkBalance, 2) & " " & rs.Fields("Mainqty").Value & " " & FormatNumber(GetStk_BalanceBudle.AltStkBalance, 2) & " " & rs.Fields("Altqty").Value & " " & FormatNumber(GetStk_BalanceBudle.SubStkBalance, 2) & " " & rs.Fields("SubQty").Value & ")"
            End If
        End If
        rs.Close()

ErrPart:
    End Function

    ''' <summary>
    ''' Returns the item's total stock in one MC up to RepDate: transaction quantities plus opening
    ''' quantities. CurrentAmt is not added to that total; it is returned unchanged only when the
    ''' total comes back NULL.
    ''' </summary>
    Function GetStkBalance(ItemMasterCode As Long, MCMasterCode As Long, RepDate As Date, Optional ByVal CurrentAmt As Double = 0, Optional ByVal CurrentVchcode As Double = 0) As Object
        Dim StkBalance As Double
        GetStkBalance = CurrentAmt
        Dim rs As New ADODB.Recordset, str As String
        rs.CursorLocation = adUseClient

        ' The inner sum takes tran2 v1 for the item and MC, with a nonzero vchcode, dated up to
        ' RepDate, and leaves out vouchers whose tran1 series is in the fixed list. Example: a
        ' tran2 sum of 40 plus an opening v1 of 15 gives 55.
        str = " select sum(opnstock) as opnstockTotal from ( select sum(v1) as opnstock from tran2 as t  where t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & " and t.vchcode <> 0 and t.dated <=  " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & "   and t.vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) "
        str = str & " union all"
        ' UNION ALL keeps the opening row even when its value equals the transaction sum. The
        ' outer SUM skips NULLs, so the total is NULL only when neither part has a value.
        str = str & " select (v1) as opnstock    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode & "  ) as v"
        If rs.State = 1 Then rs.Close()
        rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)

        If rs.RecordCount > 0 Then
            StkBalance = 0
            If Not IsDBNull(rs.Fields("opnstockTotal").Value) Then
                GetStkBalance = rs.Fields("opnstockTotal").Value
            End If
        End If
        If rs.State = 1 Then rs.Close()

    End Function

    ''' <summary>
    ''' Reports whether an account group is, or descends from, group 116, 117 or 121. A set B38 flag
    ''' in the Configuration2 row with code 1 and type 1 makes it True for every group.
    ''' </summary>
    Function getBillByBillAccountGrp(tempAccGrpCode As Long) As Boolean
        getBillByBillAccountGrp = False
        Dim tempRecordset As ADODB.Recordset
        Dim str As String
        Dim tempGrp As String
        Dim Cnt As Integer

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = adUseClient

        Dim rsSum As New ADODB.Recordset
        rsSum.CursorLocation = adUseClient

        Cnt = 0
        ' Each pass tests the current group's code and its parent, then moves up one level, so six
        ' passes reach six ancestors. A code not found in master1 is queried again on every
        ' remaining pass.
        Do While (Cnt < 6)
            str = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
            If rs.RecordCount > 0 Then
                ' The ParentGrp 0 test comes before the code test, so a top-level group ends the
                ' walk without being matched on its own code.
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit Do
                ElseIf rs.Fields("Code").Value = 116 Or rs.Fields("Code").Value = 117 Or rs.Fields("Code").Value = 121 Then
                    ' Setting Cnt to 6 ends the loop once the increment below runs.
                    Cnt = 6
                    getBillByBillAccountGrp = True
                ElseIf rs.Fields("ParentGrp").Value = 116 Or rs.Fields("ParentGrp").Value = 117 Or rs.Fields("ParentGrp").Value = 121 Then
                    Cnt = 6
                    getBillByBillAccountGrp = True
                Else
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If

            End If
            Cnt = Cnt + 1
        Loop
        ' This check runs after the walk and can only turn the result to True, never back to
        ' False.
        str = "SELECT * FROM Configuration2 where masterCode = 1 and MasterType = 1 "
        If rs.State = 1 Then rs.Close()
        rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
        If rs.RecordCount > 0 Then
            If rs.Fields("B38").Value <> 0 Then getBillByBillAccountGrp = True
        End If
        If rs.State = 1 Then rs.Close()
    End Function

    ''' <summary>
    ''' Reports whether an account group is group 104 or lies under it, looking at most six
    ''' ancestors up.
    ''' </summary>
    Function getFixedAssetccountGrp(tempAccGrpCode As Long) As Boolean
        getFixedAssetccountGrp = False
        Dim tempRecordset As ADODB.Recordset
        Dim str As String
        Dim tempGrp As String
        Dim Cnt As Integer

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = adUseClient


        ' Tested before any query, so group 104 matches even though a top-level group would
        ' otherwise leave the loop at its ParentGrp 0 exit.
        If tempAccGrpCode = 104 Then
            getFixedAssetccountGrp = True
            Exit Function
        End If
        Cnt = 0
        Do While (Cnt < 6)
            str = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit Do
                ElseIf rs.Fields("Code").Value = 104 Then
                    Cnt = 6
                    getFixedAssetccountGrp = True
                ElseIf rs.Fields("ParentGrp").Value = 104 Then
                    Cnt = 6
                    getFixedAssetccountGrp = True
                Else
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If
            End If
            Cnt = Cnt + 1
        Loop
        If rs.State = 1 Then rs.Close()

    End Function

    ''' <summary>
    ''' Same upward walk as the bill-by-bill check, matching groups 111, 112 and 128, with no
    ''' configuration override.
    ''' </summary>
    Function getCashBankAccountGrp(tempAccGrpCode As Long) As Boolean
        getCashBankAccountGrp = False
        Dim tempRecordset As ADODB.Recordset
        Dim str As String
        Dim tempGrp As String
        Dim Cnt As Integer

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = adUseClient
        Cnt = 0
        Do While (Cnt < 6)
            Dim rsSum As New ADODB.Recordset
            rsSum.CursorLocation = adUseClient
            str = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit Do
                ElseIf rs.Fields("Code").Value = 111 Or rs.Fields("Code").Value = 112 Or rs.Fields("Code").Value = 128 Then
                    Cnt = 6
                    getCashBankAccountGrp = True
                ElseIf rs.Fields("ParentGrp").Value = 111 Or rs.Fields("ParentGrp").Value = 112 Or rs.Fields("ParentGrp").Value = 128 Then
                    Cnt = 6
                    getCashBankAccountGrp = True
                Else
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If
            End If
            Cnt = Cnt + 1
        Loop
        If rs.State = 1 Then rs.Close()
    End Function
    ''' <summary>
    ''' Takes an account code (mastertype 2), not a group code, and compares only the account's
    ''' DefGrp with 112 or 128. There is no upward walk, so an account in a subgroup of those
    ''' returns False.
    ''' </summary>
    Function getCheckUnderBankGrp(tempAccCode As Long) As Boolean
        getCheckUnderBankGrp = False
        Dim tempRecordset As ADODB.Recordset
        Dim str As String = "select DefGrp from master1 where  mastertype=2 and code = " & tempAccCode & " "
        Dim rs As New ADODB.Recordset
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
        If rs.RecordCount > 0 Then
            If rs.Fields("DefGrp").Value = 0 Then
                Exit Function
            ElseIf rs.Fields("DefGrp").Value = 112 Or rs.Fields("DefGrp").Value = 128 Then
                getCheckUnderBankGrp = True
            End If
        End If
    End Function


    ''' <summary>
    ''' Matches only group 111. Two passes test the group, its parent and its grandparent.
    ''' </summary>
    Function getCashInGrp(tempAccGrpCode As Long) As Boolean
        getCashInGrp = False
        Dim tempRecordset As ADODB.Recordset
        Dim str As String
        Dim tempGrp As String
        Dim Cnt As Integer

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = adUseClient
        Cnt = 0
        Do While (Cnt < 2)
            Dim rsSum As New ADODB.Recordset
            rsSum.CursorLocation = adUseClient
            str = "select ParentGrp,code from master1 where  mastertype=1 and code = " & tempAccGrpCode & " "
            If rs.State = 1 Then rs.Close()
            rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
            If rs.RecordCount > 0 Then
                If rs.Fields("ParentGrp").Value = 0 Then
                    Exit Do
                ElseIf rs.Fields("Code").Value = 111 Or rs.Fields("Code").Value = 111 Then
                    Cnt = 6
                    getCashInGrp = True
                ElseIf rs.Fields("ParentGrp").Value = 111 Or rs.Fields("ParentGrp").Value = 111 Then
                    Cnt = 6
                    getCashInGrp = True
                Else
                    tempAccGrpCode = rs.Fields("ParentGrp").Value
                End If
            End If
            Cnt = Cnt + 1
        Loop
        If rs.State = 1 Then rs.Close()
    End Function

    ''' <summary>
    ''' Expands a comma-separated list of group codes with codes found below them and returns the
    ''' extended list. The input is returned unchanged when a pass finds no children.
    ''' </summary>
    Function getAllUnderGrp(tempGrpName As String) As String
        getAllUnderGrp = ""
        Dim tempRecordset As ADODB.Recordset
        Dim str As String
        Dim tempGrp As String
        Dim Cnt As Integer

        Dim rs As New ADODB.Recordset
        rs.CursorLocation = adUseClient
        tempGrp = tempGrpName
        ' The list is pasted into an IN clause, so anything other than digits, commas, whitespace
        ' and hyphens makes the function return "".
        If tempGrp IsNot Nothing AndAlso Not System.Text.RegularExpressions.Regex.IsMatch(tempGrp, "^[0-9,\s\-]*$") Then Exit Function

        Cnt = 0
        ' Cnt is set to 2 before each pass and reset to 0 when a child is found. Passes therefore
        ' continue until one finds no children, and each pass reaches two levels down.
        Do While (Cnt < 2)
            Dim rsSum As New ADODB.Recordset
            rsSum.CursorLocation = adUseClient
            str = "select code from master1 where  mastertype=1 and parentgrp in(" & tempGrp & " )"
            ' tempGrp restarts at "-1" and gathers the grandchildren found in this pass, which
            ' become the parents queried in the next pass.
            tempGrp = "-1"
            Cnt = 2

            If rs.State = 1 Then rs.Close()
            rs.CursorLocation = adUseClient
            rs.Open(str, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)
            If rs.RecordCount > 0 Then
                Do While rs.EOF = False
                    Cnt = 0
                    Dim GrpCode As String = rs.Fields("Code").Value
                    Dim rsveh As New ADODB.Recordset
                    Dim tempVahcode As String
                    rsveh.CursorLocation = adUseClient
                    tempVahcode = "select code from master1 where  mastertype=1 and parentgrp in(" & rs.Fields("Code").Value & " )"
                    rsveh.Open(tempVahcode, DatabaseHandles.CacheConnection, adOpenKeyset, adLockOptimistic)

                    Do While rsveh.EOF = False
                        tempGrp = tempGrp & ", " & rsveh.Fields("Code").Value
                        rsveh.MoveNext()
                    Loop
                    rsveh.Close()
                    If Not tempGrp = "" Then
                        ' Example: input "10" with children 20 (child 30) and 21 (child 31) gives
                        ' "10,-1, 30,20,-1, 30, 31,21" after the first pass. So the running
                        ' tempGrp, including -1, is appended once per child and codes can repeat.
                        tempGrpName = tempGrpName & "," & tempGrp & "," & rs.Fields("Code").Value
                    Else
                        tempGrpName = tempGrpName & "," & rs.Fields("Code").Value
                    End If
                    If tempGrp = "" Then
                        tempGrp = "," & -1234589
                    End If
                    rs.MoveNext()

                Loop
            End If
            Cnt = Cnt + 1
        Loop
        getAllUnderGrp = tempGrpName
    End Function
End Class
