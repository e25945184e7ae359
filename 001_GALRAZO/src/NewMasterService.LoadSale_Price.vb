' Builds a udtPrice for one item by layering several lookups, each later source overwriting only
' the fields it supplies. Values start from the item's master1 row and may be replaced by
' BranchItemPrice rows for the tagged branch. One Configuration2 row then selects a single
' sale-price rule (item master, date-wise structure, newest tran2 line for this party or for any
' party, PartyPriceStracture levels, or MutiPriceList), after which separate walks may replace the
' compound discount and the compound markup. CacheRecordset holds the master1 row, then the branch
' rows, then the configuration row, and that last row must stay open to the end because its flags
' are read after the sale-price step. The other queries use BackupRecordset and two local
' recordsets.
Imports ADODB
Imports ADODB.CursorTypeEnum
Imports ADODB.LockTypeEnum
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Partial Public Class NewMasterService


    ''' <summary>
    ''' Returns the price record for ItemCode as of VchDated for party LastParty. ItemGrp feeds only
    ''' the PartyPriceStracture item-group levels, and ItemMultiPriceGrdID feeds only the
    ''' MutiPriceList lookup. Every query is built by concatenating these values into SQL text, with
    ''' VchDated passed through FormatDateLiteral. If no source has a row, the result keeps the zero
    ''' amounts and "0" strings set at the start.
    ''' </summary>
    Function LoadSale_Price(ByVal ItemCode As Long, ByVal VchDated As Date, ByVal LastParty As Long _
              , ByVal VchType As Long, ByVal ItemGrp As Long, ByVal ItemMultiPriceGrdID As Double) As udtPrice
        ' These are three independent found-a-row flags: one for the party-wise sale-price walk,
        ' one for the discount walk and one for the markup walk. Each starts False and is set when
        ' a level returns a row, which stops the broader levels of the same walk from running.
        Dim IsPriceAssigned1 As Boolean
        Dim IsPriceAssigned2 As Boolean
        Dim IsPriceAssigned3 As Boolean
        Dim Price As udtPrice
        ' Zero amounts and "0" strings are what the caller gets for an item with no master1 row
        ' and no other match. SaleManCommison is changed only by the date-wise structure step
        ' below.
        Price.MainMRP = 0
        Price.AltMRP = 0
        Price.SubMRP = 0
        Price.MainPrice = 0
        Price.AltPrice = 0
        Price.SubPrice = 0
        Price.NotionalValue = 0
        Price.Compound_Discount = "0"
        Price.Compound_Markup = "0"
        Price.SaleManCommison = "0"

        ' CheckLevel decides which unit keeps its price. It is read from master1.V16, and after a
        ' sale-price source is applied, 0 keeps only MainPrice, 1 keeps only AltPrice and 2 keeps
        ' only SubPrice, with the other two set to 0. Any other value leaves all three. For
        ' example, CheckLevel 1 with prices 100, 10 and 1 gives 0, 10 and 0. It stays 0 when
        ' master1 has no row, so then only the main unit can keep a price.
        Dim CheckLevel As Integer = 0
        ' These local recordsets serve the tran2, DiscountMarkup and MutiPriceList queries.
        ' Keeping those queries off CacheRecordset leaves the configuration row opened below in
        ' place for the flags read near the end.
        Dim rsTran As New ADODB.Recordset
        Dim rsDiscntMark As New ADODB.Recordset
        ' Client-side cursors report an accurate RecordCount, and every branch tests RecordCount >
        ' 0 to decide whether a row was found.
        rsTran.CursorLocation = CursorLocationEnum.adUseClient
        rsDiscntMark.CursorLocation = CursorLocationEnum.adUseClient
        ' The base values come from the item's master1 row, matched on code.
        Dim SQl As String = "select * from master1 where code = " & ItemCode & ""
        ' CacheRecordset is reused for master1, then BranchItemPrice, then Configuration2. State =
        ' 1 means the recordset is open, and it is closed before each Open because an open ADO
        ' recordset cannot be opened again.
        If CacheRecordset.State = 1 Then CacheRecordset.Close()
        CacheRecordset.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
        If CacheRecordset.RecordCount > 0 Then
            ' The master1 columns map as follows: V16 sets CheckLevel, V19 to V21 feed MainPrice,
            ' AltPrice and SubPrice, V57 feeds NotionalValue, and V25 to V27 feed MainMRP, AltMRP
            ' and SubMRP.
            CheckLevel = CacheRecordset.Fields("V16").Value
            Price.MainPrice = CacheRecordset.Fields("V19").Value
            Price.AltPrice = CacheRecordset.Fields("V20").Value
            Price.SubPrice = CacheRecordset.Fields("V21").Value
            Price.NotionalValue = CacheRecordset.Fields("V57").Value

            ' The compound discount and markup are text. A null T6 or T8 leaves the initial "0" in
            ' place.
            If IsDBNull(CacheRecordset.Fields("T6").Value) = False Then
                Price.Compound_Discount = CacheRecordset.Fields("T6").Value
            End If

            If IsDBNull(CacheRecordset.Fields("T8").Value) = False Then
                Price.Compound_Markup = CacheRecordset.Fields("T8").Value
            End If

            Price.MainMRP = CacheRecordset.Fields("V25").Value
            Price.AltMRP = CacheRecordset.Fields("V26").Value
            Price.SubMRP = CacheRecordset.Fields("V27").Value

        End If
        ' Branch prices apply only when TagMultiBranch is positive and both the user-level and
        ' inventory-level multi-branch switches are on. Otherwise the master1 values pass through
        ' unchanged.
        If UserRights.GeneralDetails.TagMultiBranch > 0 And UserRights.GeneralDetails.EnableTagMultiBranch = True And InventorySettings.EnableMultiBranch = True Then
            ' This query selects the rows for this item in the tagged branch.
            SQl = "select * from BranchItemPrice  where ItemCode =" & ItemCode & " and BranchCode = " & UserRights.GeneralDetails.TagMultiBranch & " "
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
            If CacheRecordset.RecordCount > 0 Then

                ' Every matching row is visited, and each non-null column overwrites its field. If
                ' several rows match, the last row read wins field by field, and a null column
                ' leaves the master1 value in place.
                Do Until CacheRecordset.EOF
                    ' Amounts pass through FormatAmount with 2 as the second argument before they
                    ' are stored.
                    If IsDBNull(CacheRecordset.Fields("SPMU").Value) = False Then Price.MainPrice = FormatAmount(CacheRecordset.Fields("SPMU").Value, 2)
                    If IsDBNull(CacheRecordset.Fields("SPAU").Value) = False Then Price.AltPrice = FormatAmount(CacheRecordset.Fields("SPAU").Value, 2)
                    If IsDBNull(CacheRecordset.Fields("SPSU").Value) = False Then Price.SubPrice = FormatAmount(CacheRecordset.Fields("SPSU").Value, 2)
                    If IsDBNull(CacheRecordset.Fields("MRPMU").Value) = False Then Price.MainMRP = FormatAmount(CacheRecordset.Fields("MRPMU").Value, 2)
                    If IsDBNull(CacheRecordset.Fields("MRPAU").Value) = False Then Price.AltMRP = FormatAmount(CacheRecordset.Fields("MRPAU").Value, 2)
                    If IsDBNull(CacheRecordset.Fields("MRPSU").Value) = False Then Price.SubMRP = FormatAmount(CacheRecordset.Fields("MRPSU").Value, 2)
                    ' DiscSale and MarkSale replace the discount and markup text as stored,
                    ' without going through FormatAmount.
                    If IsDBNull(CacheRecordset.Fields("DiscSale").Value) = False Then Price.Compound_Discount = CacheRecordset.Fields("DiscSale").Value
                    If IsDBNull(CacheRecordset.Fields("MarkSale").Value) = False Then Price.Compound_Markup = CacheRecordset.Fields("MarkSale").Value
                    If IsDBNull(CacheRecordset.Fields("NotionalSale").Value) = False Then Price.NotionalValue = FormatAmount(CacheRecordset.Fields("NotionalSale").Value, 2)
                    ' Without MoveNext the loop would never reach EOF.
                    CacheRecordset.MoveNext()
                Loop
            End If

            End If
            ' The configuration query runs whether or not branch prices applied. It reads the
            ' date-wise switch B34, the sale-price rule switches B59 to B63, and the discount and
            ' markup switches, each aliased to the name the code below reads.
            SQl = "SELECT B34 as DateWisePricing,B59 as SP_DefItemMaster,B60 as SP_PartyItemWise,B61 as SP_SamePartySameItem,B62 as SP_AnyPartySameItem,B63 as SP_MultiPriceList"
            SQl += ",B69 as SDis_DefItemMaster,B70 as SDis_SamePartySameItem,B71 as SDis_AnyPartySameItem,B72 as SDis_PartyItemWise"
            SQl += ",B77 as SMark_DefItemMaster,B78 as SMark_SamePartySameItem,B79 as SMark_AnyPartySameItem,B80 as SMark_PartyItemWise"
            ' A single fixed row, masterCode 6 and MasterType 6, drives every later choice.
            SQl += " FROM Configuration2 where masterCode = 6 and MasterType = 6 "
            ' From here on, CacheRecordset must keep this row until the method ends, because the
            ' discount and markup switches are read from it after the sale-price step. No later
            ' step in this method reopens CacheRecordset.
            If CacheRecordset.State = 1 Then CacheRecordset.Close()
            CacheRecordset.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
            ' With no configuration row, none of the rule-based steps run. The master1 or branch
            ' values are then returned as loaded, without CheckLevel being applied.
            If CacheRecordset.RecordCount > 0 Then
                ' When DateWisePricing is on, the structure and price-list lookups only consider
                ' entries dated on or before VchDated.
                Dim DateWisePricing As Boolean = CacheRecordset.Fields("DateWisePricing").Value
                ' The sale-price rules form an ElseIf chain, so only the first rule that is
                ' switched on takes effect. The order is item master, same party same item,
                ' party/item-wise, any party same item, then multi-price list.
                If CacheRecordset.Fields("SP_DefItemMaster").Value = True Then
                    ' Without date-wise pricing, the item-master rule only applies CheckLevel to
                    ' the master1 or branch prices already loaded.
                    If DateWisePricing = False Then
                        If CheckLevel = 0 Then
                            Price.AltPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 1 Then
                            Price.MainPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 2 Then
                            Price.MainPrice = 0
                            Price.AltPrice = 0
                        End If
                    Else
                        ' With date-wise pricing, the newest DateWisePriceStracture row with Type
                        ' 1, VchType 0, this item and Dated on or before VchDated replaces MainMRP
                        ' and all three unit prices.
                        If BackupRecordset.State = 1 Then BackupRecordset.Close()
                        ' TOP 1 with ORDER BY Dated DESC picks the latest qualifying date. For
                        ' example, with rows dated day 10 and day 40 and a voucher on day 25, the
                        ' day 10 row is used. If no row qualifies, the earlier values remain and
                        ' CheckLevel is not applied.
                        SQl = "SELECT top 1 *   FROM DateWisePriceStracture where VchType = 0 and  Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "   and  Type =1 order by Dated desc"

                        BackupRecordset.Open(SQl, BackupConnection, adOpenKeyset, adLockOptimistic)
                        ' The structure columns map as v1 to MainMRP, v2 to v4 to the three unit
                        ' prices, and v6 to NotionalValue.
                        If BackupRecordset.RecordCount > 0 Then
                            Price.MainMRP = BackupRecordset.Fields("v1").Value
                            Price.MainPrice = BackupRecordset.Fields("v2").Value
                            Price.AltPrice = BackupRecordset.Fields("v3").Value
                            Price.SubPrice = BackupRecordset.Fields("v4").Value
                            ' CheckLevel runs after the row's prices are copied. For CheckLevel 0,
                            ' 1 or 2, the row's values for the other two units are discarded.
                            If CheckLevel = 0 Then
                                Price.AltPrice = 0
                                Price.SubPrice = 0
                            ElseIf CheckLevel = 1 Then
                                Price.MainPrice = 0
                                Price.SubPrice = 0
                            ElseIf CheckLevel = 2 Then
                                Price.MainPrice = 0
                                Price.AltPrice = 0
                            End If
                            ' NotionalValue is copied from v6 without a zero check, so a zero in
                            ' the structure replaces the master value.
                            Price.NotionalValue = BackupRecordset.Fields("v6").Value
                            ' Val reads the leading number of the text, so a blank or zero
                            ' CompDiscount keeps the earlier discount. A positive single value is
                            ' padded with five zero parts, so 5 becomes 5+0+0+0+0+0.
                            If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value & "+0+0+0+0+0"
                            End If
                            If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value & "+0+0+0+0+0"
                            End If
                            ' This is the only place SaleManCommison is set, and it is padded the
                            ' same way, so 2 becomes 2+0+0+0+0+0.
                            If Val(BackupRecordset.Fields("CompCommission").Value) > 0 Then
                                Price.SaleManCommison = BackupRecordset.Fields("CompCommission").Value & "+0+0+0+0+0"
                            End If
                        End If

                    End If

                ElseIf CacheRecordset.Fields("SP_SamePartySameItem").Value = True Then
                    ' For the same-party rule, the newest tran2 line for this item and LastParty
                    ' with vchtype 9 and mastercode2 above zero supplies the unit prices from v2,
                    ' v6 and V9.
                    SQl = "SELECT top 1 Mastercode1 as itemcode,v2 as ListPriceMU,v6 as ListPriceAU,V9 as ListPriceSU,v150 as PartyCode , SrNo,vchcode "
                    SQl += " from tran2 "
                    SQl += " where MasterCode1 = " & ItemCode & " and  v150 = " & LastParty & " and  mastercode2 > 0 "
                    SQl += " and vchtype =  9 order by Dated desc"
                    If rsTran.State = 1 Then rsTran.Close()
                    rsTran.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
                    ' Every change in this rule, including CheckLevel, happens only when such a
                    ' line exists. With no line, the unit prices stay exactly as master1 or the
                    ' branch gave them.
                    If rsTran.RecordCount > 0 Then
                    Price.MainPrice = rsTran.Fields("ListPriceMU").Value
                    Price.AltPrice = rsTran.Fields("ListPriceAU").Value
                    Price.SubPrice = rsTran.Fields("ListPriceSU").Value

                    ' The discount and markup of that line are read from DiscountMarkup using its
                    ' Vchcode and Srno. Those two columns must stay in the tran2 SELECT list for
                    ' this lookup to work.
                    SQl = "SELECT * "
                    SQl += " from DiscountMarkup "
                    SQl += " where Vchcode = " & rsTran.Fields("Vchcode").Value & " and ItemSrno = " & rsTran.Fields("Srno").Value
                    If rsDiscntMark.State = 1 Then rsDiscntMark.Close()
                    rsDiscntMark.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
                    If rsDiscntMark.RecordCount > 0 Then
                        ' The ten discount columns are joined with "+". For example, 10, 5 and
                        ' eight zeros give "10+5+0+0+0+0+0+0+0+0". Markups are built the same way.
                        ' With no DiscountMarkup row, the earlier strings stay.
                        Price.Compound_Discount = rsDiscntMark.Fields("Discount1").Value & "+" & rsDiscntMark.Fields("Discount2").Value & "+" & rsDiscntMark.Fields("Discount3").Value & "+" & rsDiscntMark.Fields("Discount4").Value & "+" & rsDiscntMark.Fields("Discount5").Value & "+" & rsDiscntMark.Fields("Discount6").Value & "+" & rsDiscntMark.Fields("Discount7").Value & "+" & rsDiscntMark.Fields("Discount8").Value & "+" & rsDiscntMark.Fields("Discount9").Value & "+" & rsDiscntMark.Fields("Discount10").Value
                        Price.Compound_Markup = rsDiscntMark.Fields("Markup1").Value & "+" & rsDiscntMark.Fields("Markup2").Value & "+" & rsDiscntMark.Fields("Markup3").Value & "+" & rsDiscntMark.Fields("Markup4").Value & "+" & rsDiscntMark.Fields("Markup5").Value & "+" & rsDiscntMark.Fields("Markup6").Value & "+" & rsDiscntMark.Fields("Markup7").Value & "+" & rsDiscntMark.Fields("Markup8").Value & "+" & rsDiscntMark.Fields("Markup9").Value & "+" & rsDiscntMark.Fields("Markup10").Value
                    End If
                    If CheckLevel = 0 Then
                        Price.AltPrice = 0
                        Price.SubPrice = 0
                    ElseIf CheckLevel = 1 Then
                        Price.MainPrice = 0
                        Price.SubPrice = 0
                    ElseIf CheckLevel = 2 Then
                        Price.MainPrice = 0
                        Price.AltPrice = 0
                    End If
                    End If
                ElseIf CacheRecordset.Fields("SP_PartyItemWise").Value = True Then
                    ' The party/item-wise rule searches PartyPriceStracture from the most specific
                    ' key to the broadest and stops at the first level that has a row. This first
                    ' level, Type 1, matches ItemCode and PartyCode and runs even when LastParty
                    ' is not positive. The remaining five levels run only when LastParty > 0.
                    If IsPriceAssigned1 = False Then
                        If BackupRecordset.State = 1 Then BackupRecordset.Close()
                        ' Date-wise pricing adds Dated <= VchDated to the query. In both forms,
                        ' TOP 1 with ORDER BY Dated DESC takes the newest entry.
                        If DateWisePricing = False Then
                            SQl = "SELECT top 1 *  FROM PartyPriceStracture where   ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                        Else
                            SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                        End If
                        BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                        If BackupRecordset.RecordCount > 0 Then
                            IsPriceAssigned1 = True
                            ' Zero prices in the structure are skipped, so a zero keeps whatever
                            ' master1 or the branch supplied. For example, SalePrice 0 with
                            ' altPrice 12 keeps the master MainPrice and sets AltPrice to 12.
                            If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                            If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                            If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value


                            If CheckLevel = 0 Then
                                Price.AltPrice = 0
                                Price.SubPrice = 0
                            ElseIf CheckLevel = 1 Then
                                Price.MainPrice = 0
                                Price.SubPrice = 0
                            ElseIf CheckLevel = 2 Then
                                Price.MainPrice = 0
                                Price.AltPrice = 0
                            End If

                            ' MRP and Notional are copied even when they are zero, unlike the unit
                            ' prices. CompDiscount and CompMarkup replace the earlier text only
                            ' when Val of the column is positive, and they are stored without
                            ' padding.
                            Price.MainMRP = BackupRecordset.Fields("MRP").Value
                            If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                            End If
                            If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                            End If
                            Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If

                    ' The remaining levels run in this order: PartyGrp with item (Type 3), party
                    ' with ItemGrp (Type 2), PartyGrp with ItemGrp (Type 4), party alone (Type 9),
                    ' and PartyGrp alone (Type 10). A found row sets IsPriceAssigned1 even if all
                    ' its prices are zero, and that still ends the search.
                    If LastParty > 0 Then
                        If IsPriceAssigned1 = False Then
                            If BackupRecordset.State = 1 Then BackupRecordset.Close()
                            If DateWisePricing = False Then
                                ' The party's code goes through MasterData.MasterCode2ParGrpCode
                                ' and then getAccGrpCode. The result is written directly before -1
                                ' inside IN ( ), so that text must form a valid list once -1 is
                                ' appended. The -1 also keeps the list from being empty.
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                            Else
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                            End If
                            BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                            If BackupRecordset.RecordCount > 0 Then
                                IsPriceAssigned1 = True
                                If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                                If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                                If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value

                                If CheckLevel = 0 Then
                                    Price.AltPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 1 Then
                                    Price.MainPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 2 Then
                                    Price.MainPrice = 0
                                    Price.AltPrice = 0
                                End If

                                Price.MainMRP = BackupRecordset.Fields("MRP").Value
                                If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                    Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                                End If
                                If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                    Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                                End If
                                Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If
                        ' The Type 2 level looks for this party's entries keyed by ItemGrp. The
                        ' list comes from getItemGrpCode(ItemGrp) and is closed with -1 in the
                        ' same way.
                        If IsPriceAssigned1 = False Then
                            If BackupRecordset.State = 1 Then BackupRecordset.Close()
                            If DateWisePricing = False Then
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                            Else
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                            End If
                            BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                            If BackupRecordset.RecordCount > 0 Then
                                IsPriceAssigned1 = True
                                If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                                If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                                If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value

                                If CheckLevel = 0 Then
                                    Price.AltPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 1 Then
                                    Price.MainPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 2 Then
                                    Price.MainPrice = 0
                                    Price.AltPrice = 0
                                End If

                                Price.MainMRP = BackupRecordset.Fields("MRP").Value
                                If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                    Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                                End If
                                If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                    Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                                End If
                                Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If
                        ' The Type 4 level requires both the PartyGrp list and the ItemGrp list to
                        ' match, with no item or party code.
                        If IsPriceAssigned1 = False Then
                            If BackupRecordset.State = 1 Then BackupRecordset.Close()
                            If DateWisePricing = False Then
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                            Else
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                            End If
                            BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                            If BackupRecordset.RecordCount > 0 Then
                                IsPriceAssigned1 = True
                                If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                                If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                                If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value


                                If CheckLevel = 0 Then
                                    Price.AltPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 1 Then
                                    Price.MainPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 2 Then
                                    Price.MainPrice = 0
                                    Price.AltPrice = 0
                                End If

                                Price.MainMRP = BackupRecordset.Fields("MRP").Value
                                If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                    Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                                End If
                                If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                    Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                                End If
                                Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If
                        ' The Type 9 level takes any entry for this party, regardless of item.
                        If IsPriceAssigned1 = False Then
                            If BackupRecordset.State = 1 Then BackupRecordset.Close()
                            If DateWisePricing = False Then
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & "  and VchType = " & 9 & " and Type =9 order by Dated desc"
                            Else
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyCode = " & LastParty & "  and VchType = " & 9 & " and Type =9 order by Dated desc"
                            End If
                            BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                            If BackupRecordset.RecordCount > 0 Then
                                IsPriceAssigned1 = True
                                If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                                If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                                If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value

                                If CheckLevel = 0 Then
                                    Price.AltPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 1 Then
                                    Price.MainPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 2 Then
                                    Price.MainPrice = 0
                                    Price.AltPrice = 0
                                End If

                                Price.MainMRP = BackupRecordset.Fields("MRP").Value
                                If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                    Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                                End If
                                If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                    Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                                End If
                                Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If
                        ' The Type 10 level is the broadest: any entry for the party's PartyGrp
                        ' list. If it also finds nothing, the prices stay as loaded and CheckLevel
                        ' is not applied.
                        If IsPriceAssigned1 = False Then
                            If BackupRecordset.State = 1 Then BackupRecordset.Close()
                            If DateWisePricing = False Then
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )   and VchType = " & 9 & " and Type =10 order by Dated desc"
                            Else
                                SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )   and VchType = " & 9 & " and Type =10 order by Dated desc"
                            End If

                            BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)

                            If BackupRecordset.RecordCount > 0 Then
                                IsPriceAssigned1 = True
                                If BackupRecordset.Fields("SalePrice").Value <> 0 Then Price.MainPrice = BackupRecordset.Fields("SalePrice").Value
                                If BackupRecordset.Fields("altPrice").Value <> 0 Then Price.AltPrice = BackupRecordset.Fields("altPrice").Value
                                If BackupRecordset.Fields("SubPrice").Value <> 0 Then Price.SubPrice = BackupRecordset.Fields("SubPrice").Value

                                If CheckLevel = 0 Then
                                    Price.AltPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 1 Then
                                    Price.MainPrice = 0
                                    Price.SubPrice = 0
                                ElseIf CheckLevel = 2 Then
                                    Price.MainPrice = 0
                                    Price.AltPrice = 0
                                End If

                                Price.MainMRP = BackupRecordset.Fields("MRP").Value
                                If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                                    Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                                End If
                                If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                                    Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                                End If
                                Price.NotionalValue = BackupRecordset.Fields("Notional").Value
                        End If
                    End If
                    End If
                ElseIf CacheRecordset.Fields("SP_AnyPartySameItem").Value = True Then
                    ' The any-party rule works like the same-party rule but without the v150
                    ' filter. The newest vchtype 9 tran2 line for this item from any party
                    ' supplies the prices and, through DiscountMarkup, the ten-part strings.
                    SQl = "SELECT top 1 Mastercode1 as itemcode,v2 as ListPriceMU,v6 as ListPriceAU,V9 as ListPriceSU,v150 as PartyCode,Srno,Vchcode from tran2 where MasterCode1 = " & ItemCode & " and   mastercode2 > 0 and vchtype =  9  order by Dated desc"
                    If rsTran.State = 1 Then rsTran.Close()
                    rsTran.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
                    If rsTran.RecordCount > 0 Then
                        Price.MainPrice = rsTran.Fields("ListPriceMU").Value
                        Price.AltPrice = rsTran.Fields("ListPriceAU").Value
                        Price.SubPrice = rsTran.Fields("ListPriceSU").Value

                        SQl = "SELECT * "
                        SQl += " from DiscountMarkup "
                        SQl += " where Vchcode = " & rsTran.Fields("Vchcode").Value & " and ItemSrno = " & rsTran.Fields("Srno").Value
                        If rsDiscntMark.State = 1 Then rsDiscntMark.Close()
                        rsDiscntMark.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
                        If rsDiscntMark.RecordCount > 0 Then
                            Price.Compound_Discount = rsDiscntMark.Fields("Discount1").Value & "+" & rsDiscntMark.Fields("Discount2").Value & "+" & rsDiscntMark.Fields("Discount3").Value & "+" & rsDiscntMark.Fields("Discount4").Value & "+" & rsDiscntMark.Fields("Discount5").Value & "+" & rsDiscntMark.Fields("Discount6").Value & "+" & rsDiscntMark.Fields("Discount7").Value & "+" & rsDiscntMark.Fields("Discount8").Value & "+" & rsDiscntMark.Fields("Discount9").Value & "+" & rsDiscntMark.Fields("Discount10").Value
                            Price.Compound_Markup = rsDiscntMark.Fields("Markup1").Value & "+" & rsDiscntMark.Fields("Markup2").Value & "+" & rsDiscntMark.Fields("Markup3").Value & "+" & rsDiscntMark.Fields("Markup4").Value & "+" & rsDiscntMark.Fields("Markup5").Value & "+" & rsDiscntMark.Fields("Markup6").Value & "+" & rsDiscntMark.Fields("Markup7").Value & "+" & rsDiscntMark.Fields("Markup8").Value & "+" & rsDiscntMark.Fields("Markup9").Value & "+" & rsDiscntMark.Fields("Markup10").Value
                        End If
                        ' As in the same-party rule, CheckLevel is applied only when a tran2 line
                        ' was found.
                        If CheckLevel = 0 Then
                            Price.AltPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 1 Then
                            Price.MainPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 2 Then
                            Price.MainPrice = 0
                            Price.AltPrice = 0
                        End If
                    End If
                ElseIf CacheRecordset.Fields("SP_MultiPriceList").Value = True Then
                    ' The multi-price-list rule takes the newest MutiPriceList entry for this
                    ' item, GrdID equal to ItemMultiPriceGrdID and SalePurType 9. When date-wise
                    ' pricing is on, it is limited to AppDate on or before VchDated.
                    If DateWisePricing = False Then
                        SQl = "select top 1 * from  MutiPriceList  where MasterCode = " & ItemCode & " and  GrdID = " & ItemMultiPriceGrdID & " and SalePurType =  " & 9 & "  order by AppDate desc"
                    Else
                        SQl = "select top 1 * from  MutiPriceList  where MasterCode = " & ItemCode & " and  GrdID = " & ItemMultiPriceGrdID & " and SalePurType =  " & 9 & " and AppDate <= " & FormatDateLiteral(VchDated, 0, False) & "  order by AppDate desc"
                    End If
                    If rsTran.State = 1 Then rsTran.Close()
                    rsTran.Open(SQl, CacheConnection, adOpenDynamic, adLockBatchOptimistic)
                    If rsTran.RecordCount > 0 Then
                        ' The single Price value is copied to all three units, and CheckLevel then
                        ' keeps just one. For example, Price 40 with CheckLevel 2 gives 0, 0 and
                        ' 40, and with CheckLevel 5 it gives 40 in all three.
                        If Len(Trim(rsTran.Fields("Price").Value)) > 0 Then Price.MainPrice = rsTran.Fields("Price").Value
                        If Len(Trim(rsTran.Fields("Price").Value)) > 0 Then Price.AltPrice = rsTran.Fields("Price").Value
                        If Len(Trim(rsTran.Fields("Price").Value)) > 0 Then Price.SubPrice = rsTran.Fields("Price").Value

                        If CheckLevel = 0 Then
                            Price.AltPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 1 Then
                            Price.MainPrice = 0
                            Price.SubPrice = 0
                        ElseIf CheckLevel = 2 Then
                            Price.MainPrice = 0
                            Price.AltPrice = 0
                        End If

                        ' The discount, markup and notional value are replaced only when the list
                        ' column is non-blank after trimming.
                        If Len(Trim(rsTran.Fields("CompDis").Value)) > 0 Then Price.Compound_Discount = rsTran.Fields("CompDis").Value
                        If Len(Trim(rsTran.Fields("CompMark").Value)) > 0 Then Price.Compound_Markup = rsTran.Fields("CompMark").Value
                        If Len(Trim(rsTran.Fields("Notional").Value)) > 0 Then Price.NotionalValue = rsTran.Fields("Notional").Value

                    End If
                End If

            ' The discount walk is a separate If rather than part of the ElseIf chain, so it can
            ' replace the discount chosen by any sale-price rule above. It walks the same six
            ' PartyPriceStracture levels in the same order but reads only CompDiscount, and none
            ' of its levels is gated on LastParty.
            If CacheRecordset.Fields("SDis_PartyItemWise").Value = True Then
                ' This is re-read from the configuration row, which is why CacheRecordset must
                ' still hold that row here.
                DateWisePricing = CacheRecordset.Fields("DateWisePricing").Value
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where   ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    ' A found row ends the walk even when its CompDiscount is zero or blank. In
                    ' that case the discount from the sale-price step stays.
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If

                ' This level matches the PartyGrp list with this item (Type 3).
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If

                ' This level matches this party with the ItemGrp list (Type 2).
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If

                ' This level matches both the PartyGrp and ItemGrp lists (Type 4).
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If

                ' This level matches any Type 9 entry for this party.
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & "  and VchType = " & 9 & " and Type =9 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =9 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If

                ' This is the last discount level: any Type 10 entry for the PartyGrp list.
                If IsPriceAssigned2 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )    and VchType = " & 9 & " and Type =10 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )   and VchType = " & 9 & " and Type =10 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned2 = True
                        If Val(BackupRecordset.Fields("CompDiscount").Value) > 0 Then
                            Price.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        End If
                    End If
                End If
            End If

            ' The markup walk mirrors the discount walk but uses its own flag, IsPriceAssigned3,
            ' and reads only CompMarkup. It can therefore override the sale-price markup whatever
            ' the discount walk found.
            If CacheRecordset.Fields("SMark_PartyItemWise").Value = True Then
                ' Markup master
                DateWisePricing = CacheRecordset.Fields("DateWisePricing").Value
                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where   ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =1 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    ' As with discounts, a found row stops the walk even if its CompMarkup is not
                    ' positive.
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If

                ' This level matches the PartyGrp list with this item (Type 3). After it come Type
                ' 2, Type 4, Type 9 and Type 10, in the same order as the other walks.
                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & 9 & " and Type =3 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If
                ' This re-reads the same field of the same row, so DateWisePricing keeps the value
                ' it had for the first two markup levels.
                DateWisePricing = CacheRecordset.Fields("DateWisePricing").Value
                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & 9 & " and Type =2 order by Dated desc"
                    End If
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If

                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & 9 & " and Type =4 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If

                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & "  and VchType = " & 9 & " and Type =9 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyCode = " & LastParty & " and VchType = " & 9 & " and Type =9 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If

                If IsPriceAssigned3 = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DateWisePricing = False Then
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )    and VchType = " & 9 & " and Type =10 order by Dated desc"
                    Else
                        SQl = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )   and VchType = " & 9 & " and Type =10 order by Dated desc"
                    End If
                    BackupRecordset.Open(SQl, BackupConnection, adOpenDynamic, adLockBatchOptimistic)
                    If BackupRecordset.RecordCount > 0 Then
                        IsPriceAssigned3 = True
                        If Val(BackupRecordset.Fields("CompMarkup").Value) > 0 Then
                            Price.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                        End If
                    End If
                End If
            End If
        End If
        ' Only the two local recordsets are closed here. CacheRecordset and BackupRecordset are
        ' left as they are, and every use of them in this method closes them first when they are
        ' open.
        If rsTran.State = 1 Then rsTran.Close()
        If rsDiscntMark.State = 1 Then rsDiscntMark.Close()
        ' Each field holds the value from the last source that set it, in the order master1,
        ' branch, sale-price rule, discount walk, then markup walk.
        Return Price
    End Function

End Class
