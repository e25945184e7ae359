' Works out the starting MRP, sale price and related price values for one item and one party,
' driven by switches in a configuration row. The single method builds each SQL statement as text,
' runs it through the shared recordsets Recordset2 and BackupRecordset, and copies fields of the
' newest matching price row into a UdtParameterPrice result. Recordset2 holds the configuration
' row and is read again inside the party-wise branch, so it must stay open for the whole call;
' BackupRecordset is closed and reopened for each lookup. Party-wise pricing tries up to four rule
' tiers in order and stops at the first tier that returns a row.
Partial Public Class NewMasterService


    ''' <summary>
    ''' Returns the caller's MRP and ListPrice unchanged unless a configured pricing mode finds a
    ''' stored row that replaces them. Param1 to Param12 and UBCBatch narrow the match: a blank or
    ''' whitespace-only value is left out of the filter instead of matching empty columns, except
    ''' where an ApplyOn value picks one parameter. VchDated bounds the lookup only when date-wise
    ''' pricing is switched on. Vch_SalePrice chooses which stored column feeds SalePrice in the
    ''' item-master mode. Assignments to LoadParameterSalePrice set fields of the returned value, so
    ''' the last assignment before End Function wins.
    ''' </summary>
    Public Function LoadParameterSalePrice(ByVal PartyCode As Int64, ByVal ItemCode As Int64, ByVal VchDated As Date, ByVal VchType As Int64, ByVal RecType As Int64, ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal MRP As Double = 0, Optional ByVal ListPrice As Double = 0, Optional ByVal Vch_SalePrice As Integer = 0, Optional ByVal UBCBatch As String = "", Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As UdtParameterPrice
        Dim Str As String
        Dim ts_DateWise As Boolean
        ' Defaults come first so that every early exit (no configuration row, a mode with no
        ' steps, no matching price row) still returns the caller's MRP and ListPrice with zero
        ' alternate and sub prices.
        LoadParameterSalePrice.MRP = MRP
        LoadParameterSalePrice.SalePrice = ListPrice
        LoadParameterSalePrice.AltPrice = 0
        LoadParameterSalePrice.SubPrice = 0
        ' The compound discount and markup fields start as the text "0"; a stored party-wise row
        ' copies its CompDiscount and CompMarkup values into them only when those convert to a
        ' nonzero number.
        LoadParameterSalePrice.Compound_Discount = "0"
        LoadParameterSalePrice.Compound_Markup = "0"
        'SP_DefItemMaster,SP_PartyItemWise,SP_SamePartySameItem,SP_AnyPartySameItem,SP_MultiPriceList
        Str = "SELECT B34 as DateWisePricing,B59 as SP_DefItemMaster,B60 as SP_PartyItemWise,B61 as SP_SamePartySameItem,B62 as SP_AnyPartySameItem,B63 as SP_MultiPriceList"
        Str = Str & ",B69 as SDis_DefItemMaster,B70 as SDis_SamePartySameItem,B71 as SDis_AnyPartySameItem,B72 as SDis_PartyItemWise"
        Str = Str & ",B77 as SMark_DefItemMaster,B78 as SMark_SamePartySameItem,B79 as SMark_AnyPartySameItem,B80 as SMark_PartyItemWise"
        ' The method branches on DateWisePricing and the SP_ switches of this configuration row,
        ' fetched through Connection2; every price table below is read through CompanyConnection
        ' instead.
        Str = Str & " FROM Configuration2 where masterCode = 6 and MasterType = 6 "

        ' State 1 is the open state in ADODB; closing first lets the shared recordset be reopened
        ' with new SQL. Recordset2 is not closed again in this method, because the party-wise
        ' tiers keep reading its DateWisePricing field.
        If Recordset2.State = 1 Then Recordset2.Close()
        Recordset2.Open(Str, Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        ' With no configuration row the function falls through to End Function and returns the
        ' defaults set above.
        If Recordset2.RecordCount > 0 Then
            ' This copy of the date-wise flag is used only by the item-master branch; the
            ' party-wise branch reads the DateWisePricing field from Recordset2 each time instead.
            ts_DateWise = Recordset2.Fields("DateWisePricing").Value
            ' The SP_ switches are tested as an ElseIf chain in a fixed priority order, so if
            ' several are set only the first true one takes effect: item master, then same party
            ' same item, then party item wise, then any party same item, then multi price list.
            ' The same-party-same-item branch and the last two branches contain no steps, so
            ' choosing any of them returns the defaults.
            If Recordset2.Fields("SP_DefItemMaster").Value = True Then
                ' Item-master pricing looks something up only when date-wise pricing is on;
                ' otherwise the caller's MRP and ListPrice are returned as they came.
                If ts_DateWise = True Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    ' Takes the newest DateWisePriceStracture row for this item with Type 4 whose
                    ' Dated is on or before the voucher date; FormatDateLiteral supplies the date
                    ' text spliced into the SQL.
                    Str = "SELECT top 1 v1,v2,v3,v4 FROM DateWisePriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & ""
                    Str = Str & " and ItemCode = " & ItemCode & "  and Type = 4 "
                    ' Each parameter filter is added only when the argument has non-space text, so
                    ' blanks widen the match. For example Param1 = "Red" with every other argument
                    ' blank adds a single condition on Parameter1, and any row for the item with
                    ' that Parameter1 qualifies whatever its other parameter columns hold.
                    If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 = " & KP_StringValue(Param1) & " "
                    If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 = " & KP_StringValue(Param2) & " "
                    If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 = " & KP_StringValue(Param3) & " "
                    If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 = " & KP_StringValue(Param4) & " "
                    If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 = " & KP_StringValue(Param5) & " "
                    If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                    If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                    If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                    If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                    If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                    If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                    If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                    ' The batch code is filtered the same way as the parameters; it takes part
                    ' only in this item-master lookup, not in the party-wise tiers.
                    If Len(Trim(UBCBatch)) > 0 Then Str = Str & " and UBCBatch = " & KP_StringValue(UBCBatch) & " "
                    ' Descending date order together with top 1 makes the query return the most
                    ' recent row on or before the voucher date.
                    Str = Str & " order by dated desc "

                    ' This lookup opens a keyset cursor, where the party-wise lookups open dynamic
                    ' ones; in both cases only the first row is read.
                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        ' v1 replaces MRP whenever a row is found, even when it is zero, unlike
                        ' the party-wise tiers which skip zero values.
                        LoadParameterSalePrice.MRP = BackupRecordset.Fields("v1").Value
                        ' Vch_SalePrice picks the stored column: 0 takes v2, 1 takes v3, and 2, 3
                        ' or -10 all take v4. For example Vch_SalePrice = 1 with v3 = 95 returns
                        ' SalePrice 95.
                        If Vch_SalePrice = 0 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("v2").Value
                        If Vch_SalePrice = 1 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("v3").Value
                        If Vch_SalePrice = 2 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("v4").Value
                        If Vch_SalePrice = 3 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("v4").Value
                        ' Any other Vch_SalePrice, such as 5, matches none of these tests and
                        ' leaves SalePrice at the ListPrice passed in, while MRP still takes v1.
                        If Vch_SalePrice = -10 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("v4").Value
                    End If
                End If
            ElseIf Recordset2.Fields("SP_SamePartySameItem").Value = True Then
                'nochange
            ElseIf Recordset2.Fields("SP_PartyItemWise").Value = True Then
                ' Party-item-wise mode tries four rule tiers in order, each stored in
                ' PartyPriceStracture under its own Type: 5 keys on ItemCode and PartyCode, 6 on
                ' ItemCode and the PartyGrp values from
                ' MasterData.MasterCode2ParGrpCode(PartyCode), 7 on ItemGrp from
                ' MasterCode2ParGrpCode(ItemCode) and PartyCode, 8 on both of those group values.
                ' Each tier first reads ApplyOn from its newest rule to decide which parameter
                ' columns to match, then fetches the full row. Level holds that ApplyOn number for
                ' tiers 5 and 6.
                Dim Level As Integer
                Dim FindPartyPrice As Boolean
                ' FindPartyPrice is declared without an initializer just above, so it is False
                ' here and the Type 5 tier always runs; the same test guards each later tier so
                ' that the first tier to find a row ends the search.
                If FindPartyPrice = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' When date-wise pricing is off the rule lookup ignores VchDated and takes the
                    ' newest rule by Dated; when it is on, only rules dated on or before the
                    ' voucher date are considered.
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' This first tier is keyed on the exact ItemCode and PartyCode, with
                        ' VchType fixed at 9 and Type at 5.
                        Str = Str & " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 9 & " And Type = 5"
                        Str = Str & " order by Dated desc"
                    Else
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        Str = Str & " and VchType = " & 9 & " and Type =5 "
                        Str = Str & " order by Dated desc "
                    End If


                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                    ' Assigning Nothing to an Integer sets it to 0, the value that means "match
                    ' every non-blank parameter" in the next query.
                    Level = Nothing
                    If BackupRecordset.RecordCount > 0 Then
                        ' A missing rule or an ApplyOn of zero leaves Level at 0; any other
                        ' ApplyOn number becomes the single parameter position to match, e.g.
                        ' ApplyOn 3 makes the next query compare Parameter3 only. CDbl is applied
                        ' before the comparison, so the column must hold something convertible to
                        ' a number.
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then Level = BackupRecordset.Fields("ApplyOn").Value
                    End If

                    ' The ApplyOn value has been copied into Level, so the recordset can be closed
                    ' before being reopened for the full row.
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' Second query of the tier: the same item, party, VchType and Type filters,
                    ' plus parameter filters shaped by Level, returning every column of the newest
                    ' match.
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 9 & " And Type = 5"
                        ' Level 0 adds one condition per non-blank argument, so a stored row must
                        ' agree with every parameter the caller supplied.
                        If Level = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 = " & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 = " & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 = " & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 = " & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 = " & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' A nonzero Level adds exactly one condition, for the matching
                            ' parameter position, and adds it without the blank check, so an empty
                            ' argument is still compared against that column. A Level outside 1 to
                            ' 9 and the three named constants adds no parameter condition, leaving
                            ' only the item and party filters.
                            If Level = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Level = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Level = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Level = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Level = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Level = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Level = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Level = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Level = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Level = PURCHASE_RETURN Then
                                ' Positions 10 to 12 are chosen by comparing Level with the named
                                ' constants PURCHASE_RETURN, MATERIAL_ISSUE and SALE_ORDER rather
                                ' than with literal numbers; an ApplyOn equal to one of those
                                ' constants selects Parameter10, Parameter11 or Parameter12
                                ' respectively.
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Level = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Level = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If
                        ' Only the newest matching rule by Dated is taken, with no upper date
                        ' bound in this non-date-wise form.
                        Str = Str & " order by Dated desc"
                    Else

                        ' The date-wise form repeats the same filters with the Dated bound added,
                        ' so a rule dated after VchDated is ignored even if it is the newest.
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        Str = Str & " and VchType = " & 9 & " and Type =5 "

                        ' Same Level handling as the non-date-wise branch; the two copies have to
                        ' be kept in step whenever a parameter position is added or changed.
                        If Level = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 = " & KP_StringValue(Param1) & "  "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 = " & KP_StringValue(Param2) & "  "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 = " & KP_StringValue(Param3) & "  "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 = " & KP_StringValue(Param4) & "  "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 = " & KP_StringValue(Param5) & "  "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If Level = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Level = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Level = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Level = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Level = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Level = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Level = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Level = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Level = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Level = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Level = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Level = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If
                        Str = Str & " order by Dated desc "

                    End If
                    ' Runs the tier's full-row query; whether it returns a row decides if the
                    ' later tiers are tried.
                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' A found row ends the search even if all its price fields are zero, because
                    ' FindPartyPrice is set before any field is checked; in that case the defaults
                    ' stay in place.
                    If BackupRecordset.RecordCount > 0 Then
                        FindPartyPrice = True


                        ' Each field overrides the result only when it converts to a nonzero
                        ' number, so a rule can set some values and leave the rest. For example a
                        ' row with MRP 120 and SalePrice 0 returns MRP 120 and keeps SalePrice at
                        ' the ListPrice argument.
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterSalePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterSalePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterSalePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        ' CDbl is used only for the zero test on the discount and markup columns;
                        ' the value copied is the raw field, not the converted number.
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterSalePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterSalePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value

                    End If
                End If
                ' Second tier, Type 6: the exact item with the party's group values; it runs only
                ' when the Type 5 tier found no row.
                If FindPartyPrice = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' The result of MasterData.MasterCode2ParGrpCode(PartyCode) is spliced
                        ' into an IN list, so a rule whose PartyGrp equals any value in that list
                        ' can match.
                        Str = Str & " where ItemCode = " & ItemCode & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 9 & " And Type = 6"
                        Str = Str & " order by Dated desc"
                    Else
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        Str = Str & " and VchType = " & 9 & " and Type =6 "
                        Str = Str & " order by Dated desc "
                    End If


                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' Level is reset to 0 so an ApplyOn left over from the Type 5 tier cannot
                    ' carry into this tier when no Type 6 rule exists.
                    Level = Nothing
                    If BackupRecordset.RecordCount > 0 Then
                        ' A nonzero ApplyOn from the Type 6 rule becomes the single parameter
                        ' position for the full-row query.
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then Level = BackupRecordset.Fields("ApplyOn").Value
                    End If
                    ' Closed again so the full-row query can reuse the shared recordset.
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' Full-row Type 6 query, mirroring the Type 5 tier but filtering PartyGrp
                    ' instead of PartyCode.
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        Str = Str & " and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =6 "
                        ' Level 0 means every non-blank argument must match, as in the first tier.
                        If Level = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' A nonzero Level from the Type 6 rule restricts the match to that one
                            ' parameter column, compared even when the argument is blank.
                            If Level = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Level = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Level = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Level = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Level = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Level = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Level = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Level = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Level = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Level = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Level = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Level = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        ' Newest Type 6 row by Dated, with no date bound in this form.
                        Str = Str & " order by Dated desc"
                    Else
                        ' Date-wise variant of the Type 6 lookup, adding the Dated bound on top of
                        ' the same group and item filters.
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        Str = Str & " and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =6 "
                        ' Same parameter shaping as the non-date-wise Type 6 query, keyed on the
                        ' Level read from the Type 6 rule.
                        If Level = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If Level = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Level = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Level = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Level = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Level = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Level = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Level = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Level = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Level = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Level = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Level = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Level = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        Str = Str & " order by Dated desc"
                    End If
                    ' Runs the Type 6 full-row query on the shared recordset.
                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' Setting FindPartyPrice here skips the Type 7 and Type 8 tiers.
                    If BackupRecordset.RecordCount > 0 Then
                        FindPartyPrice = True


                        ' Same nonzero-only copy as the Type 5 tier; since no earlier tier found a
                        ' row, any zero column leaves the default from the start of the method.
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterSalePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterSalePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterSalePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterSalePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterSalePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value

                    End If
                End If
                ' Third tier, Type 7: the item's group value with this exact party, tried only
                ' when neither earlier tier found a row.
                If FindPartyPrice = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' ItemGrp is compared with = to
                        ' MasterData.MasterCode2ParGrpCode(ItemCode), so that call must yield a
                        ' single value here, while PartyCode sits in an IN list holding just that
                        ' one code.
                        Str = Str & " where ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & "  ) And VchType = " & 9 & " And Type = 7"
                        Str = Str & " order by Dated desc"
                    Else
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & "  ) "
                        Str = Str & " and VchType = " & 9 & " and Type =7 "
                        Str = Str & " order by Dated desc "
                    End If


                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                    ' Despite its name, ItemGrp holds the Type 7 rule's ApplyOn number, in the
                    ' same role Level plays in the earlier tiers.
                    Dim ItemGrp As Integer
                    ' Setting it to Nothing gives 0, so with no Type 7 rule the full-row query
                    ' matches every non-blank parameter.
                    ItemGrp = Nothing
                    If BackupRecordset.RecordCount > 0 Then
                        ' A nonzero ApplyOn becomes the single parameter position to match; zero
                        ' keeps the all-parameter match.
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then ItemGrp = BackupRecordset.Fields("ApplyOn").Value
                    End If
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' Full-row Type 7 query: exact PartyCode, the item's group value, and
                    ' parameter filters chosen by ItemGrp.
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where PartyCode in (" & PartyCode & "  )  "
                        Str = Str & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 9 & " and Type =7 "
                        ' ItemGrp 0 adds a condition for every non-blank argument.
                        If ItemGrp = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' A nonzero ItemGrp compares just one parameter column, including when
                            ' that argument is blank; values outside the listed positions add no
                            ' parameter condition.
                            If ItemGrp = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf ItemGrp = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf ItemGrp = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf ItemGrp = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf ItemGrp = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf ItemGrp = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf ItemGrp = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf ItemGrp = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf ItemGrp = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf ItemGrp = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf ItemGrp = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf ItemGrp = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        Str = Str & " order by Dated desc"
                    Else
                        ' Date-wise Type 7 query with the same filters plus the Dated bound.
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyCode in (" & PartyCode & "  )  "
                        Str = Str & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 9 & " and Type =7 "
                        ' Parameter shaping identical to the non-date-wise Type 7 query above.
                        If ItemGrp = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If ItemGrp = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf ItemGrp = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf ItemGrp = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf ItemGrp = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf ItemGrp = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf ItemGrp = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf ItemGrp = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf ItemGrp = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf ItemGrp = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf ItemGrp = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf ItemGrp = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf ItemGrp = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        Str = Str & " order by Dated desc"
                    End If

                    ' Runs the Type 7 full-row query.
                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' A row here sets FindPartyPrice so the Type 8 tier is skipped.
                    If BackupRecordset.RecordCount > 0 Then
                        FindPartyPrice = True

                        ' Nonzero-only copy again; AltPrice and SubPrice stay 0 unless this row
                        ' carries nonzero values for them.
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterSalePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterSalePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterSalePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterSalePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterSalePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value

                    End If
                End If
                ' Last tier, Type 8: both the item's group value and the party's group values. If
                ' it also finds nothing, the defaults set at the start are returned.
                If FindPartyPrice = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Party group values go into an IN list and the item group value into an
                        ' equality test, combining the keys of tiers 6 and 7.
                        Str = Str & " where ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 9 & " And Type = 8"
                        Str = Str & " order by Dated desc"
                    Else
                        Str = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        Str = Str & " and VchType = " & 9 & " and Type =8 "
                        Str = Str & " order by Dated desc "
                    End If


                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)

                    ' Val holds the Type 8 rule's ApplyOn number; as a local it hides the Visual
                    ' Basic Val conversion function inside this block.
                    Dim Val As Integer
                    Val = Nothing
                    If BackupRecordset.RecordCount > 0 Then
                        ' Zero or missing ApplyOn leaves Val at 0, meaning all non-blank
                        ' parameters are matched.
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then Val = BackupRecordset.Fields("ApplyOn").Value
                    End If
                    ' Closed before the full-row query reopens the shared recordset.
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' Full-row Type 8 query filtered on both group values.
                    If Recordset2.Fields("DateWisePricing").Value = False Then
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        Str = Str & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 9 & " and Type =8 "
                        ' Val 0 adds a condition for each non-blank argument, as in the other
                        ' tiers.
                        If Val = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' A nonzero Val compares a single parameter column, chosen the same
                            ' way as Level and ItemGrp above.
                            If Val = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Val = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Val = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Val = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Val = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Val = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Val = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Val = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Val = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Val = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Val = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Val = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        Str = Str & " order by Dated desc"
                    Else
                        ' Date-wise Type 8 query with the Dated bound added.
                        Str = "SELECT top 1 *  FROM PartyPriceStracture "
                        Str = Str & " where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        Str = Str & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 9 & " and Type =8 "
                        ' Same parameter shaping as the non-date-wise Type 8 query.
                        If Val = 0 Then
                            If Len(Trim(Param1)) > 0 Then Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            If Len(Trim(Param2)) > 0 Then Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            If Len(Trim(Param3)) > 0 Then Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            If Len(Trim(Param4)) > 0 Then Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            If Len(Trim(Param5)) > 0 Then Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            If Len(Trim(Param6)) > 0 Then Str = Str & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then Str = Str & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then Str = Str & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then Str = Str & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then Str = Str & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then Str = Str & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then Str = Str & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If Val = 1 Then
                                Str = Str & " and Parameter1 =" & KP_StringValue(Param1) & " "
                            ElseIf Val = 2 Then
                                Str = Str & " and Parameter2 =" & KP_StringValue(Param2) & " "
                            ElseIf Val = 3 Then
                                Str = Str & " and Parameter3 =" & KP_StringValue(Param3) & " "
                            ElseIf Val = 4 Then
                                Str = Str & " and Parameter4 =" & KP_StringValue(Param4) & " "
                            ElseIf Val = 5 Then
                                Str = Str & " and Parameter5 =" & KP_StringValue(Param5) & " "
                            ElseIf Val = 6 Then
                                Str = Str & " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf Val = 7 Then
                                Str = Str & " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf Val = 8 Then
                                Str = Str & " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf Val = 9 Then
                                Str = Str & " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf Val = PURCHASE_RETURN Then
                                Str = Str & " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf Val = MATERIAL_ISSUE Then
                                Str = Str & " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf Val = SALE_ORDER Then
                                Str = Str & " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If
                        End If
                        Str = Str & " order by Dated desc"
                    End If
                    ' Runs the last full-row query; its outcome is the final chance to replace the
                    ' defaults.
                    BackupRecordset.Open(Str, CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    ' FindPartyPrice is set for consistency with the other tiers; nothing after
                    ' this block reads it.
                    If BackupRecordset.RecordCount > 0 Then
                        FindPartyPrice = True

                        ' Nonzero fields of the Type 8 row replace the defaults; zero fields leave
                        ' the caller's MRP and ListPrice and the zero alternate and sub prices as
                        ' returned values.
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterSalePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterSalePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterSalePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterSalePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterSalePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterSalePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value

                    End If
                End If

            ElseIf Recordset2.Fields("SP_AnyPartySameItem").Value = True Then
            ElseIf Recordset2.Fields("SP_MultiPriceList").Value = True Then
            End If
        End If
    End Function
End Class
