' Reads bin stock balances, tax deduction settings, a cash balance check and code-to-name lookups
' from the database through ADO recordsets on DatabaseHandles.Connection2. Each method builds its
' SQL as text, opens a client-side recordset, copies values out after DBNull checks and closes it.
' The methods don't call one another and share only the DatabaseHandles connections. Most of them
' use On Error GoTo, so a failure returns whatever default or partial value was already assigned
' instead of raising.
Imports GALRAZO
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class MasterService

    ''' <summary>
    ''' Returns the summed main, alt and sub quantities for one item, mastercode1 and bin up to
    ''' RepDate, plus a display string with the unit names; a nonzero CurrentVchcode leaves that
    ''' voucher's rows out of the totals.
    ''' </summary>
    Public Function GetBinStk_Balance(ByVal ItemMasterCode As Long, ByVal MCMasterCode As Long, ByVal BinMasterCode As Long, ByVal RepDate As Date, Optional ByVal CurrentVchcode As Double = 0) As udtBinStkBalance
        ' Any error jumps to BlankSet, which closes the recordset and returns the structure as
        ' filled so far, so a failed query yields zero balances and an empty string.
        On Error GoTo BlankSet

        Dim rs_StkBalance As ADODB.Recordset
        Dim calBalanceQty As Double
        Dim MStr As String
        Dim BinStkBalance As udtBinStkBalance = Nothing
        rs_StkBalance = New ADODB.Recordset
        ' A client-side cursor makes RecordCount an actual row count, which the RecordCount > 0
        ' tests below rely on.
        rs_StkBalance.CursorLocation = CursorLocationEnum.adUseClient

        BinStkBalance.StkBalance = 0

        Dim CheckStock As Boolean
        ' Zero means there is no voucher to exclude; any other value adds a vchcode<> filter to
        ' both branches of the query.
        CheckStock = (CurrentVchcode = 0)

        If CheckStock = True Then
            ' Each branch sums v1, v2 and v3 over its own voucher-type list with its own
            ' exclusion: the first drops vouchers whose tran1 AdjRecType is listed, the second
            ' drops vouchers in the listed series. UNION ALL keeps both rows and the outer SUM
            ' adds them, skipping a NULL branch, so 10 from the first and NULL from the second
            ' gives mainQty 10.
            MStr = " select sum(m1) as mainQty,sum(a1) as altQty,sum(s1) as subQty from ("
            MStr = MStr & " select sum(v1) as m1,sum(v2) as a1,sum(v3) as s1 from masterbinitem where mastercode=" & ItemMasterCode & _
                     " and mastercode1=" & MCMasterCode & " and mastercode2=" & BinMasterCode & " and vchtype in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and vchcode not in (select vchcode from tran1 where AdjRecType in (25,8)) and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            MStr = MStr & " union all"
            MStr = MStr & " select sum(v1) as m1,sum(v2) as a1,sum(v3) as s1 from masterbinitem where mastercode=" & ItemMasterCode & _
                                                " and mastercode1=" & MCMasterCode & " and mastercode2=" & BinMasterCode & " and vchtype in (" & 5 & " ," & 8 & " ," & 6 & " ," & 11 & "  ," & 4 & " ,0,40,41) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            MStr = MStr & ") as v "
        Else
            MStr = " select sum(m1) as mainQty,sum(a1) as altQty,sum(s1) as subQty from ("
            MStr = MStr & " select sum(v1) as m1,sum(v2) as a1,sum(v3) as s1 from masterbinitem where vchcode<>" & CurrentVchcode & "  and mastercode=" & ItemMasterCode & _
                     " and mastercode1=" & MCMasterCode & " and vchtype in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and vchcode not in (select vchcode from tran1 where AdjRecType in (25,8)) and mastercode2=" & BinMasterCode & "  and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            MStr = MStr & " union all"
            MStr = MStr & " select sum(v1) as m1,sum(v2) as a1,sum(v3) as s1 from masterbinitem where vchcode<>" & CurrentVchcode & "  and mastercode=" & ItemMasterCode & _
                                                " and mastercode1=" & MCMasterCode & " and vchtype in (" & 5 & " ," & 8 & " ," & 6 & " ," & 11 & "  ," & 4 & " ,0,40,41 ) and vchcode not in (select vchcode from tran1 where seriescode in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491)) and mastercode2=" & BinMasterCode & "  and dated<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
            MStr = MStr & ") as v "
        End If

        If rs_StkBalance.State = 1 Then rs_StkBalance.Close()
        rs_StkBalance.Open(MStr, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rs_StkBalance.RecordCount > 0 Then
            calBalanceQty = 0
            ' Each quantity is tested for NULL before it is converted.
            If IsDBNull(rs_StkBalance("mainQty").Value) = False Then
                ' StkBalance and MainStkBalance carry the same value; alt and sub are read only
                ' inside this block, so a NULL main total leaves all three at zero.
                BinStkBalance.StkBalance = CDbl(rs_StkBalance("mainQty").Value)
                BinStkBalance.MainStkBalance = CDbl(rs_StkBalance("mainQty").Value)
                If IsDBNull(rs_StkBalance("altQty").Value) = False Then BinStkBalance.AltStkBalance = CDbl(rs_StkBalance("altQty").Value)
                If IsDBNull(rs_StkBalance("subQty").Value) = False Then BinStkBalance.SubStkBalance = CDbl(rs_StkBalance("subQty").Value)

            End If
        End If

        ' The first recordset is closed so the same object can be reopened for the unit-name
        ' query; the State check on the next line then finds it already closed.
        rs_StkBalance.Close()
        If rs_StkBalance.State = 1 Then rs_StkBalance.Close()


        ' Turns the item's v1, v4 and v8 codes into master1 names through correlated subqueries,
        ' giving the unit names for the main, alt and sub quantities.
        rs_StkBalance.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)


        If rs_StkBalance.RecordCount > 0 Then
            ' One unit name is shown when all three names match, two when main differs from alt
            ' and sub repeats one of them, and three when main differs from both.
            If rs_StkBalance.Fields("Mainqty").Value = rs_StkBalance.Fields("Altqty").Value And rs_StkBalance.Fields("Mainqty").Value = rs_StkBalance.Fields("SubQty").Value Then
                BinStkBalance.StkBalanceString = "( Cur .Stock " & FormatNumber(BinStkBalance.MainStkBalance, 2) & " " & rs_StkBalance.Fields("Mainqty").Value & ")"

            ElseIf rs_StkBalance.Fields("Mainqty").Value <> rs_StkBalance.Fields("Altqty").Value And (rs_StkBalance.Fields("Altqty").Value = rs_StkBalance.Fields("SubQty").Value Or rs_StkBalance.Fields("Mainqty").Value = rs_StkBalance.Fields("SubQty").Value) Then
                BinStkBalance.StkBalanceString = "( Cur .Stock " & FormatNumber(BinStkBalance.MainStkBalance, 2) & " " & rs_StkBalance.Fields("Mainqty").Value & " " & FormatNumber(BinStkBalance.AltStkBalance, 2) & " " & rs_StkBalance.Fields("Altqty").Value & ")"

            ElseIf rs_StkBalance.Fields("Mainqty").Value <> rs_StkBalance.Fields("SubQty").Value Then
                BinStkBalance.StkBalanceString = "( Cur .Stock " & FormatNumber(BinStkBalance.MainStkBalance, 2) & " " & rs_StkBalance.Fields("Mainqty").Value & " " & FormatNumber(BinStkBalance.AltStkBalance, 2) & " " & rs_StkBalance.Fields("Altqty").Value & " " & FormatNumber(BinStkBalance.SubStkBalance, 2) & " " & rs_StkBalance.Fields("SubQty").Value & ")"

            End If
        End If

        rs_StkBalance.Close()
' The normal flow also reaches this label after the Close above, so the State test keeps the
' recordset from being closed twice before the structure is returned.
BlankSet:
        If rs_StkBalance IsNot Nothing AndAlso rs_StkBalance.State = 1 Then rs_StkBalance.Close()
        GetBinStk_Balance = BinStkBalance
    End Function

    ''' <summary>
    ''' Returns the threshold and three percentages stored for one account and payee category; all
    ''' four stay 0 when no MasterTDSConfig row matches.
    ''' </summary>
    Public Function GetTDSTCSDetails(ByVal TDSAccount As Long, ByVal PayeeCategory As Long) As udtTDSTCSConfig
        On Error GoTo ErrorCatch
        ' The fields are set directly on the return value and the handler doesn't reset them, so
        ' an error part-way returns the values read up to that point.
        GetTDSTCSDetails.ThreasholdLimit = 0
        GetTDSTCSDetails.TDSWithPANPer = 0
        GetTDSTCSDetails.TDSWithoutPANPer = 0
        GetTDSTCSDetails.SurChargePer = 0

        Dim mySQL As String


        ' With several matching rows, top 1 without ORDER BY takes whichever row the database
        ' returns first.
        mySQL = "select top 1 ThreasHoldLimit,TDSWithPAN,TDSWithoutPAN,Surcharge from MasterTDSConfig where MasterCode=" & TDSAccount & " and PayeeCategory=" & PayeeCategory & ""


        Dim rs_TDSTCSConfig As ADODB.Recordset
        rs_TDSTCSConfig = New ADODB.Recordset
        rs_TDSTCSConfig.CursorLocation = CursorLocationEnum.adUseClient

        If rs_TDSTCSConfig.State = 1 Then rs_TDSTCSConfig.Close()
        rs_TDSTCSConfig.Open(mySQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
        If rs_TDSTCSConfig.RecordCount > 0 Then
            ' The percentages are read only inside this test, so a row with a NULL threshold
            ' returns all zeros even if its percentages are filled.
            If IsDBNull(rs_TDSTCSConfig("ThreasHoldLimit").Value) = False Then

                GetTDSTCSDetails.ThreasholdLimit = CDbl(rs_TDSTCSConfig("ThreasHoldLimit").Value)
                If IsDBNull(rs_TDSTCSConfig("TDSWithPAN").Value) = False Then GetTDSTCSDetails.TDSWithPANPer = CDbl(rs_TDSTCSConfig("TDSWithPAN").Value)
                If IsDBNull(rs_TDSTCSConfig("TDSWithoutPAN").Value) = False Then GetTDSTCSDetails.TDSWithoutPANPer = CDbl(rs_TDSTCSConfig("TDSWithoutPAN").Value)
                If IsDBNull(rs_TDSTCSConfig("Surcharge").Value) = False Then GetTDSTCSDetails.SurChargePer = CDbl(rs_TDSTCSConfig("Surcharge").Value)
            End If
        End If
        rs_TDSTCSConfig.Close()
        ' Keeps the normal path out of the ErrorCatch block.
        Exit Function
ErrorCatch:
        If rs_TDSTCSConfig IsNot Nothing AndAlso rs_TDSTCSConfig.State = 1 Then rs_TDSTCSConfig.Close()
    End Function


    ''' <summary>
    ''' Always returns an empty string without any query.
    ''' </summary>
    Public Function LastBackupdate() As String
        LastBackupdate = ""
    End Function

    ''' <summary>
    ''' Collects the group codes below group 111, sums v12 of the masters under them as a starting
    ''' balance, then checks each transaction date of those masters in query order and returns a
    ''' message for the first date where the starting balance plus cumulative v8 is above zero;
    ''' otherwise returns an empty string.
    ''' </summary>
    Public Function GetCashNegative() As String
        GetCashNegative = ""

        Dim rs_values As ADODB.Recordset
        Dim MySql As String
        Dim TotalBalance As Double
        Dim SubGrpCode As String
        ' SubGrpCode holds the parents searched in the current pass; Stringbuffer2 gathers every
        ' code found, starting with 111, for the later IN lists.
        SubGrpCode = "111"

        Dim Stringbuffer2 As String
        Stringbuffer2 = "111 ,"

        Dim I As Integer
        I = 0

        'Do Loop For Cash Code Group
        Do

            Dim rs_GroupeCodes As ADODB.Recordset
            Dim SQL_GroupeCodes As String
            Dim rs_GroupeCodes1 As ADODB.Recordset
            Dim SQL_GroupeCodes1 As String
            Dim NextGrpCodes As String = ""

            rs_GroupeCodes = New ADODB.Recordset
            rs_GroupeCodes.CursorLocation = CursorLocationEnum.adUseClient

            If rs_GroupeCodes.State = 1 Then rs_GroupeCodes.Close()
            SQL_GroupeCodes = "select code from master1 where  mastertype=1 and parentgrp in(" & SubGrpCode & " )"
            rs_GroupeCodes.Open(SQL_GroupeCodes, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

            If rs_GroupeCodes.RecordCount <> 0 Then
                Do While Not rs_GroupeCodes.EOF
                    ' Every child read in this pass becomes a parent searched in the next pass.
                    NextGrpCodes = NextGrpCodes & rs_GroupeCodes.Fields("Code").Value & ", "

                    rs_GroupeCodes1 = New ADODB.Recordset
                    rs_GroupeCodes1.CursorLocation = CursorLocationEnum.adUseClient

                    If rs_GroupeCodes1.State = 1 Then rs_GroupeCodes1.Close()
                    SQL_GroupeCodes1 = "select code from master1 where  mastertype=1 and parentgrp in(" & rs_GroupeCodes.Fields("Code").Value & " )"
                    rs_GroupeCodes1.Open(SQL_GroupeCodes1, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Do While Not rs_GroupeCodes1.EOF
                        Stringbuffer2 = Stringbuffer2 & rs_GroupeCodes1.Fields("Code").Value & ", "
                        rs_GroupeCodes1.MoveNext()
                    Loop
                    rs_GroupeCodes1.Close()

                    Stringbuffer2 = Stringbuffer2 & rs_GroupeCodes.Fields("Code").Value & ", "
                    rs_GroupeCodes.MoveNext()
                Loop
                ' Appending -1 closes the trailing ", " so the next IN list is valid SQL, for
                ' example "200, 201, -1". A pass that finds no children leaves SubGrpCode as it
                ' is, and later passes run the same query again.
                SubGrpCode = NextGrpCodes & -1
            End If
            rs_GroupeCodes.Close()
            I = I + 1


        Loop While I <= 20

        ' Closes the trailing comma of the collected list in the same way.
        Stringbuffer2 = Stringbuffer2 & -1

        TotalBalance = 0
        ' A NULL sum, when no master falls under the collected groups, leaves TotalBalance at 0.
        MySql = " select sum(v12) as v " & _
                 " from master1 where parentgrp in (" & Stringbuffer2 & ") "

        rs_values = New ADODB.Recordset
        rs_values.CursorLocation = CursorLocationEnum.adUseClient
        If rs_values.State = 1 Then rs_values.Close()
        rs_values.Open(MySql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_values.RecordCount > 0 Then
            If IsDBNull(rs_values.Fields("v").Value) = False Then TotalBalance = rs_values.Fields("v").Value
        End If
        rs_values.Close()

        Dim sSQL As String

        ' Yields one row per distinct date on which the collected masters have tran2 rows.
        sSQL = "select dated from tran2 where mastercode1 in (select code from master1 where parentgrp in (" & Stringbuffer2 & ")) group by dated "
        Dim rs_Tran2 As ADODB.Recordset
        rs_Tran2 = New ADODB.Recordset
        rs_Tran2.CursorLocation = CursorLocationEnum.adUseClient
        If rs_Tran2.State = 1 Then rs_Tran2.Close()
        rs_Tran2.Open(sSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs_Tran2.RecordCount > 0 Then
            For I = 1 To rs_Tran2.RecordCount
                Dim strSql As String

                ' The amount is cumulative: v8 over all rows dated on or before this date, not
                ' just that date's rows.
                strSql = "select sum(v8) as amt from tran2 where dated<=" & SqlFormatter.FormatDateLiteral(rs_Tran2.Fields("dated").Value, 0, False) & " and  mastercode1 in (select code from master1 where parentgrp in (" & Stringbuffer2 & "))"
                Dim rsAmt As ADODB.Recordset
                rsAmt = New ADODB.Recordset
                rsAmt.CursorLocation = CursorLocationEnum.adUseClient
                If rsAmt.State = 1 Then rsAmt.Close()
                rsAmt.Open(strSql, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rsAmt.RecordCount > 0 Then
                    If IsDBNull(rsAmt.Fields("amt").Value) = False Then
                        ' Only a positive cumulative amount is tested. With TotalBalance -500 and
                        ' amt 800, BalAmt is 300, so the message shows FormatAmount(-300, 2) with
                        ' the date as dd-MM-yyyy and the loop ends.
                        If rsAmt.Fields("amt").Value > 0 Then

                            Dim BalAmt As Double
                            BalAmt = TotalBalance + CDbl(rsAmt.Fields("amt").Value)
                            If BalAmt > 0 Then
                                GetCashNegative = "Cash Balance is going to Negative " & NumberToWords.FormatAmount(BalAmt * -1, 2) & " as on " & Format(rs_Tran2.Fields("dated").Value, "dd-MM-yyyy")
                                ' Closed here because Exit For skips the Close that follows the If
                                ' block.
                                rsAmt.Close()
                                Exit For
                            End If

                        End If
                    End If
                End If
                rsAmt.Close()
                rs_Tran2.MoveNext()
            Next
        Else
            ' With no transaction dates the starting balance alone decides, and the date shown is
            ' FYBegin from CompanyInfo, read into DatabaseHandles.BackupRecordset and replacing
            ' its previous contents.
            DatabaseHandles.BackupRecordset = DatabaseHandles.CompanyConnection.Execute("SELECT * FROM CompanyInfo ")
            If TotalBalance > 0 Then
                GetCashNegative = "Cash Balance is going to Negative " & NumberToWords.FormatAmount(TotalBalance * -1, 2) & " as on " & Format(DatabaseHandles.BackupRecordset.Fields("FYBegin").Value, "dd-MM-yyyy")
            End If

        End If
        rs_Tran2.Close()


    End Function
    ''' <summary>
    ''' Input starting with "@#@#@#" is stripped of the marker, converted to Long and looked up as
    ''' MasterCode in PreDefineParameter to return its Alias; any other input comes back unchanged.
    ''' "@#@#@#42" returns the alias of code 42, or "" when no row matches.
    ''' </summary>
    Public Function MasterParameterCode2Alias(ByVal Master_Code As String) As String
        ' Errors, such as CLng failing on a non-numeric remainder, jump to an empty handler, and
        ' the function then returns the "" set below.
        On Error GoTo Err_Handler
        Dim rsGetOption As ADODB.Recordset
        Dim SSQL As String
        Dim MasterString As String
        MasterParameterCode2Alias = ""
        If Left$(Master_Code, 6) = "@#@#@#" Then
            ' Replace removes every occurrence of the marker, not only the leading one, before
            ' CLng converts what is left.
            SSQL = "Select Alias  from PreDefineParameter where [MasterCode] = " & CLng(Replace(Master_Code, "@#@#@#", "")) & ""
            rsGetOption = New ADODB.Recordset
            rsGetOption.CursorLocation = CursorLocationEnum.adUseClient

            If rsGetOption.State = 1 Then rsGetOption.Close()
            rsGetOption.Open(SSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            MasterString = ""
            If rsGetOption.RecordCount > 0 Then MasterParameterCode2Alias = rsGetOption(0).Value
            rsGetOption.Close()
        Else
            MasterParameterCode2Alias = Master_Code
        End If
        Exit Function
Err_Handler:
    End Function

    ''' <summary>
    ''' Follows the same marker rule as MasterParameterCode2Alias, but looks the code up in master1
    ''' and returns its Name; unmarked input comes back unchanged and errors return "".
    ''' </summary>
    Public Function MasterOptFldCode2Name(ByVal Master_Code As String) As String
        On Error GoTo Err_Handler
        Dim rsGetOption As ADODB.Recordset
        Dim SSQL As String
        Dim MasterString As String
        MasterOptFldCode2Name = ""
        If Left$(Master_Code, 6) = "@#@#@#" Then
            SSQL = "Select Name  from master1 where [code] = " & CLng(Replace(Master_Code, "@#@#@#", "")) & ""
            rsGetOption = New ADODB.Recordset
            rsGetOption.CursorLocation = CursorLocationEnum.adUseClient

            If rsGetOption.State = 1 Then rsGetOption.Close()
            rsGetOption.Open(SSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            MasterString = ""
            If rsGetOption.RecordCount > 0 Then MasterOptFldCode2Name = rsGetOption(0).Value
            rsGetOption.Close()
        Else
            MasterOptFldCode2Name = Master_Code
        End If
        Exit Function
Err_Handler:
    End Function

    ''' <summary>
    ''' Returns v25 from the first master1 row whose Name or Alias equals MasterName, with DefGrp or
    ''' ParentGrp equal to 118 and the given MasterType; it returns -1 when nothing matches or an
    ''' error occurs before the assignment.
    ''' </summary>
    Public Function MasterName2TaxType(ByVal MasterName As String, ByVal MasterType As Integer) As Long
        On Error GoTo Err_Handler
        Dim rs As ADODB.Recordset
        Dim SSQL As String


        MasterName2TaxType = -1

        ' An empty name returns -1 without querying.
        If MasterName = "" Or MasterName = vbNullString Then Exit Function

        ' Single quotes are doubled, so A'B becomes 'A''B' inside the SQL literal and the match
        ' still works.
        SSQL = "Select v25  from master1 where ([Name] = '" & Replace(MasterName, "'", "''") & "' or [Alias] = '" & Replace(MasterName, "'", "''") & "') and (DefGrp=118 or ParentGrp = 118) and Mastertype = " & MasterType & ""
        rs = New ADODB.Recordset
        rs.CursorLocation = CursorLocationEnum.adUseClient
        If rs.State = 1 Then rs.Close()
        rs.Open(SSQL, DatabaseHandles.Connection2, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If rs.RecordCount > 0 Then
            MasterName2TaxType = rs(0).Value
        End If
        rs.Close()
        Exit Function
Err_Handler:
    End Function
End Class
