' Looks up the prices to use for an item on a material-issue voucher by trying party-wise price
' structures in a fixed order, from most specific to most general. It first reads the item's
' structure type from master1 and two switches from Configuration2 through the shared
' CacheRecordset. If party-wise pricing is enabled, it queries PartyPriceStracture through
' BackupRecordset up to six times, each with a different Type filter, and stops at the first query
' that returns a row. A hit copies the nonzero prices, clears the price slots that do not match
' the structure type, and copies MRP, compound discount, compound markup and notional value. Both
' recordsets are shared handles on DatabaseHandles: they are closed before each reuse and left
' open on return, so whatever they held before the call is lost.
Imports System.Data.SqlClient

Imports ADODB
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports System

Partial Public Class NewMasterService


    ''' <summary>
    ''' Returns a udtPrice built from at most one PartyPriceStracture row, or the all-zero defaults
    ''' when pricing is disabled or no tier matches. LastParty is used both directly and through its
    ''' party group. ItemGrp feeds the item-group tiers, and VchDated matters only when date-wise
    ''' pricing is switched on.
    ''' </summary>
    Public Function LoadDLN_Price(ByVal ItemCode As Long, ByVal VchDated As Date, ByVal LastParty As Long, ByVal VchType As Long, ByVal ItemGrp As Long, ByVal ItemMultiPriceGrdID As Double) As udtPrice
        ' These defaults are what the caller receives when nothing is found: every price and MRP
        ' is 0, and the compound discount, markup and commission strings are empty. AltMRP, SubMRP
        ' and SaleManCommison keep their defaults on every path, because no branch below assigns
        ' them.
        Dim udtreturn As udtPrice
        udtreturn.MainMRP = 0 : udtreturn.AltMRP = 0 : udtreturn.SubMRP = 0
        udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
        udtreturn.NotionalValue = 0 : udtreturn.Compound_Discount = "" : udtreturn.Compound_Markup = "" : udtreturn.SaleManCommison = ""
        ' Stays 0 when the item has no master1 row, which makes every later hit keep only
        ' MainPrice.
        Dim StructureType As Integer = 0
        Dim rs As New Recordset : Dim SQLstr As String
        Dim PriceFound As Boolean = False
        ' ItemCode is a Long, so it is concatenated into the query as a bare number.
        rs.CursorLocation = CursorLocationEnum.adUseClient : SQLstr = "select * from master1 where code = " & ItemCode & ""
        ' ADO raises an error when Open is called on a recordset that is already open, so each
        ' reuse of the shared handle closes it first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLstr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        ' Column V17 of the item's row selects which of the three price slots survives a match
        ' (see the StructureType branch below).
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then StructureType = CInt(DatabaseHandles.CacheRecordset.Fields("V17").Value)
        ' Left False when Configuration2 has no matching row, so the queries then ignore the
        ' voucher date.
        Dim DateWisePricing As Boolean
        SQLstr = "SELECT B34 as DateWisePricing FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLstr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            DateWisePricing = CBool(DatabaseHandles.CacheRecordset.Fields("DateWisePricing").Value)
        End If
        ' Only EnablePartyWise is read from this row. A missing row, or a False value, skips every
        ' tier and returns the defaults.
        SQLstr = "SELECT B17 as EnablePartyWise,V22 as PriceStrucMode FROM Configuration2 where masterCode = 6 and MasterType = 5 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(SQLstr, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            ' From here each tier runs only while PriceFound is still False, so the first tier
            ' that returns a row decides every copied field. Later, more general tiers are never
            ' consulted after a hit.
            If DatabaseHandles.CacheRecordset.Fields("EnablePartyWise").Value = True Then
                ' Tier 1 (Type 1) matches the exact item and the exact party.
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    ' With date-wise pricing off, top 1 ordered by Dated desc picks the newest row
                    ' whatever its date, including rows dated after the voucher. With it on, the
                    ' filter Dated <= VchDated picks the newest row effective on the voucher date.
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & MATERIAL_ISSUE & " and Type =1 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and ItemCode = " & ItemCode & "  and PartyCode = " & LastParty & " and VchType = " & MATERIAL_ISSUE & " and Type =1 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        ' A zero in the row leaves the default 0, so a slot is only set from a
                        ' nonzero value.
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        ' Keeps only the slot chosen by the item's structure type. Example:
                        ' StructureType 1 with SalePrice 100, altPrice 80 and SubPrice 60 gives
                        ' MainPrice 0, AltPrice 80 and SubPrice 0. A type other than 0, 1 or 2
                        ' keeps all three copied values.
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        ' MRP is copied even when it is 0, and only into MainMRP, regardless of
                        ' the structure type.
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        ' Val reads only the leading number of the text. A value such as "5+2"
                        ' gives 5, so the whole string is copied. A value of "0", or one that
                        ' starts with text, leaves the empty default.
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        ' The notional value is copied unconditionally from the matched row.
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
                ' Tier 2 (Type 3) matches the exact item for any party group listed for the party.
                ' The text from getAccGrpCode is placed directly before -1 inside IN (...), so it
                ' must be empty or end in a separator. An empty result leaves IN (-1).
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    ' MasterCode2ParGrpCode turns the party code into its group code before
                    ' getAccGrpCode expands it into the IN list.
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & MATERIAL_ISSUE & " and Type =3 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 )  and ItemCode = " & ItemCode & "  and VchType = " & MATERIAL_ISSUE & " and Type =3 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
                ' Tier 3 (Type 2) matches the exact party for any item group produced by
                ' getItemGrpCode(ItemGrp). It has no ItemCode filter, so one row can price every
                ' item in those groups.
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    ' The item-group list is closed with -1 in the same way as the party-group
                    ' list.
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & MATERIAL_ISSUE & " and Type =2 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "   and PartyCode = " & LastParty & " and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  ) and VchType = " & MATERIAL_ISSUE & " and Type =2 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
                ' Tier 4 (Type 4) combines the two group lists: the party's groups and the item's
                ' groups, with no exact party or item filter.
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    ' This query calls MasterCode2ParGrpCode and getAccGrpCode again for the same
                    ' party. As a result, the IN list text is rebuilt here rather than reused from
                    ' tier 2.
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & MATERIAL_ISSUE & " and Type =4 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "  and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and ItemGrp in (" & getItemGrpCode(ItemGrp) & "-1  )  and VchType = " & MATERIAL_ISSUE & " and Type =4 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
                ' Tier 5 (Type 9) matches the exact party with no item or item-group filter, so
                ' the matched row applies to any item issued to that party.
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    ' Only the party, voucher type and Type filters remain here. With date-wise
                    ' pricing on, the date bound still applies.
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where   PartyCode = " & LastParty & " and VchType = " & MATERIAL_ISSUE & " and Type =9 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & "    and PartyCode = " & LastParty & " and VchType = " & MATERIAL_ISSUE & " and Type =9 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
                ' Tier 6 (Type 10) is the broadest: any row for the party's groups, regardless of
                ' item. If this also returns nothing, the defaults are returned.
                If PriceFound = False Then
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricing = False Then SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and VchType = " & MATERIAL_ISSUE & " and Type =10 order by Dated desc" Else SQLstr = "SELECT top 1 *  FROM PartyPriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & getAccGrpCode(AppGlobals.MasterData.MasterCode2ParGrpCode(LastParty)) & "-1 ) and VchType = " & MATERIAL_ISSUE & " and Type =10 order by Dated desc"
                    DatabaseHandles.BackupRecordset.Open(SQLstr, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' The field copying here is the same as in every earlier tier, including the
                    ' structure-type clearing. A change to how a matched row is read has to be
                    ' repeated in all six blocks to keep them consistent.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        PriceFound = True
                        If DatabaseHandles.BackupRecordset.Fields("SalePrice").Value <> 0 Then udtreturn.MainPrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("altPrice").Value <> 0 Then udtreturn.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If DatabaseHandles.BackupRecordset.Fields("SubPrice").Value <> 0 Then udtreturn.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        If StructureType = 0 Then
                            udtreturn.AltPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 1 Then
                            udtreturn.MainPrice = 0 : udtreturn.SubPrice = 0
                        ElseIf StructureType = 2 Then
                            udtreturn.MainPrice = 0 : udtreturn.AltPrice = 0
                        End If
                        udtreturn.MainMRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value) > 0 Then udtreturn.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        If Val(DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value) > 0 Then udtreturn.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        udtreturn.NotionalValue = DatabaseHandles.BackupRecordset.Fields("Notional").Value
                    End If
                End If
            End If
        End If
        ' CacheRecordset and BackupRecordset are left open, holding the last query run, when the
        ' function returns.
        LoadDLN_Price = udtreturn
    End Function
End Class
