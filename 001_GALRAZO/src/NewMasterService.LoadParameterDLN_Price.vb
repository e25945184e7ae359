' Resolves prices for one party and item by reading two Configuration2 flags and then trying up to
' four PartyPriceStracture lookups in a fixed order: party with item (Type 5), party group with
' item (Type 6), party with item group (Type 7), and party group with item group (Type 8). The
' first tier whose full-row query returns a row ends the search through the shared FoundPrice
' flag, and that row's nonzero prices overwrite defaults seeded from the caller's MRP and
' ListPrice. Each tier runs two queries in order: the first reads ApplyOn from its most recently
' dated rule to pick which Parameter columns must match, and the second fetches the full row under
' those filters. The date-wise setting decides whether rules dated after the voucher date are
' excluded. All queries share the DatabaseHandles cache and backup recordsets, which are closed
' before each reuse.
Imports ADODB

Partial Public Class NewMasterService
    ''' <summary>
    ''' Returns a UdtParameterPrice built from seeded defaults plus the first matching rule. Param1
    ''' to Param5 are required and rewritten inside the method; VB.NET passes them ByVal by default,
    ''' so the caller's strings are unchanged. Param6 to Param12 default to empty strings, and an
    ''' empty or whitespace-only argument adds no filter in the all-parameters mode. If party-wise
    ''' pricing is off in Configuration2, or its row is missing, no price table is read and the
    ''' caller's MRP and ListPrice come back with zero alternate and sub prices.
    ''' </summary>
    Public Function LoadParameterDLN_Price(PartyCode As Long, ItemCode As Long, _
                                        VchDated As Date, VchType As Long, _
                                        RecType As Long, _
                                        Param1 As String, _
                                     Param2 As String, _
                                     Param3 As String, _
                                     Param4 As String, _
                                     Param5 As String, _
                                     Optional MRP As Double = 0, _
                                     Optional ListPrice As Double = 0, _
                                     Optional Param6 As String = "", _
                                     Optional Param7 As String = "", _
                                     Optional Param8 As String = "", _
                                     Optional Param9 As String = "", _
                                     Optional Param10 As String = "", _
                                     Optional Param11 As String = "", _
                                     Optional Param12 As String = "") As UdtParameterPrice

        ' Seed the result so every path returns a complete answer. MRP and SalePrice start from
        ' the caller's values and are replaced later only by nonzero database values, so a caller
        ' passing MRP 120 and ListPrice 100 gets exactly 120 and 100 back when no tier matches or
        ' when the matching rule stores zeros in those columns.
        LoadParameterDLN_Price.MRP = MRP
        LoadParameterDLN_Price.SalePrice = ListPrice
        LoadParameterDLN_Price.AltPrice = 0
        LoadParameterDLN_Price.SubPrice = 0
        ' Compound discount and markup are held as strings starting at "0"; when a rule is found
        ' they are taken from CompDiscount and CompMarkup with no zero check, unlike the numeric
        ' prices above.
        LoadParameterDLN_Price.Compound_Discount = "0"
        LoadParameterDLN_Price.Compound_Markup = "0"
        LoadParameterDLN_Price.SaleManCommison = ""

        ' Doubling each apostrophe lets Param1 to Param5 sit inside the single-quoted literals
        ' built below; a value such as 5'x3' becomes 5''x3'' in the SQL text. Param6 to Param12
        ' are not treated here: they are passed through KP_StringValue where used, and the code
        ' adds no quotes of its own around them, so their literal form comes from that call.
        Param1 = Replace(Param1, "'", "''")
        Param2 = Replace(Param2, "'", "''")
        Param3 = Replace(Param3, "'", "''")
        Param4 = Replace(Param4, "'", "''")
        Param5 = Replace(Param5, "'", "''")

        ' Stays False when the configuration row is absent, which makes every tier ignore the
        ' voucher date and take the most recently dated rule outright.
        Dim m_DateWisePricing As Boolean

        ' Date-wise pricing lives in column B34 of the Configuration2 row with masterCode 6 and
        ' MasterType 6; it is read before anything else because every price query below changes
        ' shape on it.
        Dim strSql = "SELECT B34 as DateWisePricing FROM Configuration2 where masterCode = 6 and MasterType = 6 "

        ' Shared across the four tiers: each tier runs only while this is still False and sets it
        ' True once its full-row query returns a row, which is what gives the narrower tiers
        ' precedence over the broader ones.
        Dim FoundPrice As Boolean
        FoundPrice = False
        ' State 1 is ADO's open state. The shared cache recordset may still be open from earlier
        ' use, and opening an already open recordset raises an error, so it is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        ' A positive RecordCount is taken as proof that the configuration row exists; only then is
        ' the field read.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' The field value is assigned straight to the Boolean, relying on VB's implicit
            ' conversion of the stored flag.
            m_DateWisePricing = DatabaseHandles.CacheRecordset.Fields("DateWisePricing").Value
        End If

        ' Second configuration read, from the MasterType 5 row: B17 switches the whole party-wise
        ' search on or off. The same cache recordset is reused, which is safe because the
        ' date-wise flag has already been copied into a local.
        strSql = "SELECT B17 as EnablePartyWise,V22 as PriceStrucMode FROM Configuration2 where masterCode = 6 and MasterType = 5 "

        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(strSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        ' Without this row the method skips every tier and returns the seeded defaults.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' Everything below runs only when EnablePartyWise is True; if it is False the method
            ' falls straight through to the return.
            If DatabaseHandles.CacheRecordset.Fields("EnablePartyWise").Value = True Then
                If FoundPrice = False Then
                    '*******************************************
                    '1> Partywise & Itemwise
                    '*******************************************

                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    ' Step one of tier 1 reads only ApplyOn from the newest Type 5 rule for this
                    ' item and party. Without date-wise pricing the newest rule is taken
                    ' regardless of the voucher date, so a rule dated after the voucher still
                    ' decides the mode.
                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' ItemCode and PartyCode are Long values concatenated as bare numbers and
                        ' need no quoting; MATERIAL_ISSUE fixes the voucher type the rule must be
                        ' stored under.
                        strSql = strSql + " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & MATERIAL_ISSUE & " And Type = 5"
                        strSql = strSql + " order by Dated desc"
                    Else
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' With date-wise pricing a rule counts only if dated on or before the
                        ' voucher date. With rules dated day 10 and day 20 and a voucher on day
                        ' 15, the Dated <= bound drops the day 20 rule and the descending order
                        ' picks day 10. FormatDateLiteral turns VchDated into the date text
                        ' spliced into the SQL.
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        strSql = strSql + " and VchType = " + MATERIAL_ISSUE.ToString + " and Type =5 "
                        strSql = strSql + " order by Dated desc "
                    End If

                    ' PartyPriceStracture reads all go through the backup connection and
                    ' recordset, keeping them apart from the cache recordset used for
                    ' configuration.
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' ApplyOn picks the matching mode for this tier: 0 means match every supplied
                    ' parameter, and each other handled value names the one Parameter column to
                    ' match. It starts at 0 so a missing rule or a stored 0 both lead to the
                    ' all-parameters mode.
                    Dim intFieldParApplyon As Integer
                    intFieldParApplyon = 0
                    ' When this query finds no rule, the full-row query below cannot find one
                    ' either, because it carries the same base filters plus possibly more; the
                    ' mode left at 0 is then harmless.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        ' CDbl makes the test numeric before the nonzero value is stored in the
                        ' Integer.
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) <> 0 Then intFieldParApplyon = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value

                    End If

                    ' ApplyOn has been copied out, so the recordset is closed before the full-row
                    ' query reuses it.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    ' Step two fetches the whole rule row. Its base filters repeat those of the
                    ' ApplyOn query so the row belongs to the same tier, party, item and voucher
                    ' type.
                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        strSql = strSql + " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & MATERIAL_ISSUE & " And Type = 5"
                        ' Mode 0: every argument with visible text becomes an equality filter, and
                        ' blank or whitespace-only ones are skipped. For example Param1 "A",
                        ' Param2 " " and Param3 "B" add Parameter1='A' and Parameter3='B', leaving
                        ' Parameter2 free to hold anything.
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            ' Parameters 6 to 12 take their literal from KP_StringValue instead of
                            ' inline quotes; the blank test still runs on the raw argument.
                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            ' Single-column modes: ApplyOn 1 to 9 match only Parameter1 to
                            ' Parameter9, ignoring every other argument. Here the chosen column is
                            ' compared even when its argument is blank, so ApplyOn 2 with Param2
                            ' "" adds Parameter2=''.
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            ' Parameter10 to Parameter12 are chosen by comparing ApplyOn with the
                            ' constants PURCHASE_RETURN, MATERIAL_ISSUE and SALE_ORDER, so the
                            ' ApplyOn stored for those columns must equal those constants. An
                            ' ApplyOn that matches no branch adds no parameter filter at all.
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        ' TOP 1 with descending Dated returns the newest rule that passes every
                        ' filter; which of several rules sharing one Dated value comes back is
                        ' left to the database.
                        strSql = strSql + " order by Dated desc"
                    Else
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-wise version of the same fetch: the Dated <= bound joins the base
                        ' filters, and the parameter filters that follow are the same as in the
                        ' branch above.
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        strSql = strSql + " and VchType = " + MATERIAL_ISSUE.ToString + " and Type =5 "
                        ' The mode came from the newest qualifying rule, but this query may settle
                        ' on an older rule when the newest one fails the parameter filters; that
                        ' older rule is then read under the newer rule's mode.
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc "
                    End If

                    ' Runs the tier 1 fetch. The recordset stays open after its values are read;
                    ' the next tier's close step, or the next call, closes it.
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' A row here ends the search: FoundPrice blocks tiers 2 to 4, and the row's
                    ' values overwrite the seeded result.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        FoundPrice = True
                        ' Zero in a price column means not set, so each numeric price is copied
                        ' only when CDbl gives nonzero. A caller MRP of 120 with a stored MRP of 0
                        ' and SalePrice of 95 yields MRP 120 and SalePrice 95, while AltPrice and
                        ' SubPrice stay 0 when their columns hold 0.
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterDLN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterDLN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterDLN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterDLN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        ' Discount and markup are copied whatever they hold, replacing the "0"
                        ' seeds.
                        LoadParameterDLN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterDLN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        ' Salesman commission comes back as an empty string on every path,
                        ' whichever tier matches.
                        LoadParameterDLN_Price.SaleManCommison = ""

                    End If

                End If
                '*************************************************
                '2> Partygroupwise & Itemwise
                '*************************************************
                If FoundPrice = False Then

                    ' Tier 2 repeats the two-step lookup for Type 6 rules keyed by party group
                    ' instead of party, and is reached only when tier 1 found no row.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Whatever MasterCode2ParGrpCode returns for PartyCode is placed inside IN
                        ' ( ), so it must read as one or more comma-separated codes valid in SQL;
                        ' the call is repeated in every query of this tier that needs it.
                        strSql = strSql + " where ItemCode = " & ItemCode & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & MATERIAL_ISSUE & " And Type = 6"
                        strSql = strSql + " order by Dated desc"
                    Else
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Same date bound as tier 1: the newest Type 6 rule dated no later than
                        ' VchDated supplies the mode.
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " And ItemCode = " & ItemCode & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        strSql = strSql + " and VchType = " + MATERIAL_ISSUE.ToString + " and Type =6 "
                        strSql = strSql + " order by Dated desc "
                    End If
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' Each tier declares its own ApplyOn variable scoped to its If block, so a
                    ' mode read in one tier never carries into the next.
                    Dim intFieldParApplyon As Integer
                    intFieldParApplyon = 0
                    ' As in tier 1, no rule here means the full-row query also finds nothing and
                    ' the search moves to tier 3.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) <> 0 Then intFieldParApplyon = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value

                    End If


                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    ' Full-row fetch for tier 2; its filters start with the party group list
                    ' instead of PartyCode, and the parameter rules match those of tier 1.
                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        strSql = strSql + " where PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        strSql = strSql + " and ItemCode = " & ItemCode & "  and VchType = " & MATERIAL_ISSUE & " and Type =6 "
                        ' Mode 0 again: with Param1 "A" and every other argument blank, only
                        ' Parameter1='A' narrows the group rule.
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    Else
                        ' Date-wise fetch for tier 2, bounded by VchDated like the ApplyOn query
                        ' above it.
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " and PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        strSql = strSql + " and ItemCode = " & ItemCode & "  and VchType = " & MATERIAL_ISSUE & " and Type =6 "
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    End If

                    ' Runs the tier 2 fetch on the backup connection.
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' Same copy rules as tier 1: nonzero prices override, discount and markup are
                    ' copied as stored, commission is cleared.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        FoundPrice = True
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterDLN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterDLN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterDLN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterDLN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterDLN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterDLN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterDLN_Price.SaleManCommison = ""

                    End If
                End If
                '*********************************************
                '3> Partywise & ItemGroupWise
                '*********************************************
                If FoundPrice = False Then

                    ' Tier 3 pairs the individual party with an item group, using Type 7 rules.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' ItemGrp is compared with =, so MasterCode2ParGrpCode(ItemCode) must
                        ' yield a single value here, unlike the IN lists used for party groups;
                        ' PartyCode sits in an IN list holding just that one code.
                        strSql = strSql + " where ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & "  ) And VchType = " & MATERIAL_ISSUE & " And Type = 7"
                        strSql = strSql + " order by Dated desc"
                    Else
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Date-bounded ApplyOn read for tier 3, with the same day-bound behaviour
                        ' as the earlier tiers.
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " And ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & ") "
                        strSql = strSql + " and VchType = " + MATERIAL_ISSUE.ToString + " and Type =7 "
                        strSql = strSql + " order by Dated desc "
                    End If
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    Dim intFieldParApplyon As Integer
                    intFieldParApplyon = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        ' A missing rule or an ApplyOn of 0 leaves the all-parameters mode, as in
                        ' the other tiers.
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) <> 0 Then intFieldParApplyon = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value

                    End If

                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Full-row fetch for tier 3, filtered by the party and the item group
                        ' value together with Type 7.
                        strSql = strSql + " where PartyCode in (" & PartyCode & ")  "
                        strSql = strSql + " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & MATERIAL_ISSUE & " and Type =7 "
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    Else
                        ' Date-wise fetch for tier 3: the newest Type 7 rule on or before VchDated
                        ' that passes the parameter filters.
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " and PartyCode in (" & PartyCode & ")  "
                        strSql = strSql + " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & MATERIAL_ISSUE & " and Type =7 "
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    End If


                    ' Runs the tier 3 fetch.
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' A row found here stops tier 4 and fills the result under the same nonzero
                    ' rules.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        FoundPrice = True
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterDLN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterDLN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterDLN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterDLN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterDLN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterDLN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterDLN_Price.SaleManCommison = ""

                    End If
                End If
                '****************************************************
                '4> PartygroupWise & ItemGroupWise
                '****************************************************
                If FoundPrice = False Then

                    ' Tier 4 is the broadest fallback, party group with item group under Type 8
                    ' rules, tried only when the three narrower tiers found nothing.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Both group values come from MasterCode2ParGrpCode: the party one inside
                        ' IN ( ), the item one in an equality.
                        strSql = strSql + " where ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & MATERIAL_ISSUE & " And Type = 8"
                        strSql = strSql + " order by Dated desc"
                    Else
                        strSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Date-bounded ApplyOn read for tier 4.
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " And ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        strSql = strSql + " and VchType = " + MATERIAL_ISSUE.ToString + " and Type =8 "
                        strSql = strSql + " order by Dated desc "
                    End If
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    Dim intFieldParApplyon As Integer
                    intFieldParApplyon = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) <> 0 Then intFieldParApplyon = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value

                    End If

                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()

                    If m_DateWisePricing = False Then
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Full-row fetch for tier 4, combining the party group list with the item
                        ' group value.
                        strSql = strSql + " where PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        strSql = strSql + " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " and VchType = " & MATERIAL_ISSUE & " and Type =8 "
                        ' Mode 0 here too; if this tier also finds nothing, the seeded defaults
                        ' stand.
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    Else
                        ' Date-wise version of the tier 4 fetch, bounded by VchDated.
                        strSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        strSql = strSql + " where Dated <= " + SqlFormatter.FormatDateLiteral(VchDated, 0, False) + " and PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        strSql = strSql + " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & MATERIAL_ISSUE & " and Type =8 "
                        If intFieldParApplyon = 0 Then
                            If Len(Trim(Param1)) > 0 Then strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                            If Len(Trim(Param2)) > 0 Then strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                            If Len(Trim(Param3)) > 0 Then strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                            If Len(Trim(Param4)) > 0 Then strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                            If Len(Trim(Param5)) > 0 Then strSql = strSql + " and Parameter5 ='" + Param5 + "' "

                            If Len(Trim(Param6)) > 0 Then strSql = strSql + " and Parameter6 = " + KP_StringValue(Param6) + " "
                            If Len(Trim(Param7)) > 0 Then strSql = strSql + " and Parameter7 = " + KP_StringValue(Param7) + " "
                            If Len(Trim(Param8)) > 0 Then strSql = strSql + " and Parameter8 = " + KP_StringValue(Param8) + " "
                            If Len(Trim(Param9)) > 0 Then strSql = strSql + " and Parameter9 = " + KP_StringValue(Param9) + " "
                            If Len(Trim(Param10)) > 0 Then strSql = strSql + " and Parameter10 = " + KP_StringValue(Param10) + " "
                            If Len(Trim(Param11)) > 0 Then strSql = strSql + " and Parameter11 = " + KP_StringValue(Param11) + " "
                            If Len(Trim(Param12)) > 0 Then strSql = strSql + " and Parameter12 = " + KP_StringValue(Param12) + " "

                        ElseIf intFieldParApplyon = 1 Then
                            strSql = strSql + " and Parameter1 ='" + Param1 + "' "
                        ElseIf intFieldParApplyon = 2 Then
                            strSql = strSql + " and Parameter2 ='" + Param2 + "' "
                        ElseIf intFieldParApplyon = 3 Then
                            strSql = strSql + " and Parameter3 ='" + Param3 + "' "
                        ElseIf intFieldParApplyon = 4 Then
                            strSql = strSql + " and Parameter4 ='" + Param4 + "' "
                        ElseIf intFieldParApplyon = 5 Then
                            strSql = strSql + " and Parameter5 ='" + Param5 + "' "
                        ElseIf intFieldParApplyon = 6 Then
                            strSql = strSql + " and Parameter6 =" + KP_StringValue(Param6) + " "
                        ElseIf intFieldParApplyon = 7 Then
                            strSql = strSql + " and Parameter7 =" + KP_StringValue(Param7) + " "
                        ElseIf intFieldParApplyon = 8 Then
                            strSql = strSql + " and Parameter8 =" + KP_StringValue(Param8) + " "
                        ElseIf intFieldParApplyon = 9 Then
                            strSql = strSql + " and Parameter9 =" + KP_StringValue(Param9) + " "
                        ElseIf intFieldParApplyon = PURCHASE_RETURN Then
                            strSql = strSql + " and Parameter10 =" + KP_StringValue(Param10) + " "
                        ElseIf intFieldParApplyon = MATERIAL_ISSUE Then
                            strSql = strSql + " and Parameter11 =" + KP_StringValue(Param11) + " "
                        ElseIf intFieldParApplyon = SALE_ORDER Then
                            strSql = strSql + " and Parameter12 =" + KP_StringValue(Param12) + " "
                        End If

                        strSql = strSql + " order by Dated desc"
                    End If


                    ' Last query of the method; if it returns nothing, FoundPrice stays False and
                    ' no further lookup follows.
                    DatabaseHandles.BackupRecordset.Open(strSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        FoundPrice = True
                        ' Tier 4 copies prices under the same rules as the earlier tiers.
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterDLN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterDLN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterDLN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterDLN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterDLN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterDLN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterDLN_Price.SaleManCommison = ""

                    End If
                End If
            End If
        End If
        ' The result is the function-name variable, holding the defaults seeded at the start plus
        ' any values copied from the single rule row that matched first.
        Return LoadParameterDLN_Price
    End Function
End Class
