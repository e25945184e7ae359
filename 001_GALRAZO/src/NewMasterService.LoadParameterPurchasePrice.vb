' Resolves a price set (MRP, sale price, alternate price, sub price, compound discount and
' compound markup) for one item and party, and returns it as a UdtParameterPrice. The result
' starts from the caller's MRP and ListPrice. A configuration row read from Configuration2 then
' picks a single pricing mode. Only the item-master mode and the party-item-wise mode query price
' tables; every other mode returns the starting values. The party-item-wise mode walks four tiers
' of PartyPriceStracture in a fixed order and stops at the first tier that yields a row. The
' method closes and reopens the class-level Recordset2 and BackupRecordset, so it needs
' Connection2 and CompanyConnection to be usable.
Partial Public Class NewMasterService

    'Pricing Functions

    Public Function LoadParameterPurchasePrice(
        ByVal PartyCode As Long, ByVal ItemCode As Long,
        ByVal VchDated As Date, ByVal VchType As Long, ByVal RecType As Long,
        ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String,
        ByVal Param4 As String, ByVal Param5 As String, Optional ByVal MRP As Double = 0.0,
        Optional ByVal ListPrice As Double = 0.0, Optional ByVal UBCBatch As String = "",
        Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "",
        Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "",
        Optional ByVal Param10 As String = "", Optional ByVal Param11 As String = "",
        Optional ByVal Param12 As String = "") As UdtParameterPrice

        ' The function's own name serves as the result variable, so every field is seeded here
        ' before any query runs. Any path that finds nothing returns exactly these seeds,
        ' including both GoTo exits and the multi-price-list flag. For example, an MRP argument of
        ' 120 and a ListPrice of 95 come back unchanged.
        LoadParameterPurchasePrice.MRP = MRP
        LoadParameterPurchasePrice.SalePrice = ListPrice
        LoadParameterPurchasePrice.AltPrice = 0
        LoadParameterPurchasePrice.SubPrice = 0
        ' Compound discount and markup are text fields, seeded with the string "0" rather than a
        ' number. The party tiers later assign the stored column value straight into them.
        LoadParameterPurchasePrice.Compound_Discount = "0"
        LoadParameterPurchasePrice.Compound_Markup = "0"

        ' DWP holds the DateWisePricing flag from configuration. When it is True, every price
        ' query below adds Dated <= the voucher date, so no row dated after VchDated can be
        ' chosen.
        Dim DWP As Boolean
        ' bSWISWO starts False on each call and becomes True as soon as a PartyPriceStracture tier
        ' returns a row. Each later tier checks it first, so the first tier with a match wins and
        ' the rest are skipped.
        Dim bSWISWO As Boolean


        Dim SQLTQ As String
        ' The configuration query renames the raw B-numbered columns to readable aliases, and the
        ' code below reads fields only by these aliases. Renaming an alias here means changing
        ' every Fields lookup that uses it.
        SQLTQ = "SELECT B34 as DateWisePricing,B64 as PP_DefItemMaster,B65 as PP_PartyItemWise,B66 as PP_SamePartySameItem,B67 as PP_AnyPartySameItem,B68 as PP_MultiPriceList"
        SQLTQ = SQLTQ & ",B73 as PDis_DefItemMaster,B74 as PDis_SamePartySameItem,B75 as PDis_AnyPartySameItem,B76 as PDis_PartyItemWise"
        SQLTQ = SQLTQ & ",B81 as PMark_DefItemMaster,B82 as PMark_SamePartySameItem,B83 as PMark_AnyPartySameItem,B84 as PMark_PartyItemWise"
        ' Only the row with masterCode 6 and MasterType 6 is selected, and fields are read from
        ' the recordset's current (first) record without moving through the others.
        SQLTQ = SQLTQ & " FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        ' Recordset2 is a shared member that may still be open from an earlier call. Opening an
        ' ADO recordset that is already open raises an error, so it is closed first whenever its
        ' State is 1 (open).
        If Recordset2.State = 1 Then Recordset2.Close()
        ' Configuration is opened on Connection2, while every price table below is queried through
        ' CompanyConnection, so the two reads go through different connections.
        Recordset2.Open(SQLTQ, Connection2, 2, 4)
        ' With no configuration row, the whole lookup is skipped and the seeded values are
        ' returned as they are.
        If Recordset2.RecordCount > 0 Then
            ' DWP is read once here and reused by every branch below, including all four party
            ' tiers.
            DWP = Recordset2.Fields("DateWisePricing").Value

            ' Mode precedence follows this ElseIf order: item master, same party same item, party
            ' item wise, any party same item, then multi price list. The first flag found True
            ' decides the mode, and the others are ignored even if they are also True.
            If Recordset2.Fields("PP_DefItemMaster").Value = True Then
                ' The item-master mode only queries when date-wise pricing is on. With DWP False
                ' it leaves the caller's MRP and ListPrice untouched and falls through to RetPP.
                If DWP = True Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    ' Selects DateWisePriceStracture rows for this item with Type 4, limited to
                    ' those dated on or before the voucher date. FormatDateLiteral produces the
                    ' date text that is concatenated after the <= operator.
                    SQLTQ = "SELECT top 1 v1,v2,v3,v4 FROM DateWisePriceStracture where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & ""
                    SQLTQ = SQLTQ & " and ItemCode = " & ItemCode & "  and Type = 4 "
                    ' Each parameter filter is added only when the argument has non-blank text
                    ' after Trim, so an empty or all-space argument matches any stored value. For
                    ' example, Param1 "Red" with Param2 "" adds a filter on Parameter1 only.
                    If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 = " & KP_StringValue(Param1) & " "
                    If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 = " & KP_StringValue(Param2) & " "
                    If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 = " & KP_StringValue(Param3) & " "
                    If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 = " & KP_StringValue(Param4) & " "
                    If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 = " & KP_StringValue(Param5) & " "
                    If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                    If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                    If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                    If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                    If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                    If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                    If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                    ' UBCBatch follows the same rule and narrows the rows only when it is
                    ' non-blank.
                    If Len(Trim(UBCBatch)) > 0 Then SQLTQ = SQLTQ & " and UBCBatch = " & KP_StringValue(UBCBatch) & " "
                    ' Sorting newest first under TOP 1 picks the most recent qualifying row. With
                    ' rows dated day 10 and day 20 and a voucher on day 15, the Dated filter drops
                    ' day 20 and the day 10 row is used.
                    SQLTQ = SQLTQ & " order by dated desc "
                    ' BackupRecordset was closed just before this query was built, so this Open
                    ' does not collide with an earlier use of the shared recordset.
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 1, 3)
                    ' When no dated row qualifies, the seeded MRP and ListPrice stay in the
                    ' result.
                    If BackupRecordset.RecordCount > 0 Then
                        ' Unlike the party tiers, v1 and v2 are copied here without a non-zero
                        ' check, so a stored 0 does replace the caller's value. AltPrice, SubPrice
                        ' and both compound fields keep their seeds in this mode.
                        LoadParameterPurchasePrice.MRP = BackupRecordset.Fields("v1").Value
                        LoadParameterPurchasePrice.SalePrice = BackupRecordset.Fields("v2").Value
                    End If
                End If
            ElseIf Recordset2.Fields("PP_SamePartySameItem").Value = True Then
                ' Same-party-same-item mode jumps straight to RetPP, which ends the function with
                ' only the seeded values.
                GoTo RetPP
            ElseIf Recordset2.Fields("PP_PartyItemWise").Value = True Then
                ' Quotes in Param1 to Param5 are doubled because the party tiers later wrap these
                ' five in single quotes by hand. For example, A'B becomes A''B and the clause
                ' reads Parameter1 ='A''B'. Param6 to Param12 are left alone here and go through
                ' KP_StringValue instead.
                Param1 = Replace(Param1, "'", "''")
                Param2 = Replace(Param2, "'", "''")
                Param3 = Replace(Param3, "'", "''")
                Param4 = Replace(Param4, "'", "''")
                Param5 = Replace(Param5, "'", "''")
                ' bSWISWO is a fresh local that nothing has set yet, so this first tier always
                ' runs. It matches rows on ItemCode and PartyCode with Type 5.
                If bSWISWO = False Then
                    ' Closed before reuse because the shared recordset may still be open from an
                    ' earlier call.
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    ' A first query reads only ApplyOn from the newest matching row and ignores
                    ' the parameters; its value decides how the second query filters parameters.
                    ' Without DWP there is no date bound, so a row dated after the voucher can
                    ' still be the newest.
                    If DWP = False Then
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 2 & " And Type = 5"
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' The date-wise variant is the same ApplyOn query, bounded by Dated <=
                        ' VchDated.
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        SQLTQ = SQLTQ & " and VchType = " & 2 & " and Type =5 "
                        SQLTQ = SQLTQ & " order by Dated desc "
                    End If
                    ' The ApplyOn lookup and the price lookup share BackupRecordset, so each one
                    ' must be closed before the next Open.
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    ' RcdType defaults to 0, which means "filter on every non-blank parameter". It
                    ' is replaced only when a row exists and its ApplyOn converts to a non-zero
                    ' number.
                    Dim RcdType As Integer = 0
                    If BackupRecordset.RecordCount > 0 Then
                        ' CDbl lets an ApplyOn stored as text or as a number be compared with 0.
                        ' The assignment on the next line then narrows it to Integer.
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then
                            RcdType = BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    ' Closed again so the same recordset can be opened for the full price row.
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    ' The second query fetches the whole price row using the same item, party,
                    ' VchType and Type filters as the ApplyOn query, plus parameter filters chosen
                    ' by RcdType.
                    If DWP = False Then
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 2 & " And Type = 5"
                        ' When RcdType is 0, each non-blank parameter becomes an AND filter, so a
                        ' row must match every parameter the caller supplied.
                        If RcdType = 0 Then
                            ' Param1 was quote-doubled above, so wrapping it in single quotes here
                            ' gives a well-formed SQL string literal.
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            ' From Param6 on, the clause uses the text returned by KP_StringValue
                            ' directly, with no quotes added around it.
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            ' A non-zero RcdType restricts matching to a single parameter column:
                            ' ApplyOn 1 compares only Parameter1 and ignores every other argument.
                            ' The comparison is added even when Param1 is blank, in which case the
                            ' stored Parameter1 must equal that blank text.
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            ' For Parameter10, 11 and 12, ApplyOn is compared against the
                            ' constants PURCHASE_RETURN, MATERIAL_ISSUE and SALE_ORDER rather than
                            ' literals. An ApplyOn equal to none of the listed values adds no
                            ' parameter filter at all.
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        ' Newest first, so the latest row that passes every filter is the one
                        ' read.
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Same as the undated query but bounded by Dated <= VchDated. The RcdType
                        ' chain below mirrors the one above, so a change to either chain has to be
                        ' made in both.
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        SQLTQ = SQLTQ & " and VchType = " & 2 & " and Type =5 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc "
                    End If
                    ' Opened with the same cursor and lock arguments as the ApplyOn query that
                    ' came before it.
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    If BackupRecordset.RecordCount > 0 Then
                        ' Setting bSWISWO here stops all later tiers, even if this row holds zero
                        ' in every price column.
                        bSWISWO = True
                        ' Each column overrides its seed only when it converts to a non-zero
                        ' number. For example, with an MRP argument of 120, a stored MRP of 0 and
                        ' a stored SalePrice of 95, the result keeps MRP 120 and takes SalePrice
                        ' 95.
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterPurchasePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterPurchasePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterPurchasePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterPurchasePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        ' CompDiscount and CompMarkup are tested as numbers through CDbl but
                        ' assigned as their raw field values to the text fields.
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                    End If
                End If
                ' Second tier, reached only when the party-and-item tier found no row. The party
                ' code is passed through MasterData.MasterCode2ParGrpCode and matched against
                ' PartyGrp on rows with Type 6.
                If bSWISWO = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DWP = False Then
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' The MasterCode2ParGrpCode result sits inside IN ( ), so whatever text it
                        ' returns is used directly as the list of PartyGrp values.
                        SQLTQ = SQLTQ & " where ItemCode = " & ItemCode & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 2 & " And Type = 6"
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        SQLTQ = SQLTQ & " and VchType = " & 2 & " and Type =6 "
                        SQLTQ = SQLTQ & " order by Dated desc "
                    End If
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    ' RcdType is declared inside each tier's block, so every tier starts from 0
                    ' and reads its own ApplyOn. A value from an earlier tier never carries over.
                    Dim RcdType As Integer = 0
                    If BackupRecordset.RecordCount > 0 Then
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then
                            RcdType = BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    If DWP = False Then
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price row for the party group and the exact item, with the same
                        ' parameter rules as the first tier.
                        SQLTQ = SQLTQ & " where PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )   "
                        SQLTQ = SQLTQ & " and ItemCode = " & ItemCode & "  and VchType = " & 2 & " and Type =6 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-bounded variant of the party-group tier. It uses the same Dated <=
                        ' VchDated rule, so a price dated after the voucher is skipped.
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )   "
                        SQLTQ = SQLTQ & " and ItemCode = " & ItemCode & "  and VchType = " & 2 & " and Type =6 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    End If
                    ' The tier's price row is opened only after its own ApplyOn lookup has been
                    ' closed.
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    ' A hit here ends the cascade, and fields are applied with the same non-zero
                    ' override rule as the first tier.
                    If BackupRecordset.RecordCount > 0 Then
                        bSWISWO = True
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterPurchasePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterPurchasePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterPurchasePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterPurchasePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                    End If
                End If
                ' Third tier: the exact party, with the item code passed through
                ' MasterCode2ParGrpCode and matched to ItemGrp on rows with Type 7.
                If bSWISWO = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DWP = False Then
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Here the converted item code is compared with =, so it must produce a
                        ' single value. PartyCode sits in an IN list that holds just this one
                        ' code.
                        SQLTQ = SQLTQ & " where ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & "  ) And VchType = " & 2 & " And Type = 7"
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & "  ) "
                        SQLTQ = SQLTQ & " and VchType = " & 2 & " and Type =7 "
                        SQLTQ = SQLTQ & " order by Dated desc "
                    End If
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    Dim RcdType As Integer = 0
                    If BackupRecordset.RecordCount > 0 Then
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then
                            RcdType = BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    If DWP = False Then
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price row for the exact party and the item's converted group, with
                        ' parameter filters chosen by this tier's own RcdType.
                        SQLTQ = SQLTQ & " where PartyCode in (" & PartyCode & "  )  "
                        SQLTQ = SQLTQ & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 2 & " and Type =7 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-bounded variant of the third tier, so only rows dated on or before
                        ' VchDated qualify.
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyCode in (" & PartyCode & "  )  "
                        SQLTQ = SQLTQ & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 2 & " and Type =7 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    End If
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    If BackupRecordset.RecordCount > 0 Then
                        ' As in the earlier tiers, a row found here marks the lookup as done and
                        ' blocks the fourth tier.
                        bSWISWO = True
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterPurchasePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterPurchasePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterPurchasePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterPurchasePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                    End If
                End If
                ' Fourth and last tier: both the item and the party are converted by
                ' MasterCode2ParGrpCode and matched to ItemGrp and PartyGrp on rows with Type 8.
                ' If this tier also finds nothing, the result still holds the seeds.
                If bSWISWO = False Then
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()
                    If DWP = False Then
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' MasterCode2ParGrpCode is called twice in this query, once for ItemCode
                        ' with = and once for PartyCode inside IN.
                        SQLTQ = SQLTQ & " where ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 2 & " And Type = 8"
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        SQLTQ = SQLTQ & " and VchType = " & 2 & " and Type =8 "
                        SQLTQ = SQLTQ & " order by Dated desc "
                    End If
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    Dim RcdType As Integer = 0
                    If BackupRecordset.RecordCount > 0 Then
                        If CDbl(BackupRecordset.Fields("ApplyOn").Value) <> 0 Then
                            RcdType = BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    If BackupRecordset.State = 1 Then BackupRecordset.Close()

                    If DWP = False Then
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price row for the item group and party group, with parameters filtered
                        ' as in the earlier tiers.
                        SQLTQ = SQLTQ & " where PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        SQLTQ = SQLTQ & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 2 & " and Type =8 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    Else
                        SQLTQ = "SELECT top 1 *  FROM PartyPriceStracture "
                        SQLTQ = SQLTQ & " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        SQLTQ = SQLTQ & " and ItemGrp = " & MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 2 & " and Type =8 "
                        If RcdType = 0 Then
                            If Len(Trim(Param1)) > 0 Then SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then SQLTQ = SQLTQ & " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then SQLTQ = SQLTQ & " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then SQLTQ = SQLTQ & " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then SQLTQ = SQLTQ & " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then SQLTQ = SQLTQ & " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then SQLTQ = SQLTQ & " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then SQLTQ = SQLTQ & " and Parameter12 = " & KP_StringValue(Param12) & " "
                        ElseIf RcdType = 1 Then
                            SQLTQ = SQLTQ & " and Parameter1 ='" & Param1 & "' "
                        ElseIf RcdType = 2 Then
                            SQLTQ = SQLTQ & " and Parameter2 ='" & Param2 & "' "
                        ElseIf RcdType = 3 Then
                            SQLTQ = SQLTQ & " and Parameter3 ='" & Param3 & "' "
                        ElseIf RcdType = 4 Then
                            SQLTQ = SQLTQ & " and Parameter4 ='" & Param4 & "' "
                        ElseIf RcdType = 5 Then
                            SQLTQ = SQLTQ & " and Parameter5 ='" & Param5 & "' "
                        ElseIf RcdType = 6 Then
                            SQLTQ = SQLTQ & " and Parameter6 =" & KP_StringValue(Param6) & " "
                        ElseIf RcdType = 7 Then
                            SQLTQ = SQLTQ & " and Parameter7 =" & KP_StringValue(Param7) & " "
                        ElseIf RcdType = 8 Then
                            SQLTQ = SQLTQ & " and Parameter8 =" & KP_StringValue(Param8) & " "
                        ElseIf RcdType = 9 Then
                            SQLTQ = SQLTQ & " and Parameter9 =" & KP_StringValue(Param9) & " "
                        ElseIf RcdType = PURCHASE_RETURN Then
                            SQLTQ = SQLTQ & " and Parameter10 =" & KP_StringValue(Param10) & " "
                        ElseIf RcdType = MATERIAL_ISSUE Then
                            SQLTQ = SQLTQ & " and Parameter11 =" & KP_StringValue(Param11) & " "
                        ElseIf RcdType = SALE_ORDER Then
                            SQLTQ = SQLTQ & " and Parameter12 =" & KP_StringValue(Param12) & " "
                        End If
                        SQLTQ = SQLTQ & " order by Dated desc"
                    End If
                    ' BackupRecordset is left open after this final lookup. Later calls close it
                    ' through the State check before reusing it.
                    BackupRecordset.Open(SQLTQ, CompanyConnection, 2, 4)
                    If BackupRecordset.RecordCount > 0 Then
                        bSWISWO = True
                        If CDbl(BackupRecordset.Fields("MRP").Value) <> 0 Then LoadParameterPurchasePrice.MRP = BackupRecordset.Fields("MRP").Value
                        If CDbl(BackupRecordset.Fields("SalePrice").Value) <> 0 Then LoadParameterPurchasePrice.SalePrice = BackupRecordset.Fields("SalePrice").Value
                        If CDbl(BackupRecordset.Fields("altPrice").Value) <> 0 Then LoadParameterPurchasePrice.AltPrice = BackupRecordset.Fields("altPrice").Value
                        If CDbl(BackupRecordset.Fields("SubPrice").Value) <> 0 Then LoadParameterPurchasePrice.SubPrice = BackupRecordset.Fields("SubPrice").Value
                        If CDbl(BackupRecordset.Fields("CompDiscount").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Discount = BackupRecordset.Fields("CompDiscount").Value
                        If CDbl(BackupRecordset.Fields("CompMarkup").Value) <> 0 Then LoadParameterPurchasePrice.Compound_Markup = BackupRecordset.Fields("CompMarkup").Value
                    End If
                End If
            ElseIf Recordset2.Fields("PP_AnyPartySameItem").Value = True Then
                ' Any-party-same-item mode also exits through RetPP with the seeded values.
                GoTo RetPP

            ElseIf Recordset2.Fields("PP_MultiPriceList").Value = True Then

            End If
' RetPP is the shared exit inside the configuration If. Both GoTo jumps, the multi-price-list flag
' and every finished branch arrive here and return whatever has been assigned to the function
' result.
RetPP:
        End If

    End Function

End Class
