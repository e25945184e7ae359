' Works out the stock balance of one item as of a report date, narrowed by optional parameter
' values, batch, BCN or lot. It can also work out an "effective" balance, and it builds a display
' string. The method first builds one SQL filter fragment from every non-blank filter argument.
' That fragment feeds a sum over itemparameterdetails. For voucher types 12 and 13, when
' ShowEffectiveStkDurOrder is on, it feeds two more sums over vchitemref that adjust the effective
' balance. A last lookup on master1 supplies the item's three unit names for StkBalanceString.
' Every value goes back in one udtParameterStkBalance, and open recordsets are closed in Finally.
Partial Public Class MasterService
    ''' <summary>
    ''' Only ItemMasterCode, MCMasterCode, BinMasterCode and RepDate are required. Every other
    ''' argument defaults to blank or zero, and a blank or zero value adds no condition.
    ''' BinMasterCode takes effect in the main sum only when MCMasterCode is non-zero.
    ''' CurrentVchcode lets the caller leave one voucher's own rows out of every sum. VchType only
    ''' decides whether the effective-balance adjustment and its text are produced.
    ''' </summary>
    Public Function GetParameterStk_Balance(ByVal ItemMasterCode As Long, ByVal MCMasterCode As Long, ByVal BinMasterCode As Long, ByVal RepDate As Date, Optional ByVal Param1 As String = "", Optional ByVal Param2 As String = "", Optional ByVal Param3 As String = "", Optional ByVal Param4 As String = "", Optional ByVal Param5 As String = "", Optional ByVal BatchNo As String = "", Optional ByVal BCN As String = "", Optional ByVal CurrentVchcode As Double = 0, Optional ByVal LotNo As String = "", Optional ByVal VchType As Integer = 0, Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As udtParameterStkBalance
        Dim rsTemp As ADODB.Recordset
        Dim strQuery As String
        Dim RsTemp1 As ADODB.Recordset, BalQty As Double
        Dim udtParameterItem As udtParameterStkBalance

        Try
            ' Starts the main balance at zero, so an item with no matching rows reports 0 rather
            ' than a leftover value.
            udtParameterItem.StkBalance = 0
            ' BCN and LotNo are exclusive, and BCN wins. A non-blank BCN clears LotNo here. The
            ' next check can then clear BCN only when BCN was already blank. For example, BCN "A1"
            ' with LotNo "L5" filters on bcn only.
            If Len(Trim(BCN)) > 0 Then
                LotNo = ""
            End If
            If Len(Trim(LotNo)) > 0 Then
                BCN = ""
            End If

            ' ParaIn0 collects conditions that each begin with " and ". It can therefore be
            ' appended straight after a WHERE clause that already has at least one condition, or
            ' be left empty.
            Dim ParaIn0 As String = "", ParaIn11 As String = ""
            ' The Trim test means a value made only of spaces adds no condition. A non-blank value
            ' is quoted untrimmed, so its spaces stay part of the compared text.
            If Len(Trim(Param1)) > 0 Then
                ParaIn0 = ParaIn0 & " and para1= " & SqlFormatter.QuoteSqlString(Param1) & ""
            End If
            If Len(Trim(Param2)) > 0 Then
                ParaIn0 = ParaIn0 & " and para2=" & SqlFormatter.QuoteSqlString(Param2) & ""
            End If
            If Len(Trim(Param3)) > 0 Then
                ParaIn0 = ParaIn0 & " and para3=" & SqlFormatter.QuoteSqlString(Param3) & ""
            End If
            If Len(Trim(Param4)) > 0 Then
                ParaIn0 = ParaIn0 & " and para4=" & SqlFormatter.QuoteSqlString(Param4) & ""
            End If
            If Len(Trim(Param5)) > 0 Then
                ParaIn0 = ParaIn0 & " and para5=" & SqlFormatter.QuoteSqlString(Param5) & ""
            End If
            If Len(Trim(Param6)) > 0 Then
                ParaIn0 = ParaIn0 & " and para6=" & SqlFormatter.QuoteSqlString(Param6) & ""
            End If
            If Len(Trim(Param7)) > 0 Then
                ParaIn0 = ParaIn0 & " and para7=" & SqlFormatter.QuoteSqlString(Param7) & ""
            End If
            If Len(Trim(Param8)) > 0 Then
                ParaIn0 = ParaIn0 & " and para8=" & SqlFormatter.QuoteSqlString(Param8) & ""
            End If
            If Len(Trim(Param9)) > 0 Then
                ParaIn0 = ParaIn0 & " and para9=" & SqlFormatter.QuoteSqlString(Param9) & ""
            End If
            If Len(Trim(Param10)) > 0 Then
                ParaIn0 = ParaIn0 & " and para10=" & SqlFormatter.QuoteSqlString(Param10) & ""
            End If
            If Len(Trim(Param11)) > 0 Then
                ParaIn0 = ParaIn0 & " and para11=" & SqlFormatter.QuoteSqlString(Param11) & ""
            End If
            If Len(Trim(Param12)) > 0 Then
                ParaIn0 = ParaIn0 & " and para12=" & SqlFormatter.QuoteSqlString(Param12) & ""
            End If

            ' Batch, BCN and lot conditions go only into ParaIn0, after the twelve parameter
            ' conditions.
            If Len(Trim(BatchNo)) > 0 Then
                ParaIn0 = ParaIn0 & " and batchno=" & SqlFormatter.QuoteSqlString(BatchNo) & ""
            End If
            If Len(Trim(BCN)) > 0 Then
                ParaIn0 = ParaIn0 & " and bcn=" & SqlFormatter.QuoteSqlString(BCN) & ""
            End If
            If Len(Trim(LotNo)) > 0 Then
                ParaIn0 = ParaIn0 & " and LotNo=" & SqlFormatter.QuoteSqlString(LotNo) & " "
            End If

            If Len(Trim(Param1)) > 0 Then
                ParaIn11 = ParaIn11 & " and para1= " & SqlFormatter.QuoteSqlString(Param1) & ""
            End If
            If Len(Trim(Param2)) > 0 Then
                ParaIn11 = ParaIn11 & " and para2=" & SqlFormatter.QuoteSqlString(Param2) & ""
            End If
            If Len(Trim(Param3)) > 0 Then
                ParaIn11 = ParaIn11 & " and para3=" & SqlFormatter.QuoteSqlString(Param3) & ""
            End If
            If Len(Trim(Param4)) > 0 Then
                ParaIn11 = ParaIn11 & " and para4=" & SqlFormatter.QuoteSqlString(Param4) & ""
            End If
            If Len(Trim(Param5)) > 0 Then
                ParaIn11 = ParaIn11 & " and para5=" & SqlFormatter.QuoteSqlString(Param5) & ""
            End If
            If Len(Trim(Param6)) > 0 Then
                ParaIn11 = ParaIn11 & " and para6=" & SqlFormatter.QuoteSqlString(Param6) & ""
            End If
            If Len(Trim(Param7)) > 0 Then
                ParaIn11 = ParaIn11 & " and para7=" & SqlFormatter.QuoteSqlString(Param7) & ""
            End If
            If Len(Trim(Param8)) > 0 Then
                ParaIn11 = ParaIn11 & " and para8=" & SqlFormatter.QuoteSqlString(Param8) & ""
            End If
            If Len(Trim(Param9)) > 0 Then
                ParaIn11 = ParaIn11 & " and para9=" & SqlFormatter.QuoteSqlString(Param9) & ""
            End If
            If Len(Trim(Param10)) > 0 Then
                ParaIn11 = ParaIn11 & " and para10=" & SqlFormatter.QuoteSqlString(Param10) & ""
            End If
            If Len(Trim(Param11)) > 0 Then
                ParaIn11 = ParaIn11 & " and para11=" & SqlFormatter.QuoteSqlString(Param11) & ""
            End If
            If Len(Trim(Param12)) > 0 Then
                ParaIn11 = ParaIn11 & " and para12=" & SqlFormatter.QuoteSqlString(Param12) & ""
            End If

            ' Four query shapes come from two switches. A zero MCMasterCode drops the mastercode1
            ' and Bincode conditions entirely, so stock is totalled across all of them. A non-zero
            ' CurrentVchcode adds vchcode<> to skip that voucher.
            If MCMasterCode = 0 Then
                If CurrentVchcode = 0 Then
                    ' The outer query re-sums the single row of the inner query. Its column names
                    ' mainQty1, altQty1 and subQty1 are the names read back below. When no row
                    ' matches, SUM yields NULL rather than 0.
                    strQuery = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
                    strQuery = strQuery & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails"
                    strQuery = strQuery & " where Itemcode=" & ItemMasterCode & " " & ParaIn0 & ""

                    ' Only rows whose vchtype is in this fixed list and whose v65 equals 1 are
                    ' counted. The list expands to 2,10,9,3,5,8,6,11,4,0,40,41.
                    strQuery = strQuery & " and vchtype in (" & 2 & "," & 10 & "," & 9 & "," & 3 & "," & 5 & "," & 8 & "," & 6 & "," & 11 & "," & 4 & ",0,40,41)"
                    ' The date bound is inclusive, so entries dated on RepDate itself are part of
                    ' the balance.
                    strQuery = strQuery & " and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    strQuery = strQuery & ") as v "
                Else
                    strQuery = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
                    strQuery = strQuery & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails"
                    ' Excluding CurrentVchcode keeps a voucher being edited from counting its own
                    ' quantities. For example, a voucher already saved with 5 units does not
                    ' reduce the balance shown while it is reopened.
                    strQuery = strQuery & " where vchcode<>" & CurrentVchcode & " and Itemcode=" & ItemMasterCode & " " & ParaIn0 & ""

                    strQuery = strQuery & " and vchtype in (" & 2 & "," & 10 & "," & 9 & "," & 3 & "," & 5 & "," & 8 & "," & 6 & "," & 11 & "," & 4 & ",0,40,41)"
                    strQuery = strQuery & " and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    strQuery = strQuery & ") as v "

                End If

            Else
                If CurrentVchcode = 0 Then
                    strQuery = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
                    strQuery = strQuery & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails"
                    ' With a machine-centre code given, the bin code is always applied too. A
                    ' BinMasterCode of 0 therefore matches only rows stored with Bincode 0.
                    strQuery = strQuery & " where Itemcode=" & ItemMasterCode & " and mastercode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & " " & ParaIn0 & ""

                    strQuery = strQuery & " and vchtype in (" & 2 & "," & 10 & "," & 9 & "," & 3 & "," & 5 & "," & 8 & "," & 6 & "," & 11 & "," & 4 & ",0,40,41)"
                    strQuery = strQuery & " and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    strQuery = strQuery & ") as v "
                Else
                    strQuery = " select sum(m1) as mainQty1,sum(a1) as altQty1,sum(s1) as subQty1 from ("
                    strQuery = strQuery & " select sum(mainqty) as m1,sum(Altqty) as a1,sum(Subqty) as s1 from itemparameterdetails"
                    strQuery = strQuery & " where vchcode<>" & CurrentVchcode & " and Itemcode=" & ItemMasterCode & " and mastercode1=" & MCMasterCode & " and Bincode=" & BinMasterCode & " " & ParaIn0 & ""
                    strQuery = strQuery & " and vchtype in (" & 2 & "," & 10 & "," & 9 & "," & 3 & "," & 5 & "," & 8 & "," & 6 & "," & 11 & "," & 4 & ",0,40,41)"
                    strQuery = strQuery & " and v65=1 and vchdate<=" & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    strQuery = strQuery & ") as v "
                End If
            End If
            rsTemp = New ADODB.Recordset
            ' A client-side cursor makes RecordCount return the real row count, which the checks
            ' below rely on.
            rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            If rsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp.Close()
            ' The query runs on DatabaseHandles.CacheConnection. The same connection is used later
            ' for the unit-name lookup.
            rsTemp.Open(strQuery, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                BalQty = 0
                ' A NULL main sum means no matching rows. All three balances then keep the values
                ' they had, and the main balance stays at the zero set above.
                If Not IsDBNull(rsTemp.Fields("mainQty1").Value) Then
                    ' FormatNumber rounds to two decimals. For example, a sum of 12.345 is stored
                    ' as 12.35 here and in MainStkBalance.
                    udtParameterItem.StkBalance = FormatNumber(rsTemp.Fields("mainQty1").Value, 2)
                    udtParameterItem.MainStkBalance = FormatNumber(rsTemp.Fields("mainQty1").Value, 2)


                    udtParameterItem.AltStkBalance = FormatNumber(rsTemp.Fields("altQty1").Value, 2)


                    udtParameterItem.SubStkBalance = FormatNumber(rsTemp.Fields("subQty1").Value, 2)

                End If

            End If

            ' The effective balances start as copies of the current ones. Callers therefore get
            ' usable effective figures even when no adjustment is made below.
            udtParameterItem.MainEffStkBalance = udtParameterItem.MainStkBalance
            udtParameterItem.AltEffStkBalance = udtParameterItem.AltStkBalance
            udtParameterItem.SubEffStkBalance = udtParameterItem.SubStkBalance

            RsTemp1 = New ADODB.Recordset
            ' VchType defaults to 0, so callers get the adjustment only by passing 12 or 13. Even
            ' then, the setting must also be on.
            If VchType = 12 Or VchType = 13 Then

                If AppGlobals.InventorySettings.ShowEffectiveStkDurOrder = True Then
                    ' For the first adjustment, quantities on vchitemref rows of voucher type 12
                    ' are subtracted from the effective balances.
                    strQuery = "select sum(mqty) as mqty1,sum(aqty) as aqty1,sum(sqty) as sqty1 from "
                    strQuery = strQuery & " (select refcode "
                    ' Each per-refcode figure totals every vchitemref row sharing that refcode.
                    ' Only the outer row must match the item, filters and date; the Vt rows are
                    ' limited by refcode alone.
                    strQuery = strQuery & " ,(select sum(mainqty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as mqty"
                    strQuery = strQuery & " ,(select sum(AltQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as aqty"
                    strQuery = strQuery & " ,(select sum(SubQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as sqty"
                    strQuery = strQuery & " from vchitemref where vchtype in (12) and vchcode <> " & CurrentVchcode & " "
                    ' Unlike the main sum, MCCode and BinCode are always applied here, even when
                    ' MCMasterCode is 0. ParaIn0 brings in the same parameter, batch, BCN and lot
                    ' conditions.
                    strQuery = strQuery & " and ItemCode=" & ItemMasterCode & "  and MCCode=" & MCMasterCode & " and BinCode=" & BinMasterCode & " " & ParaIn0 & " "
                    strQuery = strQuery & " and Dated <=  " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    ' Grouping gives one row per refcode, and the outer SUM adds them. For
                    ' example, refcodes totalling 20 and 10 give mqty1 = 30.
                    strQuery = strQuery & " group by refcode)"
                    RsTemp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)
                    If RsTemp1.RecordCount > 0 Then
                        If Not IsDBNull(RsTemp1.Fields("mqty1").Value) Then
                            ' Only a positive total changes the balance, so a zero or negative
                            ' total leaves the effective figure unchanged. The alt and sub totals
                            ' are read only when the main total is not NULL.
                            If RsTemp1.Fields("mqty1").Value > 0 Then
                                udtParameterItem.MainEffStkBalance = udtParameterItem.MainEffStkBalance - CDbl(RsTemp1.Fields("mqty1").Value)
                            End If
                            If RsTemp1.Fields("aqty1").Value > 0 Then
                                udtParameterItem.AltEffStkBalance = udtParameterItem.AltEffStkBalance - CDbl(RsTemp1.Fields("aqty1").Value)
                            End If
                            If RsTemp1.Fields("sqty1").Value > 0 Then
                                udtParameterItem.SubEffStkBalance = udtParameterItem.SubEffStkBalance - CDbl(RsTemp1.Fields("sqty1").Value)
                            End If
                        End If
                    End If

                    ' For the second adjustment, voucher type 13 quantities are added back,
                    ' filtered the same way. For example, a current main balance of 100, a type 12
                    ' total of 30 and a type 13 total of 10 give an effective main balance of 80.
                    strQuery = "select sum(mqty) as mqty1,sum(aqty) as aqty1,sum(sqty) as sqty1 from "
                    strQuery = strQuery & " (select refcode "
                    strQuery = strQuery & " ,(select sum(mainqty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as mqty"
                    strQuery = strQuery & " ,(select sum(AltQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as aqty"
                    strQuery = strQuery & " ,(select sum(SubQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as sqty"
                    strQuery = strQuery & " from vchitemref where vchtype in (13) and vchcode <> " & CurrentVchcode & " "
                    strQuery = strQuery & " and ItemCode=" & ItemMasterCode & "  and MCCode=" & MCMasterCode & " and BinCode=" & BinMasterCode & " " & ParaIn0 & " "
                    strQuery = strQuery & " and Dated <=  " & SqlFormatter.FormatDateLiteral(RepDate, 0, False) & ""
                    strQuery = strQuery & " group by refcode)"
                    ' Closes the recordset from the first adjustment before the variable is
                    ' reassigned to the second result.
                    If RsTemp1.State = ADODB.ObjectStateEnum.adStateOpen Then RsTemp1.Close()
                    RsTemp1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(strQuery, 1)
                    If RsTemp1.RecordCount > 0 Then
                        If Not IsDBNull(RsTemp1.Fields("mqty1").Value) Then
                            If RsTemp1.Fields("mqty1").Value > 0 Then
                                udtParameterItem.MainEffStkBalance = udtParameterItem.MainEffStkBalance + CDbl(RsTemp1.Fields("mqty1").Value)
                            End If
                            If RsTemp1.Fields("aqty1").Value > 0 Then
                                udtParameterItem.AltEffStkBalance = udtParameterItem.AltEffStkBalance + CDbl(RsTemp1.Fields("aqty1").Value)
                            End If
                            If RsTemp1.Fields("sqty1").Value > 0 Then
                                udtParameterItem.SubEffStkBalance = udtParameterItem.SubEffStkBalance + CDbl(RsTemp1.Fields("sqty1").Value)
                            End If
                        End If
                    End If
                End If
            End If

            rsTemp.Close()
            If rsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp.Close()
            ' Reads the item's master1 row. Its v1, v4 and v8 columns hold codes of other master1
            ' rows, whose names serve as the main, alternate and sub unit names. The column
            ' aliases Mainqty, Altqty and SubQty therefore carry unit names, not quantities.
            rsTemp.Open("SELECT  (select name from master1 as m1 where m1.code = master1.v1) as Mainqty, (select name from master1 as m1 where m1.code = master1.v4) as Altqty, (select name from master1 as m1 where m1.code = master1.v8) as SubQty from master1 where code = " & ItemMasterCode, DatabaseHandles.CacheConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
            If rsTemp.RecordCount > 0 Then
                ' Which units appear depends on which unit names match. All three the same shows
                ' main only. Alt differing from main but equal to sub shows main and alt. Main
                ' differing from sub shows all three. When main equals sub but alt differs, no
                ' branch matches and StkBalanceString is left unset.
                If rsTemp.Fields("Mainqty").Value = rsTemp.Fields("Altqty").Value And _
                rsTemp.Fields("Mainqty").Value = rsTemp.Fields("SubQty").Value Then
                    ' Effective figures are added to the text under the same two conditions that
                    ' produced the adjustment. Otherwise the effective values would just repeat
                    ' the current ones.
                    If (VchType = 12 Or VchType = 13) And AppGlobals.InventorySettings.ShowEffectiveStkDurOrder = True Then
                        ' The result takes a form such as "( Cur. Stock 100.00 Pcs ; Eff. Stk
                        ' 80.00 Pcs)". Each number is formatted to two decimals and followed by
                        ' its unit name.
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " ; Eff. Stk " & FormatNumber(udtParameterItem.MainEffStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & ")"
                    Else
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & ")"
                    End If
                ElseIf rsTemp.Fields("Mainqty").Value <> rsTemp.Fields("Altqty").Value And _
                rsTemp.Fields("Altqty").Value = rsTemp.Fields("SubQty").Value Then
                    ' The same pattern extends to the alternate unit, listing main then alternate
                    ' for both current and effective stock.
                    If (VchType = 12 Or VchType = 13) And AppGlobals.InventorySettings.ShowEffectiveStkDurOrder = True Then
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & " ; Eff. Stk " & FormatNumber(udtParameterItem.MainEffStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltEffStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & ")"
                    Else
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & ")"
                    End If
                ElseIf rsTemp.Fields("Mainqty").Value <> rsTemp.Fields("SubQty").Value Then
                    If (VchType = 12 Or VchType = 13) And AppGlobals.InventorySettings.ShowEffectiveStkDurOrder = True Then
                        ' With three distinct units, all three current balances are listed in
                        ' main, alternate, sub order. The three effective balances follow in the
                        ' same order.
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & " " & FormatNumber(udtParameterItem.SubStkBalance, 2) & " " & rsTemp.Fields("SubQty").Value & " ; Eff. Stk " & FormatNumber(udtParameterItem.MainEffStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltEffStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & " " & FormatNumber(udtParameterItem.SubEffStkBalance, 2) & " " & rsTemp.Fields("SubQty").Value & ")"
                    Else
                        udtParameterItem.StkBalanceString = "( Cur. Stock " & FormatNumber(udtParameterItem.MainStkBalance, 2) & " " & rsTemp.Fields("Mainqty").Value & " " & FormatNumber(udtParameterItem.AltStkBalance, 2) & " " & rsTemp.Fields("Altqty").Value & " " & FormatNumber(udtParameterItem.SubStkBalance, 2) & " " & rsTemp.Fields("SubQty").Value & ")"
                    End If
                End If
            End If
            rsTemp.Close()
        Catch ex As Exception
        Finally
            ' Finally closes whichever recordsets are still open, on success and after an
            ' exception alike. An exception is caught without further handling, so the method
            ' still returns the fields filled so far.
            If rsTemp IsNot Nothing AndAlso rsTemp.State = ADODB.ObjectStateEnum.adStateOpen Then rsTemp.Close()
            If RsTemp1 IsNot Nothing AndAlso RsTemp1.State = ADODB.ObjectStateEnum.adStateOpen Then RsTemp1.Close()
        End Try

        ' Fields that no branch assigned are returned as they were left. For example,
        ' StkBalanceString stays unset when the item has no master1 row.
        Return udtParameterItem
    End Function
End Class
