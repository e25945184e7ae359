' Resolves the party-specific price of an item from the PartyPriceStracture rule table.
' LoadMRN_Price first reads the item's V17 value and two flags from Configuration2 through the
' shared DatabaseHandles.Recordset2 on Connection2. If party-wise pricing is on, it then queries
' the rule tiers one at a time through the shared DatabaseHandles.BackupRecordset on
' CompanyConnection, and the first row found fills the returned udtPrice. Both recordsets are
' closed before each reuse and are left open on return, so any other code using the same handles
' must close them first. LoadPurchase_Price runs the same search with a different rule voucher
' type.
Partial Public Class NewMasterService

    ''' <summary>
    ''' Returns the goods-receipt price of an item for a party. Party price rules are tried from
    ''' most to least specific: item and party, party group and item, party and item group, party
    ''' group and item group, party alone, then party group alone. The first tier with a matching
    ''' row supplies every field, and later tiers are skipped. The rules read are those kept for
    ''' RuleVchType, goods receipts (4) unless another voucher type is given.
    ''' </summary>
    Public Function LoadMRN_Price(ItemCode As Long, VchDated As Date, LastParty As Long, VchType As Long, ItemGrp As Long, ItemMultiPriceGrdID As Double, Optional RuleVchType As Long = 4) As udtPrice
        ' The result starts as all zero prices and empty discount, markup and commission strings.
        ' It is returned unchanged when party-wise pricing is off, when its configuration row is
        ' missing, or when no tier has a matching row.
        Dim objudtPrice As New udtPrice
        objudtPrice.MainMRP = 0
        objudtPrice.AltMRP = 0
        objudtPrice.SubMRP = 0

        objudtPrice.MainPrice = 0
        objudtPrice.AltPrice = 0
        objudtPrice.SubPrice = 0
        objudtPrice.NotionalValue = 0
        objudtPrice.Compound_Discount = ""
        objudtPrice.Compound_Markup = ""
        objudtPrice.SaleManCommison = ""
        ' Both flags start False. If the Configuration2 row for date-wise pricing is missing,
        ' DateWisePricing stays False and every tier takes the newest rule whatever the voucher
        ' date is.
        Dim DateWisePricing As Boolean, found As Boolean
        ' UniqueSQCC chooses which price slot survives a match: 0 keeps only MainPrice, 1 keeps
        ' only AltPrice, 2 keeps only SubPrice, and any other value keeps all three as read.
        Dim UniqueSQCC As Integer = 0
        Dim rsItemDetail As New ADODB.Recordset
        Dim sqlIss As String

        With rsItemDetail
            .CursorLocation = ADODB.CursorLocationEnum.adUseClient
        End With
        ' The item's master1 row supplies only the V17 column used for UniqueSQCC. ItemCode is
        ' concatenated into the SQL text as a number.
        sqlIss = "select * from master1 where code = " & ItemCode & ""
        ' Recordset2 is shared through DatabaseHandles, and an open ADODB recordset cannot be
        ' opened again. It is therefore closed first whenever its State is 1 (adStateOpen).
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sqlIss, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' If the item has no master1 row, UniqueSQCC keeps its default of 0, so a matched rule
            ' yields only a main price.
            UniqueSQCC = DatabaseHandles.Recordset2.Fields("V17").Value
        End If
        ' Configuration2 row masterCode 6 / MasterType 6 holds the date-wise pricing switch in
        ' column B34.
        sqlIss = "SELECT B34 as DateWisePricing FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sqlIss, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            ' When True, every tier adds "Dated <= voucher date", so the newest rule dated on or
            ' before VchDated wins. When False, the newest rule wins even if it is dated after the
            ' voucher.
            DateWisePricing = DatabaseHandles.Recordset2.Fields("DateWisePricing").Value
        End If

        ' Configuration2 row masterCode 6 / MasterType 5 holds the party-wise switch in B24. The
        ' tier search only runs when this row exists and the switch is True.
        sqlIss = "SELECT B24 as EnablePartyWise,V23 as PriceStrucMode FROM Configuration2 where masterCode = 6 and MasterType = 5 "
        If DatabaseHandles.Recordset2.State = 1 Then DatabaseHandles.Recordset2.Close()
        DatabaseHandles.Recordset2.Open(sqlIss, DatabaseHandles.Connection2, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.Recordset2.RecordCount > 0 Then
            If DatabaseHandles.Recordset2.Fields("EnablePartyWise").Value = True Then

                ' Tier 1 has the rule Type 1. Every tier only considers rows of RuleVchType. Each
                ' tier's Type value is distinct, and the values do not follow the search order (1,
                ' 3, 2, 4, 9, 10).
                If found = False Then 'Searching for Item Wise Party Price
                    ' BackupRecordset is another shared handle. Each tier closes it before
                    ' reopening it on CompanyConnection, which is a different connection from the
                    ' one the configuration reads use.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' "top 1 ... order by Dated desc" keeps only the most recently dated rule,
                        ' so several rules for the same item and party do not conflict. The newest
                        ' one is taken.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & RuleVchType & " and Type =1 order by Dated desc"
                    Else
                        ' The date limit is built as literal SQL text by
                        ' SqlFormatter.FormatDateLiteral and placed before the other conditions.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & RuleVchType & " and Type =1 order by Dated desc"
                    End If

                    ' RecordCount > 0 is the only test of a match. Every field of that single row
                    ' is then copied without looking at any other tier.
                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        found = True
                        ' A slot is copied only when the row's value is nonzero. A zero in the
                        ' rule therefore leaves the slot at its initial 0, not at some other
                        ' value.
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        ' Example: a row with SalePrice 100, altPrice 8, SubPrice 2 and UniqueSQCC
                        ' 1 returns MainPrice 0, AltPrice 8, SubPrice 0. With UniqueSQCC 0 the
                        ' same row returns MainPrice 100 alone.
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        ' MRP is always copied into MainMRP, even when UniqueSQCC has cleared
                        ' MainPrice. AltMRP and SubMRP are never set by any tier and stay 0.
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        ' Val reads only the leading number, but the whole string is kept when
                        ' that number is positive. "5+2" gives Val 5, so "5+2" is stored. "0+5"
                        ' gives Val 0, so Compound_Discount stays empty. CompMarkup follows the
                        ' same rule.
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        ' The notional value is copied unconditionally, zero included.
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

                ' Tier 2 matches by the party's group and the exact item, using rule Type 3. It
                ' runs only if tier 1 found no row.
                If found = False Then 'Searching for Party Group Wise Item Price
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' The party's group code comes from MasterCode2ParGrpCode and is passed to
                        ' getAccGrpCode. Its text is placed directly before "-1" with no
                        ' separator, so it must end in a comma for -1 to be a separate list entry.
                        ' When it is empty, the IN list is just (-1) and stays valid SQL.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & RuleVchType & " and Type =3 order by Dated desc"
                    Else
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & RuleVchType & " and Type =3 order by Dated desc"
                    End If

                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        ' Setting found here stops tiers 3 to 6, so a group-level rule for this
                        ' exact item outranks any party-level rule for the item's group.
                        found = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

                ' Tier 3 matches the exact party and the item's group, using rule Type 2.
                If found = False Then 'Searching for Party Wise Item Group Price
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' The item-group list from getItemGrpCode is joined to "-1" the same way
                        ' as the party-group list, so the same trailing-comma rule applies.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & RuleVchType & " and Type =2 order by Dated desc"
                    Else
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & RuleVchType & " and Type =2 order by Dated desc"
                    End If

                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        found = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

                ' Tier 4 matches both lists together, party groups and item groups, using rule
                ' Type 4. A row must satisfy both IN conditions.
                If found = False Then 'Searching for Party Grp Wise Item Group Price
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' The group lookup for the party is repeated in this tier's SQL, so
                        ' getAccGrpCode and MasterCode2ParGrpCode run again for each tier that
                        ' reaches this point.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & RuleVchType & " and Type =4 order by Dated desc"
                    Else
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & RuleVchType & " and Type =4 order by Dated desc"
                    End If

                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        found = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

                ' Tier 5 uses rule Type 9 and has no item or item-group condition. One rule for
                ' the party therefore prices every item that the earlier tiers did not cover.
                If found = False Then 'Searching for Party Wise Price
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' Only PartyCode, VchType and Type filter this query. The item passed in
                        ' plays no part in which row is chosen.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where   PartyCode = " & LastParty & " and VchType = " & RuleVchType & " and Type =9 order by Dated desc"
                    Else
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "    and PartyCode = " & LastParty & " and VchType = " & RuleVchType & " and Type =9 order by Dated desc"
                    End If

                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        found = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

                ' Tier 6 is the last fallback. It uses rule Type 10 and matches the party's group
                ' for any item.
                If found = False Then 'Searching for Party Grp Wise Price
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then
                        ' If this query also returns no row, found stays False and the zeroed
                        ' udtPrice built at the start is returned.
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and VchType = " & RuleVchType & " and Type =10 order by Dated desc"
                    Else
                        sqlIss = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and VchType = " & RuleVchType & " and Type =10 order by Dated desc"
                    End If

                    DatabaseHandles.BackupRecordset.Open(sqlIss, DatabaseHandles.CompanyConnection, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        found = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then objudtPrice.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then objudtPrice.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then objudtPrice.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If UniqueSQCC = 0 Then
                            objudtPrice.AltPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 1 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.SubPrice = 0
                        ElseIf UniqueSQCC = 2 Then
                            objudtPrice.MainPrice = 0
                            objudtPrice.AltPrice = 0
                        End If
                        objudtPrice.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value

                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then objudtPrice.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then objudtPrice.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        ' Notional is copied here as in every tier. Commission (SaleManCommison)
                        ' is never filled by any tier and stays empty.
                        objudtPrice.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If

            End If
        End If

        ' Recordset2 and BackupRecordset are left open on return. The next call closes each one
        ' through its State check before reopening it.
        Return objudtPrice
    End Function

    ''' <summary>The purchase price of an item for a party: the same rules, kept for purchases.</summary>
    Public Function LoadPurchase_Price(ItemCode As Long, VchDated As Date, LastParty As Long, VchType As Long, ItemGrp As Long, ItemMultiPriceGrdID As Double) As udtPrice
        ' Only the rule voucher type changes: rows kept under PURCHASE are searched through the
        ' same six tiers, with the same date-wise and UniqueSQCC handling.
        Return LoadMRN_Price(ItemCode, VchDated, LastParty, VchType, ItemGrp, ItemMultiPriceGrdID, PURCHASE)
    End Function
End Class
