' Computes an item's stock balance in its main, alternate and sub units and builds readable
' balance text. The totals come from tran2 rows and the item's masteropnitem opening row,
' optionally limited to one or two mastercode2 values. GetStk_Balance runs one union query for the
' first code and reads its totals into the result. When BothMC is set, it repeats the same query
' for MCMasterCode2 and fills the fields ending in 2. A last query fetches unit names from
' master1, and those names decide which quantities the text shows. One recordset serves all three
' queries and is closed before each open.
Imports ADODB

Partial Public Class MasterService

    ''' <summary>
    ''' The first set of fields describes the balance for MCMasterCode, where 0 means every
    ''' mastercode2. The second set, ending in 2, is filled only when BothMC is True and
    ''' MCMasterCode2 is above 0. RepDate limits rows only when the inventory setting
    ''' ShowInvBalTillVchDate is on. CurrentSkt and FreeQty take no part in the queries shown.
    ''' </summary>
    Public Function GetStk_Balance(ByVal ItemMasterCode As Long, ByVal MCMasterCode As Long, ByVal RepDate As DateTime, Optional ByVal CurrentVchcode As Long = 0, Optional ByVal CurrentSkt As Double = 0, Optional ByVal FreeQty As Double = 0, Optional ByVal BothMC As Boolean = False, Optional ByVal MCMasterCode2 As Long = 0) As udtStkBalance

        Dim rsTmp As ADODB.Recordset
        Dim SqlStr1 As String
        Dim RepDateStr As String
        Dim StkBal As Double
        Dim ShowBillTillVchDate As Boolean
        Dim MainQtyDecimalPlace As Integer
        Dim AltQtyDecimalPlace As Integer
        Dim SubUnitDecimalPlace As Integer
        Dim MCName As String
        Dim MCName2 As String

        Try
            ' StkBalance starts at 0. The other balance fields and StkBalanceString keep their
            ' default values until a query or the text step fills them.
            GetStk_Balance.StkBalance = 0
            ShowBillTillVchDate = False
            MainQtyDecimalPlace = 2
            AltQtyDecimalPlace = 2
            SubUnitDecimalPlace = 2

            rsTmp = New ADODB.Recordset
            ' A client-side cursor makes RecordCount report the real row count, and the checks
            ' after each Open read it.
            rsTmp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If rsTmp.State = 1 Then rsTmp.Close()

            ' These settings replace the literal defaults above. One chooses between the dated and
            ' undated query forms; the other three set the rounding of each unit's total.
            ShowBillTillVchDate = AppGlobals.InventorySettings.ShowInvBalTillVchDate
            MainQtyDecimalPlace = AppGlobals.InventorySettings.QtyDecimal
            AltQtyDecimalPlace = AppGlobals.InventorySettings.AltQtyDecimal
            SubUnitDecimalPlace = AppGlobals.InventorySettings.SubUnitDecimal

            ' Names are looked up only for positive codes. Otherwise MCName stays Nothing and
            ' appears as empty text in the balance string.
            If MCMasterCode > 0 Then
                MCName = MasterCode2Name(MCMasterCode)
            End If

            If MCMasterCode2 > 0 Then
                MCName2 = MasterCode2Name(MCMasterCode2)
            End If

            ' RepDate is turned into a SQL date literal once and reused by every dated query
            ' below.
            RepDateStr = SqlFormatter.FormatDateLiteral(RepDate, 0, False)

            ' A zero MCMasterCode totals the item over all mastercode2 values. Any other value
            ' adds a mastercode2 filter to all three parts of the union, including the
            ' masteropnitem row.
            If MCMasterCode = 0 Then

                '---------tran2----opn stock/freeqty in tran2--------------------------------------------------
                If ShowBillTillVchDate = False Then

                    ' The outer select sums three parts. The first is tran2 rows of the first
                    ' vchtype set, excluding AdjRecType 25 and 8. The second is tran2 rows of the
                    ' second vchtype set with trantype 1 and outside the listed seriescode values.
                    ' The third is the item's masteropnitem v1 to v3. Every part yields 0 for the
                    ' freeqty columns. Rows of CurrentVchcode are left out; with the default 0,
                    ' only rows whose vchcode is 0 are dropped.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and t.mastercode1=" & ItemMasterCode & "   and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & "  )  and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & "    and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "    ) as v"

                Else
                    ' This is the same three-part union, but both tran2 parts keep only rows dated
                    ' on or before RepDate. The masteropnitem part has no date filter in either
                    ' form.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and t.mastercode1=" & ItemMasterCode & "   and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & "" & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & "  ) and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & "    and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & " " & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "     ) as v"

                End If


            Else

                '---------tran2----opn stock/freeqty in tran2--------------------------------------------------
                If ShowBillTillVchDate = False Then

                    ' This matches the unfiltered form above, with t.mastercode2 and
                    ' masteropnitem.mastercode2 both tied to MCMasterCode.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & " and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & "  )  and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & "  and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode & "  ) as v"

                Else
                    ' This is the dated form with the mastercode2 filter, so a balance for one
                    ' mastercode2 value counts only rows up to RepDate.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & ") and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & " and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & "" & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & "  )  and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode & "  and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & " " & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode & "  ) as v"
                End If

            End If

            If rsTmp.State = 1 Then rsTmp.Close()
            ' The outer aggregate returns a single row, so RecordCount is 1 here. The total is
            ' NULL only when none of the three parts found a row, and then the balance fields keep
            ' their defaults.
            rsTmp.Open(SqlStr1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTmp.RecordCount > 0 Then
                StkBal = 0
                If IsDBNull(rsTmp.Fields("opnstockTotal1").Value) = False Then
                    ' Example: tran2 parts summing to 10 and 2.5 plus a masteropnitem v1 of 3 give
                    ' opnstockTotal1 15.5 and freeqtyTotal1 0. With QtyDecimal 2, StkBalance and
                    ' MainStkBalance both become 15.50. The alternate and sub totals round with
                    ' their own settings.
                    GetStk_Balance.StkBalance = FormatNumber(rsTmp.Fields("opnstockTotal1").Value + rsTmp.Fields("freeqtyTotal1").Value, MainQtyDecimalPlace)
                    GetStk_Balance.MainStkBalance = FormatNumber(rsTmp.Fields("opnstockTotal1").Value + rsTmp.Fields("freeqtyTotal1").Value, MainQtyDecimalPlace)
                    GetStk_Balance.AltStkBalance = FormatNumber(rsTmp.Fields("opnstockTotal2").Value + rsTmp.Fields("freeqtyTotal2").Value, AltQtyDecimalPlace)
                    GetStk_Balance.SubStkBalance = FormatNumber(rsTmp.Fields("opnstockTotal3").Value + rsTmp.Fields("freeqtyTotal3").Value, SubUnitDecimalPlace)
                End If
            End If
            rsTmp.Close()

            ' The second code is queried only when BothMC is set and MCMasterCode2 is positive.
            ' With BothMC alone, the fields ending in 2 stay at their defaults, but the text below
            ' still adds a second bracket built from them.
            If BothMC = True And MCMasterCode2 > 0 Then

                If ShowBillTillVchDate = False Then
                    ' This is the same union as for the first code, with mastercode2 tied to
                    ' MCMasterCode2. There is no all-codes form for the second code.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & " ) and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode2 & " and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & " )  and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode2 & "  and t.vchcode <> " & CurrentVchcode & " "
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode2 & "  ) as v"

                Else
                    ' This is the dated variant for the second code, using the same RepDate
                    ' literal as the first query, so both codes are cut off at the same date.
                    SqlStr1 = " select sum(opnstock) as opnstockTotal1,sum(opnstock2) as opnstockTotal2,sum(opnstock3) as opnstockTotal3,sum(freeqty1) as freeqtyTotal1,sum(freeqty2) as freeqtyTotal2,sum(freeqty3) as freeqtyTotal3 from ( "
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 2 & " , " & 10 & " ," & 9 & " ," & 3 & " ) and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode2 & " and t.AdjRecType not in (25,8) and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & "" & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select sum(v145) as opnstock,sum(v146) as opnstock2,sum(v147) as opnstock3,0 as freeqty1,0 as freeqty2,0 as freeqty3 from tran2 as t  where  t.vchtype  in (" & 11 & "," & 4 & "," & 8 & " ," & 5 & "," & 6 & "," & 7 & ",40,41," & 35 & ")  and t.seriescode not in (1289,1290,1291,1374,1375,1485,1486,1487,1488,1489,1490,1491) and t.trantype=1 and t.mastercode1=" & ItemMasterCode & " and t.mastercode2 = " & MCMasterCode2 & "  and t.vchcode <> " & CurrentVchcode & " and t.dated <=  " & RepDateStr & " " & ""
                    SqlStr1 = SqlStr1 + " union all"
                    SqlStr1 = SqlStr1 + " select (v1) as opnstock,(v2) as opnstock2,(v3) as opnstock3,0,0,0    from masteropnitem where   mastercode1=" & ItemMasterCode & "  and mastercode2 = " & MCMasterCode2 & "  ) as v"
                End If

                If rsTmp.State = 1 Then rsTmp.Close()
                rsTmp.Open(SqlStr1, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
                If rsTmp.RecordCount > 0 Then
                    StkBal = 0
                    ' The same NULL rule applies as for the first code, and the totals land only
                    ' in the fields ending in 2. The first-code fields set earlier are left
                    ' untouched.
                    If IsDBNull(rsTmp.Fields("opnstockTotal1").Value) = False Then
                        GetStk_Balance.StkBalance2 = FormatNumber(rsTmp.Fields("opnstockTotal1").Value + rsTmp.Fields("freeqtyTotal1").Value, MainQtyDecimalPlace)
                        GetStk_Balance.MainStkBalance2 = FormatNumber(rsTmp.Fields("opnstockTotal1").Value + rsTmp.Fields("freeqtyTotal1").Value, MainQtyDecimalPlace)
                        GetStk_Balance.AltStkBalance2 = FormatNumber(rsTmp.Fields("opnstockTotal2").Value + rsTmp.Fields("freeqtyTotal2").Value, AltQtyDecimalPlace)
                        GetStk_Balance.SubStkBalance2 = FormatNumber(rsTmp.Fields("opnstockTotal3").Value + rsTmp.Fields("freeqtyTotal3").Value, SubUnitDecimalPlace)
                    End If
                End If
                rsTmp.Close()
            End If

            If rsTmp.State = 1 Then rsTmp.Close()
            ' Reads the names of the master1 rows referenced by the item's v1, v4 and v8 as the
            ' main, alternate and sub unit names. The comparisons below use these names, not the
            ' stored codes.
            rsTmp.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenKeyset, LockTypeEnum.adLockOptimistic)
            If rsTmp.RecordCount > 0 Then
                ' The text lists only the units that differ. All three names equal gives main
                ' only. Alternate equal to sub but not to main gives main and alternate. Main
                ' differing from sub gives all three. When main equals sub but alternate differs,
                ' no branch matches and StkBalanceString stays unset.
                If rsTmp.Fields("Mainqty").Value = rsTmp.Fields("Altqty").Value And rsTmp.Fields("Mainqty").Value = rsTmp.Fields("SubQty").Value Then
                    ' Example: MCName Store, a main total of 15.5 and unit name Box give "( Store
                    ' : 15.50 Box)". The text always rounds to 2 places, whatever decimal settings
                    ' were used for the fields.
                    If BothMC = False Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & ")"
                    ' With BothMC, a second bracket follows for MCName2 with the same unit name
                    ' and the main total ending in 2.
                    If BothMC = True Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & ")( " & MCName2 & " : " & FormatNumber(GetStk_Balance.MainStkBalance2, 2) & " " & rsTmp.Fields("Mainqty").Value & ")"
                ElseIf rsTmp.Fields("Mainqty").Value <> rsTmp.Fields("Altqty").Value And rsTmp.Fields("Altqty").Value = rsTmp.Fields("SubQty").Value Then
                    If BothMC = False Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance, 2) & " " & rsTmp.Fields("Altqty").Value & ")"
                    ' Both brackets list the main and alternate amounts, each followed by its unit
                    ' name, taken from the first and second field sets in turn.
                    If BothMC = True Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance, 2) & " " & rsTmp.Fields("Altqty").Value & ")( " & MCName2 & " : " & FormatNumber(GetStk_Balance.MainStkBalance2, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance2, 2) & " " & rsTmp.Fields("Altqty").Value & ")"
                ElseIf rsTmp.Fields("Mainqty").Value <> rsTmp.Fields("SubQty").Value Then
                    ' Also reached when the alternate name equals the main name but the sub name
                    ' differs. All three amounts are then listed, even though two carry the same
                    ' unit name.
                    If BothMC = False Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance, 2) & " " & rsTmp.Fields("Altqty").Value & " " & FormatNumber(GetStk_Balance.SubStkBalance, 2) & " " & rsTmp.Fields("SubQty").Value & ")"
                    If BothMC = True Then GetStk_Balance.StkBalanceString = "( " & MCName & " : " & FormatNumber(GetStk_Balance.MainStkBalance, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance, 2) & " " & rsTmp.Fields("Altqty").Value & " " & FormatNumber(GetStk_Balance.SubStkBalance, 2) & " " & rsTmp.Fields("SubQty").Value & ")( " & MCName2 & " : " & FormatNumber(GetStk_Balance.MainStkBalance2, 2) & " " & rsTmp.Fields("Mainqty").Value & " " & FormatNumber(GetStk_Balance.AltStkBalance2, 2) & " " & rsTmp.Fields("Altqty").Value & " " & FormatNumber(GetStk_Balance.SubStkBalance2, 2) & " " & rsTmp.Fields("SubQty").Value & ")"
                End If
            End If
            rsTmp.Close()

        Catch ex As Exception
        End Try

        ' An exception anywhere above lands in the empty Catch. The caller then gets the fields
        ' set before the failure and no error signal.
        Return GetStk_Balance
    End Function
End Class
