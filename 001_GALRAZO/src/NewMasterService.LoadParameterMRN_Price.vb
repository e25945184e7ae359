' Looks up a party-specific price for one item on a voucher by searching PartyPriceStracture from
' the most specific match to the broadest, and stops at the first row found. The single function
' first reads two Configuration2 flags through the shared cache recordset. When party-wise pricing
' is enabled, it then tries four stages in order through the shared backup recordset: Type 5
' (party and item), Type 6 (party group and item), Type 7 (party and item group) and Type 8 (party
' group and item group). Each stage reads the ApplyOn value of its newest row, which decides which
' of the twelve parameter columns to match, and then fetches the newest full row under those
' filters. Values from the matching row replace the caller's MRP and list price only where the
' stored value is nonzero. When nothing matches, the seeded structure is returned.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ADODB
Imports System.Math
Imports System.Linq
Partial Public Class NewMasterService
    ''' <summary>
    ''' Returns a UdtParameterPrice for one item, party and voucher date. Param1 through Param12 are
    ''' compared with the columns Parameter1 through Parameter12. A blank value normally leaves its
    ''' column unfiltered, but when a stage's ApplyOn names that column the blank itself is matched.
    ''' MRP and ListPrice seed the result and survive wherever the matched row stores zero, so a
    ''' caller with no table entry gets its own figures back.
    ''' </summary>
    Public Function LoadParameterMRN_Price(ByVal PartyCode As Long, ByVal ItemCode As Long, ByVal VchDated As Date, ByVal VchType As Long, ByVal RecType As Long, _
                                           ByVal Param1 As String, ByVal Param2 As String, ByVal Param3 As String, ByVal Param4 As String, ByVal Param5 As String, Optional ByVal MRP As Double = 0, Optional ByVal ListPrice As Double = 0, Optional ByVal Param6 As String = "", Optional ByVal Param7 As String = "", _
                                           Optional ByVal Param8 As String = "", Optional ByVal Param9 As String = "", Optional ByVal Param10 As String = "", _
                                           Optional ByVal Param11 As String = "", Optional ByVal Param12 As String = "") As UdtParameterPrice
        ' Stays False unless the Configuration2 row for masterCode 6 and MasterType 6 exists with
        ' its B34 flag set. When it is True, every PartyPriceStracture query below also requires
        ' Dated to be on or before VchDated.
        Dim DateWisePricingMaintain As Boolean
        ' The result is built in the function-name variable. These seeds are what Return hands
        ' back when party-wise pricing is off, when no stage matches, or when a matched row stores
        ' zero in a price column.
        LoadParameterMRN_Price.MRP = MRP
        LoadParameterMRN_Price.SalePrice = ListPrice

        ' AltPrice and SubPrice have no caller-supplied seed, so they start at zero and only a
        ' nonzero stored value changes them.
        LoadParameterMRN_Price.AltPrice = 0
        LoadParameterMRN_Price.SubPrice = 0
        LoadParameterMRN_Price.Compound_Discount = ""
        LoadParameterMRN_Price.Compound_Markup = ""
        LoadParameterMRN_Price.SaleManCommison = ""

        ' Doubling single quotes stops Param1 to Param5 from ending the quoted literals they are
        ' pasted into below. For example, O'Neil becomes O''Neil in the SQL text and still
        ' compares equal to a stored O'Neil. Param6 to Param12 are not changed here; they pass
        ' through KP_StringValue where they are used.
        Param1 = Replace(Param1, "'", "''")
        Param2 = Replace(Param2, "'", "''")
        Param3 = Replace(Param3, "'", "''")
        Param4 = Replace(Param4, "'", "''")
        Param5 = Replace(Param5, "'", "''")

        Dim mSql As String = ""
        ' B34 from the masterCode 6, MasterType 6 configuration row is aliased DateWisePricing and
        ' decides which of two query shapes every stage below builds.
        mSql = "SELECT B34 as DateWisePricing FROM Configuration2 where masterCode = 6 and MasterType = 6 "
        ' CacheRecordset is shared through DatabaseHandles and may still be open from an earlier
        ' caller. State 1 is adStateOpen, and ADO raises an error when Open is called on a
        ' recordset that is already open, so it is closed first.
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        ' Only the first returned row is read. With no row, the flag keeps its default of False
        ' and the undated query shapes are used.
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            DateWisePricingMaintain = DatabaseHandles.CacheRecordset.Fields("DateWisePricing").Value
        End If

        ' Starts False and becomes True at the first stage that returns a price row. Each later
        ' stage checks it, so the search ends at the most specific match and at most one stage
        ' fills the result.
        Dim RecFound As Boolean
        ' B24, aliased EnablePartyWise, switches the whole lookup on. Without this row, or with
        ' the flag False, the function skips every stage and returns its seeded values unchanged.
        mSql = "SELECT B24 as EnablePartyWise,V23 as PriceStrucMode FROM Configuration2 where masterCode = 6 and MasterType = 5 "
        If DatabaseHandles.CacheRecordset.State = 1 Then DatabaseHandles.CacheRecordset.Close()
        DatabaseHandles.CacheRecordset.Open(mSql, DatabaseHandles.CacheConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
        If DatabaseHandles.CacheRecordset.RecordCount > 0 Then
            If DatabaseHandles.CacheRecordset.Fields("EnablePartyWise").Value = True Then
                ' Stage one, Type 5: exact party with exact item. RecFound is still False at this
                ' point, so whenever party-wise pricing is enabled this stage runs.
                If RecFound = False Then
                    ' BackupRecordset on BackupConnection carries every PartyPriceStracture read.
                    ' Like the cache handles it is shared, so each reuse closes it first if it is
                    ' open.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' The first query of the stage reads only ApplyOn from the newest Type 5
                        ' row for this item and party, with no parameter filter. ApplyOn therefore
                        ' comes from whichever row is latest, even if that row's parameters differ
                        ' from the ones passed in. Every query in the function is fixed to VchType
                        ' 4.
                        mSql += " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 4 & " And Type = 5"
                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Date-wise form: the Dated filter uses the voucher date literal built by
                        ' SqlFormatter.FormatDateLiteral, so the newest row on or before the
                        ' voucher wins. Given rows dated day 10 and day 40 and a voucher on day
                        ' 25, the day 10 row is chosen.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        mSql += " and VchType = " & 4 & " and Type =5 "
                        mSql += " order by Dated desc "
                    End If

                    ' Both queries open the backup recordset with a dynamic cursor and batch
                    ' optimistic locking, and the code only reads from it.
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' Zero means every non-blank parameter is filtered, and a nonzero value names
                    ' the single parameter column to match. It stays zero when no row exists or
                    ' the stored ApplyOn is zero.
                    Dim btApplyOn As Integer = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) = 0 Then
                            btApplyOn = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    ' Closed before being reopened for the price-row query, for the same reason as
                    ' the configuration reads.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        ' The second query of the stage fetches the whole row, so that MRP,
                        ' SalePrice, altPrice, SubPrice, CompDiscount and CompMarkup can all be
                        ' copied from it.
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        mSql += " where ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & " And VchType = " & 4 & " And Type = 5"
                        ' When ApplyOn is 0, each parameter that is not blank after trimming adds
                        ' an equality filter and blank ones leave their column open. With Param1
                        ' 'Red', Param2 holding only spaces and the rest empty, only Parameter1
                        ' ='Red' is added, so rows with any Parameter2 value qualify.
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            ' Param6 to Param12 are spliced in through whatever KP_StringValue
                            ' returns, with no quotes written here, whereas Param1 to Param5 are
                            ' wrapped in quotes inline.
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' When ApplyOn is nonzero, exactly one column is filtered and all
                            ' other parameters are ignored. For example, ApplyOn 3 with Param3
                            ' 'XL' adds only Parameter3 ='XL'. The chosen value is used even when
                            ' blank, so a blank Param3 matches only rows whose Parameter3 is an
                            ' empty string. A nonzero ApplyOn that matches none of the branches
                            ' adds no parameter filter.
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If

                        ' Top 1 combined with ordering by Dated descending picks the newest row
                        ' that passes every filter.
                        mSql += " order by Dated desc"
                    Else
                        ' Date-wise form of the same price query. It adds the Dated cut-off, and
                        ' the ApplyOn rule for parameters works exactly as in the undated branch.
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyCode = " & PartyCode & ""
                        mSql += " and VchType = " & 4 & " and Type =5 "

                        ' Same parameter rule as above: with ApplyOn 0 every non-blank value is
                        ' filtered; otherwise only the one named column is, blank or not.
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else

                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If


                        End If

                        mSql += " order by Dated desc "
                    End If
                    ' Runs whichever price query the branches above built, dated or undated, using
                    ' the broad or the single-column parameter filter.
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' Any returned row ends the search, because RecFound now skips the three
                    ' broader stages below.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        RecFound = True
                        ' Each price column replaces its seed only when the stored value is not
                        ' zero, so a zero in the table keeps the caller's figure. For example,
                        ' with a caller MRP of 120 and a stored row of MRP 0 and SalePrice 95, the
                        ' result carries MRP 120 and SalePrice 95.
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) = 0 Then LoadParameterMRN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) = 0 Then LoadParameterMRN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) = 0 Then LoadParameterMRN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) = 0 Then LoadParameterMRN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        ' The compound discount and markup strings are copied exactly as stored,
                        ' with no zero or blank test, and replace the empty defaults.
                        LoadParameterMRN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterMRN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        ' Salesman commission is set to an empty string on every path through this
                        ' function.
                        LoadParameterMRN_Price.SaleManCommison = ""
                    End If
                End If

                '---check only Party Group wise

                If RecFound = False Then
                    ' Stage two, Type 6: exact item with the party's group. It runs only when
                    ' stage one found no row, and repeats the ApplyOn read and the price-row read
                    ' with PartyGrp in place of PartyCode.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' The value returned by AppGlobals.MasterData.MasterCode2ParGrpCode for
                        ' the party is pasted inside IN ( ), so it is matched as a list of group
                        ' codes. The helper is called again for each query that needs it.
                        mSql += " where ItemCode = " & ItemCode & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 4 & " And Type = 6"
                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Same date cut-off as stage one: only the newest Type 6 row on or before
                        ' the voucher date supplies ApplyOn.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemCode = " & ItemCode & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        mSql += " and VchType = " & 4 & " and Type =6 "
                        mSql += " order by Dated desc "
                    End If

                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)

                    ' A fresh btApplyOn for this stage, initialised to zero, so an ApplyOn read in
                    ' stage one never carries into this stage's filters.
                    Dim btApplyOn As Integer = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) = 0 Then
                            btApplyOn = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    ' Closed again before the price-row query reuses the same shared recordset.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price-row query for stage two. It uses the same party-group list, item,
                        ' VchType 4 and Type 6 as the ApplyOn read, and the parameter filters
                        ' below follow the same ApplyOn rule as stage one.
                        mSql += " where PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        mSql += " and ItemCode = " & ItemCode & "  and VchType = " & 4 & " and Type =6 "
                        ' With ApplyOn 0, each non-blank parameter narrows the group-wide rows, in
                        ' the same way it narrowed the exact-party rows in stage one.
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            ' A nonzero ApplyOn from the newest Type 6 row restricts matching to
                            ' that single column, even if the caller passed values for the others.
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If

                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-wise stage two combines the cut-off date with the same group list
                        ' from MasterCode2ParGrpCode.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        mSql += " and ItemCode = " & ItemCode & "  and VchType = " & 4 & " and Type =6 "
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If

                        mSql += " order by Dated desc"
                    End If
                    ' Runs the stage two price query; the selected row is the newest group-level
                    ' price under these filters.
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' A match here copies the same fields under the same nonzero rule, and stops
                    ' stages three and four.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        RecFound = True
                        ' Prices found at group level follow the same rule: a stored zero leaves
                        ' the caller's MRP, ListPrice or the zero AltPrice and SubPrice seeds in
                        ' place.
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) = 0 Then LoadParameterMRN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) = 0 Then LoadParameterMRN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) = 0 Then LoadParameterMRN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) = 0 Then LoadParameterMRN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterMRN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterMRN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterMRN_Price.SaleManCommison = ""
                    End If
                End If

                '------------check only Item Group wise
                If RecFound = False Then
                    ' Stage three, Type 7: exact party with the item's group. It is tried only if
                    ' neither of the exact-item stages found a row.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' ItemGrp is compared with = to the value MasterCode2ParGrpCode returns
                        ' for ItemCode, the same helper used for the party group. PartyCode is
                        ' placed inside IN ( ) on its own, which matches that one code.
                        mSql += " where ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & ") And VchType = " & 4 & " And Type = 7"
                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Date-wise ApplyOn read for stage three, limited to rows on or before the
                        ' voucher date.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyCode in (" & PartyCode & ") "
                        mSql += " and VchType = " & 4 & " and Type =7 "
                        mSql += " order by Dated desc "
                    End If
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' Reset to zero for this stage; it takes the ApplyOn of the newest Type 7 row
                    ' only when that value is nonzero.
                    Dim btApplyOn As Integer = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) = 0 Then
                            btApplyOn = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If

                    ' Closed before the stage three price-row query reopens the shared recordset.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price-row query for stage three. Its party, item-group, VchType and Type
                        ' filters mirror the ApplyOn read above, and the parameter conditions are
                        ' added next.
                        mSql += " where PartyCode in (" & PartyCode & ")  "
                        mSql += " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 4 & " and Type =7 "
                        ' Same parameter rule as the earlier stages: all non-blank values when
                        ' ApplyOn is 0, otherwise only the one named column.
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If

                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-wise stage three keeps the exact party and item group and adds the
                        ' voucher-date cut-off.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyCode in (" & PartyCode & ")  "
                        mSql += " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 4 & " and Type =7 "
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If
                        mSql += " order by Dated desc"
                    End If
                    ' Runs the stage three price query against the backup connection.
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' A returned row fills the result as in the earlier stages and prevents stage
                    ' four from running.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        RecFound = True
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) = 0 Then LoadParameterMRN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) = 0 Then LoadParameterMRN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) = 0 Then LoadParameterMRN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) = 0 Then LoadParameterMRN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterMRN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterMRN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterMRN_Price.SaleManCommison = ""
                    End If
                End If

                '--------check Party Group wise and item Grp wise

                If RecFound = False Then
                    ' Stage four, Type 8: the party's group with the item's group. This is the
                    ' broadest combination and the last one tried; if it also finds nothing, the
                    ' seeded values are returned.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Both group values come from MasterCode2ParGrpCode: the item's value in a
                        ' single = comparison and the party's value as an IN list.
                        mSql += " where ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) And VchType = " & 4 & " And Type = 8"
                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 ApplyOn  FROM PartyPriceStracture "
                        ' Date-wise ApplyOn read for stage four, with the same cut-off as every
                        ' other stage.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " And ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & " And PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  ) "
                        mSql += " and VchType = " & 4 & " and Type =8 "
                        mSql += " order by Dated desc "
                    End If
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' Fresh ApplyOn for the last stage; zero if no Type 8 row exists or its stored
                    ' ApplyOn is zero.
                    Dim btApplyOn As Integer = 0
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value) = 0 Then
                            btApplyOn = DatabaseHandles.BackupRecordset.Fields("ApplyOn").Value
                        End If
                    End If
                    ' Closed before the final price-row query reuses the shared recordset.
                    If DatabaseHandles.BackupRecordset.State = 1 Then DatabaseHandles.BackupRecordset.Close()
                    If DateWisePricingMaintain = False Then
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Price-row query for stage four, filtered on both groups, VchType 4 and
                        ' Type 8, plus the parameter conditions chosen by ApplyOn.
                        mSql += " where PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        mSql += " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 4 & " and Type =8 "
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If

                        mSql += " order by Dated desc"
                    Else
                        mSql = "SELECT top 1 *  FROM PartyPriceStracture "
                        ' Date-wise stage four: both group filters plus the voucher-date cut-off,
                        ' newest qualifying row first.
                        mSql += " where Dated <= " & SqlFormatter.FormatDateLiteral(VchDated, 0, False) & " and PartyGrp in (" & AppGlobals.MasterData.MasterCode2ParGrpCode(PartyCode) & "  )  "
                        mSql += " and ItemGrp = " & AppGlobals.MasterData.MasterCode2ParGrpCode(ItemCode) & "  and VchType = " & 4 & " and Type =8 "
                        If btApplyOn = 0 Then
                            If Len(Trim(Param1)) > 0 Then mSql += " and Parameter1 ='" & Param1 & "' "
                            If Len(Trim(Param2)) > 0 Then mSql += " and Parameter2 ='" & Param2 & "' "
                            If Len(Trim(Param3)) > 0 Then mSql += " and Parameter3 ='" & Param3 & "' "
                            If Len(Trim(Param4)) > 0 Then mSql += " and Parameter4 ='" & Param4 & "' "
                            If Len(Trim(Param5)) > 0 Then mSql += " and Parameter5 ='" & Param5 & "' "
                            If Len(Trim(Param6)) > 0 Then mSql += " and Parameter6 = " & KP_StringValue(Param6) & " "
                            If Len(Trim(Param7)) > 0 Then mSql += " and Parameter7 = " & KP_StringValue(Param7) & " "
                            If Len(Trim(Param8)) > 0 Then mSql += " and Parameter8 = " & KP_StringValue(Param8) & " "
                            If Len(Trim(Param9)) > 0 Then mSql += " and Parameter9 = " & KP_StringValue(Param9) & " "
                            If Len(Trim(Param10)) > 0 Then mSql += " and Parameter10 = " & KP_StringValue(Param10) & " "
                            If Len(Trim(Param11)) > 0 Then mSql += " and Parameter11 = " & KP_StringValue(Param11) & " "
                            If Len(Trim(Param12)) > 0 Then mSql += " and Parameter12 = " & KP_StringValue(Param12) & " "
                        Else
                            If btApplyOn = 1 Then
                                mSql += " and Parameter1 ='" & Param1 & "' "
                            ElseIf btApplyOn = 2 Then
                                mSql += " and Parameter2 ='" & Param2 & "' "
                            ElseIf btApplyOn = 3 Then
                                mSql += " and Parameter3 ='" & Param3 & "' "
                            ElseIf btApplyOn = 4 Then
                                mSql += " and Parameter4 ='" & Param4 & "' "
                            ElseIf btApplyOn = 5 Then
                                mSql += " and Parameter5 ='" & Param5 & "' "
                            ElseIf btApplyOn = 6 Then
                                mSql += " and Parameter6 =" & KP_StringValue(Param6) & " "
                            ElseIf btApplyOn = 7 Then
                                mSql += " and Parameter7 =" & KP_StringValue(Param7) & " "
                            ElseIf btApplyOn = 8 Then
                                mSql += " and Parameter8 =" & KP_StringValue(Param8) & " "
                            ElseIf btApplyOn = 9 Then
                                mSql += " and Parameter9 =" & KP_StringValue(Param9) & " "
                            ElseIf btApplyOn = PURCHASE_RETURN Then
                                mSql += " and Parameter10 =" & KP_StringValue(Param10) & " "
                            ElseIf btApplyOn = MATERIAL_ISSUE Then
                                mSql += " and Parameter11 =" & KP_StringValue(Param11) & " "
                            ElseIf btApplyOn = SALE_ORDER Then
                                mSql += " and Parameter12 =" & KP_StringValue(Param12) & " "
                            End If

                        End If
                        mSql += " order by Dated desc"
                    End If
                    ' Runs the last price query. Its recordset is the one still open when the
                    ' function returns, and the next reuse's State check closes it.
                    DatabaseHandles.BackupRecordset.Open(mSql, DatabaseHandles.BackupConnection, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockBatchOptimistic)
                    ' A row here fills the result in the same way as in the earlier stages.
                    If DatabaseHandles.BackupRecordset.RecordCount > 0 Then
                        RecFound = True
                        ' As before, only nonzero stored prices are copied. AltPrice and SubPrice,
                        ' seeded at zero, stay zero unless this row stores nonzero values.
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("MRP").Value) = 0 Then LoadParameterMRN_Price.MRP = DatabaseHandles.BackupRecordset.Fields("MRP").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SalePrice").Value) = 0 Then LoadParameterMRN_Price.SalePrice = DatabaseHandles.BackupRecordset.Fields("SalePrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("altPrice").Value) = 0 Then LoadParameterMRN_Price.AltPrice = DatabaseHandles.BackupRecordset.Fields("altPrice").Value
                        If Not CDbl(DatabaseHandles.BackupRecordset.Fields("SubPrice").Value) = 0 Then LoadParameterMRN_Price.SubPrice = DatabaseHandles.BackupRecordset.Fields("SubPrice").Value
                        LoadParameterMRN_Price.Compound_Discount = DatabaseHandles.BackupRecordset.Fields("CompDiscount").Value
                        LoadParameterMRN_Price.Compound_Markup = DatabaseHandles.BackupRecordset.Fields("CompMarkup").Value
                        LoadParameterMRN_Price.SaleManCommison = ""
                    End If
                End If
            End If
        End If

        ' Returns the structure after at most one stage has filled it. With party-wise pricing off
        ' or no match at any stage, it holds the caller's MRP and ListPrice, zero AltPrice and
        ' SubPrice, and empty strings.
        Return LoadParameterMRN_Price
    End Function
    
End Class
