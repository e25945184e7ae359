' Computes an item's stock balance for one or two stock locations (the MasterCode2 / MC codes) as
' of a date, and builds a display string from it. Unit names are read from master1 first. The
' latest running balance is then read from tb_stockledger. The current voucher's own tran2
' quantities are subtracted from that balance. For order voucher types 12 and 13, an "effective"
' balance is also adjusted by reference quantities from vchitemref. All results go into one
' udtStkBalance value, whose text layout depends on which unit names match.
Partial Public Class MasterService

    ''' <summary>
    ''' Returns MSt filled as far as the steps got. CurrentSkt, FreeQty and the price sums read from
    ''' the database do not affect any returned field. MCName and McName2 are only looked up when
    ''' passed blank, so callers that already hold the names save those lookups.
    ''' </summary>
    Function GetStk_Balance_new(ItemMasterCode As Long, MCMasterCode As Long, RepDate As Date, Optional ByVal CurrentVchcode As Long = 0, Optional CurrentSkt As Double = 0, Optional ByVal FreeQty As Double = 0, Optional ByVal BothMC As Boolean = False, Optional ByVal MCMasterCode2 As Long = 0, Optional FromReport As Boolean = False, Optional Vchtype As Long = 0, Optional ByVal MCName As String = "", Optional ByVal McName2 As String = "") As udtStkBalance
        ' Any runtime error jumps straight to Errorhandler, which returns MSt as it stands, so a
        ' failed query yields partly filled or default balances instead of an exception.
        On Error GoTo Errorhandler

        Dim ShowInvBalTillVchDate As Boolean = False
        Dim QtyDec As Integer = 2
        Dim AltQtyDec As Integer = 2
        Dim SubUnitDec As Integer = 2
        Dim MainUnitName As String, AltUnitName As String
        Dim _SubUnitName As String, TmpSTR As String = ""
        Dim MSt As udtStkBalance
        Dim objRecordset As ADODB.Recordset
        Dim sqlstr As String, FinalSQLstr As String
        Dim StkValue As Double
        Dim CurrentStkValue As Double
        ' These settings fix the rounding of each unit (main, alt, sub) and whether voucher
        ' screens cap balances at the voucher date.
        ShowInvBalTillVchDate = InventorySettings.ShowInvBalTillVchDate
        QtyDec = InventorySettings.QtyDecimal
        AltQtyDec = InventorySettings.AltQtyDecimal
        SubUnitDec = InventorySettings.SubUnitDecimal
        MainUnitName = ""
        AltUnitName = ""

        ' Blank or whitespace-only names are resolved from the code, but a code of 0 leaves the
        ' name empty, and the display text then shows "(  : ...)".
        If Len(Trim(MCName)) = 0 Then
            If MCMasterCode <> 0 Then
                MCName = MasterData.MasterCode2Name(MCMasterCode)
            End If
        End If

        If Len(Trim(McName2)) = 0 Then
            If MCMasterCode2 <> 0 Then
                McName2 = MasterData.MasterCode2Name(MCMasterCode2)
            End If
        End If

        objRecordset = New ADODB.Recordset
        MainUnitName = ""
        AltUnitName = ""
        _SubUnitName = ""
        ' The three correlated subqueries turn the unit codes stored in V1, V4 and V8 into names.
        ' A code with no matching master1 row gives a null name.
        FinalSQLstr = "Select V1,"
        FinalSQLstr &= "(select name from master1 as m1 where m1.code=master1.V1) as MUnit"
        FinalSQLstr &= ",V4,(select name from master1 as m1 where m1.code=master1.V4) as AUnit"
        FinalSQLstr &= ",V8,(select name from master1 as m1 where m1.code=master1.V8) as SUnit"
        FinalSQLstr &= " from master1 where code=" & ItemMasterCode & " "
        objRecordset = QueryExecutor.RunSqlQueryReturn(FinalSQLstr, 1)
        If objRecordset.RecordCount > 0 Then
            ' Only one row is expected for the item code; if several came back, the last row's
            ' unit names would stand.
            While Not objRecordset.EOF
                MainUnitName = objRecordset.Fields("MUnit").Value
                AltUnitName = objRecordset.Fields("AUnit").Value
                _SubUnitName = objRecordset.Fields("SUnit").Value
                objRecordset.MoveNext()
            End While
        End If


        ' Each tb_stockledger row appears to carry a running balance, so the newest row (top 1 by
        ' date descending) is taken as the balance itself rather than summing movements. If no row
        ' matches, the balances keep their initial values.
        FinalSQLstr = " SELECT top 1  balqty,Balqtyalt,Balqtysub,price " & _
         " from tb_stockledger where MasterCode1=" & ItemMasterCode & ""
        FinalSQLstr &= " and mastercode2 = " & MCMasterCode & " "
        ' Reports always cut off at RepDate. Voucher screens do so only when ShowInvBalTillVchDate
        ' is on, and otherwise take the latest balance regardless of date.
        If FromReport = False Then
            If ShowInvBalTillVchDate = True Then
                FinalSQLstr &= " and date <= " & FormatDateLiteral(RepDate, 0, False) & ""
            End If
        Else
            FinalSQLstr &= " and date <=  " & FormatDateLiteral(RepDate, 0, False) & ""
        End If
        FinalSQLstr &= " order by date desc "
        objRecordset = QueryExecutor.RunSqlQueryReturn(FinalSQLstr, 1)
        If objRecordset.RecordCount > 0 Then
            While Not objRecordset.EOF
                ' FormatNumber rounds to the configured decimals before storing, e.g. 12.3456 with
                ' QtyDec = 2 becomes 12.35.
                MSt.StkBalance = FormatNumber(objRecordset.Fields("balqty").Value, QtyDec)
                MSt.MainStkBalance = FormatNumber(objRecordset.Fields("balqty").Value, QtyDec)
                MSt.AltStkBalance = FormatNumber(objRecordset.Fields("Balqtyalt").Value, AltQtyDec)
                MSt.SubStkBalance = FormatNumber(objRecordset.Fields("Balqtysub").Value, SubUnitDec)
                objRecordset.MoveNext()
            End While
        End If
        ' When an existing voucher is being edited, its own trantype 1 lines for this item and
        ' location are already counted in the ledger balance. Subtracting them shows the stock
        ' available before this voucher. Example: ledger balqty 100 and this voucher's v145 sum 10
        ' give MainStkBalance 90.
        If CurrentVchcode <> 0 Then
            sqlstr = " select sum(v145) as Balqty,sum(v146) as Balqtyalt,sum(v147) as Balqtysub," & _
            "sum(v19) as price from tran2 where trantype = 1 and mastercode1 = " & ItemMasterCode & " and vchcode =  " & CurrentVchcode & " and " & _
             "mastercode2 = " & MCMasterCode & " "
            objRecordset = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            If objRecordset.RecordCount > 0 Then
                While Not objRecordset.EOF
                    ' SUM returns null when the voucher has no matching lines, so each column is
                    ' checked before subtracting; a null leaves that balance unchanged.
                    If Not IsDBNull(objRecordset.Fields("Balqty").Value) Then
                        MSt.StkBalance = MSt.StkBalance - objRecordset.Fields("balqty").Value
                    End If
                    If Not IsDBNull(objRecordset.Fields("Balqty").Value) Then
                        MSt.MainStkBalance = MSt.MainStkBalance - objRecordset.Fields("Balqty").Value

                    End If
                    If Not IsDBNull(objRecordset.Fields("Balqtyalt").Value) Then
                        MSt.AltStkBalance = MSt.AltStkBalance - objRecordset.Fields("Balqtyalt").Value
                    End If
                    If Not IsDBNull(objRecordset.Fields("Balqtysub").Value) Then
                        MSt.SubStkBalance = MSt.SubStkBalance - objRecordset.Fields("Balqtysub").Value

                    End If
                    ' The summed v19 price is stored in StkValue, but no returned field is set
                    ' from it.
                    If Not IsDBNull(objRecordset.Fields("price").Value) Then
                        StkValue = objRecordset.Fields("price").Value
                    End If
                    objRecordset.MoveNext()
                End While
            End If
        End If
        ' Effective balances start as copies of the plain balances. They only diverge for voucher
        ' types 12 and 13 with ShowEffectiveStkDurOrder enabled.
        MSt.MainEffectiveStkBalance = MSt.MainStkBalance
        MSt.AltEffectiveStkBalance = MSt.AltStkBalance
        MSt.SubEffectiveStkBalance = MSt.SubStkBalance

        ' Type 12 reference quantities reduce the effective balance and type 13 ones raise it,
        ' both excluding the current voucher. Example: balance 90, type 12 total 30, type 13 total
        ' 5 gives MainEffectiveStkBalance 65.
        If Vchtype = 12 Or Vchtype = 13 Then
            If InventorySettings.ShowEffectiveStkDurOrder Then
                sqlstr = "select sum(mqty) as mqty1,sum(aqty) as aqty1,sum(sqty) as sqty1 from "
                ' The inner query groups by refcode. For each reference, its subqueries sum every
                ' vchitemref row sharing that refcode, with no filter on vchtype, item or date.
                ' The outer query then adds these per-reference totals together.
                sqlstr &= " (select refcode "
                sqlstr &= " ,(select sum(mainqty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as mqty"
                sqlstr &= " ,(select sum(AltQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as aqty"
                sqlstr &= " ,(select sum(SubQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as sqty"
                sqlstr &= " from vchitemref where vchtype in (12) and vchcode <> " & CurrentVchcode & " "
                sqlstr &= " and ItemCode=" & ItemMasterCode & "  and MCCode=" & MCMasterCode & " "
                If FromReport = False Then
                    If ShowInvBalTillVchDate = True Then
                        sqlstr &= " and Dated <= " & FormatDateLiteral(RepDate, 0, False) & ""
                    End If
                Else
                    sqlstr &= " and Dated <=  " & FormatDateLiteral(RepDate, 0, False) & ""
                End If
                sqlstr &= " group by refcode)"
                objRecordset = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                ' An aggregate query returns one row even when nothing matches, with null sums.
                ' The null check on mqty1 guards all three columns.
                If objRecordset.RecordCount > 0 Then
                    If Not IsDBNull(objRecordset.Fields("mqty1").Value) Then
                        ' Each total is applied only when positive, so zero or negative sums leave
                        ' the effective balance as it is.
                        If objRecordset.Fields("mqty1").Value > 0 Then
                            MSt.MainEffectiveStkBalance = MSt.MainEffectiveStkBalance - objRecordset.Fields("mqty1").Value
                        End If
                        If objRecordset.Fields("aqty1").Value > 0 Then
                            MSt.AltEffectiveStkBalance = MSt.AltEffectiveStkBalance - objRecordset.Fields("aqty1").Value
                        End If
                        If objRecordset.Fields("sqty1").Value > 0 Then
                            MSt.SubEffectiveStkBalance = MSt.SubEffectiveStkBalance - objRecordset.Fields("sqty1").Value
                        End If
                    End If
                End If
                ' The same reference query, but for vchtype 13, is added back to the effective
                ' balances.
                sqlstr = "select sum(mqty) as mqty1,sum(aqty) as aqty1,sum(sqty) as sqty1 from "
                sqlstr &= " (select refcode "
                sqlstr &= " ,(select sum(mainqty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as mqty"
                sqlstr &= " ,(select sum(AltQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as aqty"
                sqlstr &= " ,(select sum(SubQty) from vchitemref as Vt where vt.refcode=vchitemref.refcode)  as sqty"
                sqlstr &= " from vchitemref where vchtype in (13) and vchcode <> " & CurrentVchcode & " "
                sqlstr &= " and ItemCode=" & ItemMasterCode & "  and MCCode=" & MCMasterCode & " "
                If FromReport = False Then
                    If ShowInvBalTillVchDate = True Then
                        sqlstr &= " and Dated <= " & FormatDateLiteral(RepDate, 0, False) & ""
                    End If
                Else
                    sqlstr &= " and Dated <=  " & FormatDateLiteral(RepDate, 0, False) & ""
                End If
                sqlstr &= " group by refcode)"
                objRecordset = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                If objRecordset.RecordCount > 0 Then
                    If Not IsDBNull(objRecordset.Fields("mqty1").Value) Then
                        If objRecordset.Fields("mqty1").Value > 0 Then
                            MSt.MainEffectiveStkBalance = MSt.MainEffectiveStkBalance + objRecordset.Fields("mqty1").Value
                        End If
                        If objRecordset.Fields("aqty1").Value > 0 Then
                            MSt.AltEffectiveStkBalance = MSt.AltEffectiveStkBalance + objRecordset.Fields("aqty1").Value
                        End If
                        If objRecordset.Fields("sqty1").Value > 0 Then
                            MSt.SubEffectiveStkBalance = MSt.SubEffectiveStkBalance + objRecordset.Fields("sqty1").Value
                        End If
                    End If
                End If
            End If

        End If
        ' The second location gets the same ledger lookup and current-voucher subtraction into the
        ' *2 fields. It gets no effective-balance adjustment, and the StkValue-style price lands
        ' in CurrentStkValue instead.
        If BothMC = True Then


            FinalSQLstr = " SELECT top 1  balqty,Balqtyalt,Balqtysub,price " & _
                                          " from tb_stockledger where MasterCode1=" & ItemMasterCode & ""
            FinalSQLstr &= " and mastercode2 = " & MCMasterCode2 & " "
            If FromReport = False Then
                If ShowInvBalTillVchDate = True Then
                    FinalSQLstr &= " and date <= " & FormatDateLiteral(RepDate, 0, False) & ""
                End If
            Else
                FinalSQLstr &= " and date <=  " & FormatDateLiteral(RepDate, 0, False) & ""
            End If
            FinalSQLstr &= " order by date desc "
            objRecordset = QueryExecutor.RunSqlQueryReturn(FinalSQLstr, 1)
            If objRecordset.RecordCount > 0 Then
                While Not objRecordset.EOF
                    MSt.StkBalance2 = FormatNumber(objRecordset.Fields("balqty").Value, QtyDec)
                    MSt.MainStkBalance2 = FormatNumber(objRecordset.Fields("balqty").Value, QtyDec)
                    MSt.AltStkBalance2 = FormatNumber(objRecordset.Fields("Balqtyalt").Value, AltQtyDec)
                    MSt.SubStkBalance2 = FormatNumber(objRecordset.Fields("Balqtysub").Value, SubUnitDec)
                    objRecordset.MoveNext()
                End While
            End If
            ' Uses the same CurrentVchcode as the first location, so the voucher's lines for
            ' MCMasterCode2 are removed from the second balance.
            If CurrentVchcode <> 0 Then
                sqlstr = " select sum(v145) as Balqty,sum(v146) as Balqtyalt,sum(v147) as Balqtysub," & _
                "sum(v19) as price from tran2 where trantype = 1 and mastercode1 = " & ItemMasterCode & " and vchcode =  " & CurrentVchcode & " and " & _
                 "mastercode2 = " & MCMasterCode2 & " "
                objRecordset = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
                If objRecordset.RecordCount > 0 Then
                    While Not objRecordset.EOF
                        If Not IsDBNull(objRecordset.Fields("Balqty").Value) Then
                            MSt.StkBalance2 = MSt.StkBalance2 - objRecordset.Fields("balqty").Value
                        End If
                        If Not IsDBNull(objRecordset.Fields("Balqty").Value) Then
                            MSt.MainStkBalance2 = MSt.MainStkBalance2 - objRecordset.Fields("Balqty").Value
                        End If
                        If Not IsDBNull(objRecordset.Fields("Balqtyalt").Value) Then
                            MSt.AltStkBalance2 = MSt.AltStkBalance2 - objRecordset.Fields("Balqtyalt").Value
                        End If
                        If Not IsDBNull(objRecordset.Fields("Balqtysub").Value) Then
                            MSt.SubStkBalance2 = MSt.SubStkBalance2 - objRecordset.Fields("Balqtysub").Value
                        End If
                        If Not IsDBNull(objRecordset.Fields("price").Value) Then
                            CurrentStkValue = objRecordset.Fields("price").Value
                        End If
                        objRecordset.MoveNext()
                    End While
                End If
            End If
        End If
        ' The text layout depends on which unit names match. If all three match, only the main
        ' unit is shown. If alt equals sub but differs from main, main and alt are shown. If main
        ' differs from sub, all three are shown. If main equals sub while alt differs, no branch
        ' matches and the text is left unset.
        If MainUnitName = AltUnitName And MainUnitName = _SubUnitName Then
            ' Only this single-location, same-unit case can include the effective balance in the
            ' text. Every other layout shows just the ledger-based balances.
            If Not BothMC Then
                If (Vchtype = 12 Or Vchtype = 13) And InventorySettings.ShowEffectiveStkDurOrder Then
                    MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & " ; Effective " & FormatNumber(MSt.MainEffectiveStkBalance, QtyDec) & " " & MainUnitName & ")"
                Else
                    MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & ")"
                End If
            End If
            ' With two locations, both bracketed groups are concatenated and use the first item's
            ' unit names for both.
            If BothMC Then
                MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & ")" & _
                "( " & McName2 & " : " & FormatNumber(MSt.MainStkBalance2, QtyDec) & " " & MainUnitName & ")"
            End If
        ElseIf MainUnitName <> AltUnitName And AltUnitName = _SubUnitName Then
            If Not BothMC Then
                MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance, AltQtyDec) & " " & AltUnitName & ")"
            End If
            If BothMC Then
                MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance, AltQtyDec) & " " & AltUnitName & ")" & _
                "( " & McName2 & " : " & FormatNumber(MSt.MainStkBalance2, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance2, AltQtyDec) & " " & AltUnitName & ")"
            End If

        ElseIf MainUnitName <> _SubUnitName Then
            ' The sub unit is shown alongside main and alt. This covers main differing from sub,
            ' including when alt equals main.
            If Not BothMC Then
                MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance, AltQtyDec) & " " & AltUnitName & " " & FormatNumber(MSt.SubStkBalance, SubUnitDec) & " " & _SubUnitName & ")"
            End If
            If BothMC Then
                MSt.StkBalanceString = "( " & MCName & " : " & FormatNumber(MSt.MainStkBalance, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance, AltQtyDec) & " " & AltUnitName & " " & FormatNumber(MSt.SubStkBalance, SubUnitDec) & " " & _SubUnitName & ")" & _
                "( " & McName2 & " : " & FormatNumber(MSt.MainStkBalance2, QtyDec) & " " & MainUnitName & " " & FormatNumber(MSt.AltStkBalance2, AltQtyDec) & " " & AltUnitName & " " & FormatNumber(MSt.SubStkBalance2, SubUnitDec) & " " & _SubUnitName & ")"
            End If
        End If

' Reached both after normal completion and after any error, so MSt is always returned from here.
Errorhandler:
        Return MSt
    End Function

End Class
