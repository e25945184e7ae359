' Builds a stock reconciliation report that compares, for each item and location pair, quantities
' and optional values taken from opening balances plus transactions against the same figures
' summed from per-parameter detail rows. loadItemVsParameter reads the positional filter list and
' rebuilds the ListView columns for the chosen unit mode. It runs one grouped query for the
' item-side totals, then for each result row runs a second query split by the configured number of
' parameter columns. A row is listed only when the two sides differ at two decimals, and each
' listed figure is also added into the caller's footer totals array. Progress and cancellation go
' through shared AppGlobals flags.
Partial Public Class MixReport3

    ''' <summary>
    ''' ReportFilters is read by position: 0 item scope (ALL, GROUP, ONE, CATEGORY, SELECTED), 1
    ''' group name, 2 item or category name, 3 location scope, 4 location group name, 5 location
    ''' name, 6 as-on date, 7 unit mode, 8 show-all flag, 9 amount flag. The filled ListView and the
    ''' accumulated Throw_Total_Footer strings are the results the caller gets back.
    ''' </summary>
    Public Sub loadItemVsParameter(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim regcnt As Integer
        Dim bvchtype3 As String
        Dim udtParameterReportConfig As ConfigurationInfo.udtInvParameterSetting
        ' ReportReload acts as a one-shot latch. The first call sets it to True and loads the
        ' report. A later call made while RefreshReport is checked and the latch is still True
        ' only resets the progress state and returns. The caller must clear the latch to force a
        ' reload.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        ' The labels and the totals array are handed to clearFooter before any row is added into
        ' Throw_Total_Footer. The totals accumulate across every listed row of this run.
        clearFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        LableHading.Text = "Stock Value Reconcilation Item v/s Parameter"

        ' Columns are rebuilt on every run because the set of quantity and amount columns depends
        ' on the unit mode and the amount flag.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Dim bmastercode2 As Long
        bmastercode2 = -1

        ' bmastercode2 selects which parameter configuration is loaded. For a single item it is
        ' the parent group of that item's code. For a group it is the code of the named group. For
        ' any other scope it starts at -1.
        If ReportFilters.Item(0) = "ONE" Then
            bmastercode2 = ms.MasterCode2ParGrpCode(ms.MasterName2Code(ReportFilters.Item(2), 6, 0))
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            bmastercode2 = ms.MasterName2Code(ReportFilters.Item(1), 5, 0)
        End If

        Dim TmpgrpMasterDetail As New MasterConfig.udtMasterItemGrp
        TmpgrpMasterDetail = grpMaster.LoadItemGrpMaster(bmastercode2)
        ' A group whose ParameterConfigType is 0 falls back to -1, the same key used for the ALL,
        ' SELECTED and CATEGORY scopes.
        If TmpgrpMasterDetail.ParameterConfigType = 0 Then
            bmastercode2 = -1
        End If
        If ReportFilters.Item(0) = "ALL" Or ReportFilters.Item(0) = "SELECTED" Or ReportFilters.Item(0) = "CATEGORY" Then
            bmastercode2 = -1
        End If

        ' SrNo in this configuration decides how many parameter columns, from 1 to 5, split the
        ' parameter-side rows further down.
        udtParameterReportConfig = pRep.LoadConfigParameter(bmastercode2)

        ' The item-side columns written here must match, in order and in count, the values written
        ' into mrow in the row loop. "All" always shows three units. "Both" shows main plus
        ' whichever alternate and sub units are enabled. Any other mode shows a single quantity
        ' column. The amount column is added only when filter 9 is "Y".
        MastList.Columns.Add("Item Detail", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 200, HorizontalAlignment.Right)
        If ReportFilters.Item(7) = "All" Then
            MastList.Columns.Add("Item Main Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Item Alt Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Item Sub Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Item Amt.", 150, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters.Item(7) = "Both" Then
            MastList.Columns.Add("Item Main Qty.", 150, HorizontalAlignment.Right)
            If InventorySettings.AltUnit Then
                MastList.Columns.Add("Item Alt Qty.", 150, HorizontalAlignment.Right)
            End If
            If InventorySettings.SubUnit Then
                MastList.Columns.Add("Item Sub Qty.", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Item Amt.", 150, HorizontalAlignment.Right)
            End If
        Else
            MastList.Columns.Add("Item Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Item Amt.", 150, HorizontalAlignment.Right)
            End If
        End If


        ' The parameter-side columns repeat the item-side layout, so the row has two blocks of
        ' equal width after the item and location names. The widest case is "All" with amounts: 2
        ' + 4 + 4 = 10 columns.
        If ReportFilters.Item(7) = "All" Then
            MastList.Columns.Add("Parameter Main Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Parameter Alt Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Parameter Sub Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Parameter Amount", 150, HorizontalAlignment.Right)
            End If
        ElseIf ReportFilters.Item(7) = "Both" Then
            MastList.Columns.Add("Parameter Main Qty.", 150, HorizontalAlignment.Right)
            If InventorySettings.AltUnit Then
                MastList.Columns.Add("Parameter Alt Qty.", 150, HorizontalAlignment.Right)
            End If
            If InventorySettings.SubUnit Then
                MastList.Columns.Add("Parameter Sub Qty.", 150, HorizontalAlignment.Right)
            End If
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Parameter Amount", 150, HorizontalAlignment.Right)
            End If
        Else
            MastList.Columns.Add("Parameter Qty.", 150, HorizontalAlignment.Right)
            If ReportFilters.Item(9) = "Y" Then
                MastList.Columns.Add("Parameter Amount", 150, HorizontalAlignment.Right)
            End If
        End If

        ' Under the clsbook date type the as-on date is rendered through cInd. Otherwise it is
        ' parsed with CDate and shown as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = clsbook Then
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(7) & ", Report Date As On : " & cInd(ReportFilters.Item(6))
        Else
            Lbl_Header2.Text = "Unit : " & ReportFilters.Item(7) & ", Report Date As On : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
        End If

        ' Exactly one of these scope checks matches a valid filter 0 value. An unmatched value
        ' leaves whatever text Lbl_Header4 already has.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Items"
        End If
        If ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(1)
        End If
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Item Name : " & ReportFilters.Item(2)
        End If
        If ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Category Name : " & ReportFilters.Item(2)
        End If
        If ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Item"
        End If

        ' The location scope label follows the same pattern using filter slots 3 to 5. The ALL
        ' scope adds no restriction to the query below.
        If ReportFilters.Item(3) = "ALL" Then
            Lbl_Header5.Text = "All MCs"
        End If
        If ReportFilters.Item(3) = "GROUP" Then
            Lbl_Header5.Text = "MC Group Name : " & ReportFilters.Item(4)
        End If
        If ReportFilters.Item(3) = "ONE" Then
            Lbl_Header5.Text = "MC Name : " & ReportFilters.Item(5)
        End If
        If ReportFilters.Item(3) = "SELECTED" Then
            Lbl_Header5.Text = "Selected MC"
        End If


        ' mrow holds one ListView row as strings. Index 0 is the item name, index 1 the location
        ' name, and the remaining indexes hold the quantity and amount cells in column order.
        Dim mrow(40) As String

        ' bvchtype3 applies to the item-side tran2 sums and the parameter-side sums. Voucher
        ' type 39 is counted there only when job-work transfer quantity is enabled.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty Then
            bvchtype3 = " and vchtype not in (12,13,26,27,30,31,32,2,9,36)"
        End If
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = False Then
            bvchtype3 = " and vchtype not in (12,13,26,27,30,31,32,39,2,9,36)"
        End If

        Dim bfld01 As Boolean, bfld02 As Boolean, bfld03 As Boolean, bfld04 As Boolean, bfld05 As Boolean
        Dim jquery01, tstr1, tstr2 As String
        tstr1 = ""
        tstr2 = ""
        ' tstr1 adds the first SrNo parameter columns to the select and group-by of the per-row
        ' query. tstr2 makes each correlated sum match those same parameter values. For example,
        ' SrNo 2 groups by para1 and para2 and sums only ip1 rows with equal para1 and para2. Any
        ' SrNo outside 1 to 5 leaves both strings empty and all bfld flags False, so each pair
        ' yields one unsplit parameter row.
        If udtParameterReportConfig.SrNo = 1 Then
            bfld01 = True
            tstr1 = ",para1 "
            tstr2 = " and ip1.para1=ItemParameterDetails.para1 "
        ElseIf udtParameterReportConfig.SrNo = 2 Then
            bfld01 = True
            bfld02 = True
            tstr1 = ",para1,para2 "
            tstr2 = " and ip1.para1=ItemParameterDetails.para1 and ip1.para2=ItemParameterDetails.para2 "
        ElseIf udtParameterReportConfig.SrNo = 3 Then
            bfld01 = True
            bfld02 = True
            bfld03 = True
            tstr1 = ",para1,para2,para3  "
            tstr2 = " and ip1.para1=ItemParameterDetails.para1 and ip1.para2=ItemParameterDetails.para2 and ip1.para3=ItemParameterDetails.para3     "
        ElseIf udtParameterReportConfig.SrNo = 4 Then
            bfld01 = True
            bfld02 = True
            bfld03 = True
            bfld04 = True
            tstr1 = ",para1,para2,para3,para4  "
            tstr2 = " and ip1.para1=ItemParameterDetails.para1 and ip1.para2=ItemParameterDetails.para2 and ip1.para3=ItemParameterDetails.para3 and ip1.para4=ItemParameterDetails.para4   "
        ElseIf udtParameterReportConfig.SrNo = 5 Then
            bfld01 = True
            bfld02 = True
            bfld03 = True
            bfld04 = True
            bfld05 = True
            tstr1 = ",para1,para2,para3,para4,para5 "
            tstr2 = " and ip1.para1=ItemParameterDetails.para1 and ip1.para2=ItemParameterDetails.para2 and ip1.para3=ItemParameterDetails.para3 and ip1.para4=ItemParameterDetails.para4 and ip1.para5=ItemParameterDetails.para5 "
        End If

        ' The inner query produces one row per item and location pair that has
        ' ItemParameterDetails rows up to the as-on date. Item and location names are looked up
        ' from master1, and the opening quantities for the three units are summed from
        ' masteropnitem. The outer select exists so the result can be ordered by the looked-up
        ' names.
        Dim tQuery As String = " select * from ( select itemcode,(select m1.name from master1 as m1 where m1.code=ItemParameterDetails.itemcode) as IName"
        tQuery = tQuery & ",mastercode1,(select m1.name from master1 as m1 where m1.code=ItemParameterDetails.mastercode1) as MCName"
        tQuery = tQuery & ",(select isnull(sum(v1),0) from masteropnitem where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1"
        tQuery = tQuery & " ) as opnmQty"
        tQuery = tQuery & ",(select isnull(sum(v2),0) from masteropnitem where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1"
        tQuery = tQuery & " ) as opnaQty"
        tQuery = tQuery & ",(select isnull(sum(v3),0) from masteropnitem where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1"
        tQuery = tQuery & " ) as opnsQty"
        ' Each unit's transaction total is split into two sums, and both exclude rectype 16. The
        ' first uses the vchtype exclusion list in bvchtype3, which contains 2 and 9. The second
        ' takes only vchtype 2 and 9 rows whose adjrectype is not 25 or 8. Because of this the two
        ' sums never count the same tran2 row, and adding them gives the full counted movement.
        tQuery = tQuery & ",(select isnull(sum(v145),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " " & bvchtype3 & " and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as MTranQty"
        tQuery = tQuery & ",(select isnull(sum(v145),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as MTranQty1"

        tQuery = tQuery & ",(select isnull(sum(v146),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " " & bvchtype3 & " and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as ATranQty"
        tQuery = tQuery & ",(select isnull(sum(v146),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as ATranQty1"

        tQuery = tQuery & ",(select isnull(sum(v147),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " " & bvchtype3 & " and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as STranQty"
        tQuery = tQuery & ",(select isnull(sum(v147),0) from tran2 where mastercode1=ItemParameterDetails.itemcode "
        tQuery = tQuery & " and mastercode2 = ItemParameterDetails.mastercode1 "
        tQuery = tQuery & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16  "
        tQuery = tQuery & " and dated<=" & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        tQuery = tQuery & ") as STranQty1"


        ' Only the as-on date and the filters below restrict the driving rows. An item with ledger
        ' movement but no ItemParameterDetails rows therefore never appears in this report.
        tQuery = tQuery & " from ItemParameterDetails where "
        tQuery = tQuery & "  vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
        If ReportFilters.Item(0) = "GROUP" Then
            ' For a group scope the codes produced by BehindBracket, followed by -1, form the IN
            ' list of parent groups.
            tQuery = tQuery & " and  itemcode in (select code from master1 where parentgrp in (" & BehindBracket(ReportFilters.Item(1)) & "-1))"
        End If
        If ReportFilters.Item(0) = "ONE" Then
            tQuery = tQuery & " and itemcode = " & ms.MasterName2Code(ReportFilters.Item(2), 6, 0) & ""
        End If

        If ReportFilters.Item(0) = "SELECTED" Then
            ' TempSelectedItem is spliced verbatim into the IN clause. It must already hold a
            ' comma-separated list of item codes when this runs.
            tQuery = tQuery & " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
        End If
        If ReportFilters.Item(0) = "CATEGORY" Then
            tQuery = tQuery & " and itemcode in(select mastercode from mastercategory where catecode in (" & ms.MasterName2Code(ReportFilters.Item(2), 121, 0) & "))"
        End If

        If ReportFilters.Item(3) = "GROUP" Then
            ' For a location group, mastercode1 is restricted to master1 rows with mastertype 11
            ' under the listed parent groups. A single location is matched by the code that
            ' MasterName2Code returns for its name.
            tQuery = tQuery & " and mastercode1 in (select code from master1 where mastertype=11 and parentgrp in (" & BehindBracketMC(ReportFilters.Item(4)) & "-1))"
        End If
        If ReportFilters.Item(3) = "ONE" Then
            tQuery = tQuery & " and mastercode1 = " & ms.MasterName2Code(ReportFilters.Item(5), 11, 0) & ""
        End If

        If ReportFilters.Item(3) = "SELECTED" Then
            ' As with selected items, TempSelectedMC must already hold a comma-separated list of
            ' location codes.
            tQuery = tQuery & " and mastercode1 in (" & AppGlobals.TempSelectedMC & ")"
        End If
        ' Grouping by itemcode and mastercode1 collapses every detail row of a pair into one row.
        ' The subselects are correlated on those same two columns, so they stay valid under this
        ' grouping.
        tQuery = tQuery & " group by itemcode,mastercode1) as v  order by IName,MCName"

        'Make Recordset
        Dim lRs As New ADODB.Recordset

        lRs = AppGlobals.RunSqlQueryReturn(tQuery, 1)

        ' regcnt is used before it is incremented. With 4 records the bar reads 25, 50, 75 and
        ' then 100 on the last row.
        regcnt = 1
        Dim bopnqty, bopnqty1, bopnqty2 As String
        bopnqty = ""
        bopnqty1 = ""
        bopnqty2 = ""
        If lRs.RecordCount > 0 Then
            While Not lRs.EOF
                ' reportAbort is only ever set to True in this method, so it must be False on
                ' entry, or the loop stops before the first row.
                If AppGlobals.reportAbort = True Then Exit While
                PrgressBar.Value = (regcnt / lRs.RecordCount) * 100

                regcnt = regcnt + 1


                ' These totals are declared inside the loop and reset to zero for every item and
                ' location pair, so nothing carries over from the previous row.
                Dim gtotV1 As Double = 0, gtotV2 As Double = 0, gtotV3 As Double = 0
                Dim bopnamt As Double = 0
                Dim gtotV11 As Double = 0, gtotV12 As Double = 0, gtotV13 As Double = 0
                Dim gtotV21 As Double = 0

                ' Item-side stock is opening plus both transaction sums. For example, an opening
                ' of 10, MTranQty of 5 and MTranQty1 of -2 give gtotV1 = 13. The alternate and sub
                ' units follow the same formula with their own columns.
                gtotV1 = CDbl(lRs.Fields("opnmQty").Value) + CDbl(lRs.Fields("MTranQty").Value) + CDbl(lRs.Fields("MTranQty1").Value)
                gtotV2 = CDbl(lRs.Fields("opnaQty").Value) + CDbl(lRs.Fields("ATranQty").Value) + CDbl(lRs.Fields("ATranQty1").Value)
                gtotV3 = CDbl(lRs.Fields("opnsQty").Value) + CDbl(lRs.Fields("STranQty").Value) + CDbl(lRs.Fields("STranQty1").Value)

                If ReportFilters.Item(9) = "Y" Then
                    ' The item-side value is taken only when amounts are requested. Otherwise
                    ' bopnamt stays 0, and the gtotV21 sum below also stays 0, so values never
                    ' cause a mismatch.
                    bopnamt = ms.ItemCostingValue(lRs.Fields("itemcode").Value, lRs.Fields("mastercode1").Value, ReportFilters.Item(6))
                End If


                'parameter current till date
                'ItemParameterDetails
                jquery01 = ""
                ' One row comes back per parameter combination for this item and location. Adding
                ' the rows gives the parameter-side totals, and each row is costed separately. The
                ' voucher list is taken from bvchtype3, as on the item side.
                jquery01 = " select itemcode,mastercode1" & tstr1 & ""
                ' Unlike the item side, the parameter side has no opening term. Its quantities
                ' come only from ItemParameterDetails mainqty, altqty and subqty, split by the
                ' same vchtype rules as the tran2 sums.
                jquery01 = jquery01 & ",(select isnull(sum(ip1.mainqty),0) from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " " & bvchtype3 & "  and rectype<>16  "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
                jquery01 = jquery01 & " ) as MTranQty"
                jquery01 = jquery01 & ",(select isnull(sum(ip1.mainqty),0) from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16  "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & ""
                jquery01 = jquery01 & " ) as MTranQty1"

                jquery01 = jquery01 & ",(select isnull(sum(ip1.altqty),0)  from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " " & bvchtype3 & "  and rectype<>16  "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                jquery01 = jquery01 & ") as ATranQty"
                jquery01 = jquery01 & ",(select isnull(sum(ip1.altqty),0)  from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16 "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                jquery01 = jquery01 & ") as ATranQty1"

                jquery01 = jquery01 & ",(select isnull(sum(ip1.subqty),0)  from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " " & bvchtype3 & "  and rectype<>16  "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                jquery01 = jquery01 & ") as STranQty"
                jquery01 = jquery01 & ",(select isnull(sum(ip1.subqty),0)  from ItemParameterDetails as ip1 where ip1.itemcode=ItemParameterDetails.itemcode  and ip1.mastercode1 = ItemParameterDetails.mastercode1 " & tstr2 & " and vchtype in (2,9) and adjrectype not in (25,8) and rectype<>16 "
                jquery01 = jquery01 & " and vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                jquery01 = jquery01 & ") as STranQty1"


                jquery01 = jquery01 & " from ItemParameterDetails where "
                jquery01 = jquery01 & "  vchdate<= " & SqlDate(CDate(ReportFilters.Item(6)), 0, False) & " "
                ' The per-row query is limited to the current pair and grouped by the active
                ' parameter columns. The result therefore has one row per distinct parameter
                ' combination held by that pair.
                jquery01 = jquery01 & " and itemcode=" & lRs.Fields("itemcode").Value & " and mastercode1=" & lRs.Fields("mastercode1").Value & "  group by itemcode,mastercode1" & tstr1 & ""

                Dim lRs1 As New ADODB.Recordset

                lRs1 = AppGlobals.RunSqlQueryReturn(jquery01, 1)

                If lRs1.RecordCount > 0 Then
                    While Not lRs1.EOF
                        ' Summing over all combinations gives the pair's parameter-side totals.
                        ' For example, two combinations with main quantities 8 and 4 give gtotV11
                        ' = 12, which is then compared with gtotV1.
                        gtotV11 = gtotV11 + CDbl(lRs1.Fields("MTranQty").Value) + CDbl(lRs1.Fields("MTranQty1").Value)
                        gtotV12 = gtotV12 + CDbl(lRs1.Fields("ATranQty").Value) + CDbl(lRs1.Fields("ATranQty1").Value)
                        gtotV13 = gtotV13 + CDbl(lRs1.Fields("STranQty").Value) + CDbl(lRs1.Fields("STranQty1").Value)


                        Dim btPara1 As String = ""
                        Dim btPara2 As String = ""
                        Dim btPara3 As String = ""
                        Dim btPara4 As String = ""
                        Dim btPara5 As String = ""

                        ' Parameter values are read only for the columns present in the select.
                        ' Inactive ones stay empty strings when they are passed to the costing
                        ' call.
                        If bfld01 Then btPara1 = lRs1.Fields("Para1").Value
                        If bfld02 Then btPara2 = lRs1.Fields("Para2").Value
                        If bfld03 Then btPara3 = lRs1.Fields("Para3").Value
                        If bfld04 Then btPara4 = lRs1.Fields("Para4").Value
                        If bfld05 Then btPara5 = lRs1.Fields("Para5").Value

                        'parameter cost
                        If ReportFilters.Item(9) = "Y" Then
                            ' Each combination is costed separately through ItemParamCostingValue
                            ' with its own parameter values, and the results are added into
                            ' gtotV21. This sum is compared against the single item-level cost in
                            ' bopnamt.
                            gtotV21 += ms.ItemParamCostingValue(lRs1.Fields("itemcode").Value, lRs1.Fields("MasterCode1").Value, ReportFilters.Item(6), 0, btPara1, btPara2, btPara3, btPara4, btPara5, 0, "", "", "", "", "", "", "", "", "", "")
                        End If

                        lRs1.MoveNext()
                    End While
                End If
                ' lRs1 is closed once per outer row, before the next pair runs a new query.
                lRs1.Close()


                ' Clearing indexes 0 to 15 covers the widest layout, which has 10 cells, so no
                ' values from a previously listed row leak into this one.
                For cnt As Integer = 0 To 15
                    mrow(cnt) = ""
                Next
                Dim IsAmount As Boolean = False
                Dim IsValueMisMatch As Boolean = False

                ' With filter 8 set to "Y", every pair can be listed. Otherwise a pair qualifies
                ' only when both the item-side and parameter-side main quantities are nonzero.
                If ReportFilters.Item(8) = "Y" Then
                    IsAmount = True
                Else
                    If gtotV1 <> 0 And gtotV11 <> 0 Then
                        IsAmount = True
                    End If
                End If
                ' Both sides are compared as two-decimal strings, so tiny rounding differences are
                ' ignored. For example, 10.004 and 10.001 both format as 10.00 and count as a
                ' match. A mismatch in either main quantity or value is enough to flag the row.
                If FormatNumber(gtotV1, 2) <> FormatNumber(gtotV11, 2) Or _
                        FormatNumber(bopnamt, 2) <> FormatNumber(gtotV21, 2) Then
                    IsValueMisMatch = True
                End If

                ' Only mismatched pairs that pass the IsAmount test become rows. The others add
                ' nothing to the list or to the footer totals.
                If IsAmount And IsValueMisMatch Then
                    Dim k As Integer = 0
                    mrow(k) = lRs.Fields("IName").Value
                    k = k + 1

                    mrow(k) = lRs.Fields("MCName").Value
                    k = k + 1

                    ' k walks the columns in the same order they were added to MastList, so each
                    ' cell and its footer total share an index. "Main", "Alternate" and "Sub" each
                    ' fill the single quantity column that the header's Else branch created.
                    If ReportFilters.Item(7) = "All" Then
                        mrow(k) = FormatNumber(gtotV1, 2)
                        ' Footer totals are kept as formatted strings. A blank slot is first set
                        ' to 0, then parsed back with CDbl, the new value added, and the result
                        ' reformatted. For example, blank plus 12.5 gives "12.50", and adding 3
                        ' gives "15.50".
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV1, 2)
                        k = k + 1
                        mrow(k) = FormatNumber(gtotV2, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV2, 2)
                        k = k + 1
                        mrow(k) = FormatNumber(gtotV3, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV3, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(bopnamt, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + bopnamt, 2)
                            k = k + 1
                        End If

                    ElseIf ReportFilters.Item(7) = "Both" Then
                        mrow(k) = FormatNumber(gtotV1, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV1, 2)
                        k = k + 1
                        If InventorySettings.AltUnit Then
                            mrow(k) = FormatNumber(gtotV2, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV2, 2)
                            k = k + 1
                        End If
                        If InventorySettings.SubUnit Then
                            mrow(k) = FormatNumber(gtotV3, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV3, 2)
                            k = k + 1
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(bopnamt, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + bopnamt, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Main" Then
                        mrow(k) = FormatNumber(gtotV1, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV1, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(bopnamt, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + bopnamt, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Alternate" Then
                        mrow(k) = FormatNumber(gtotV2, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV2, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(bopnamt, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + bopnamt, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Sub" Then
                        mrow(k) = FormatNumber(gtotV3, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV3, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(bopnamt, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + bopnamt, 2)
                            k = k + 1
                        End If
                    End If

                    ' The parameter-side block uses the same mode branches and continues from the
                    ' k left by the item block. Its cells therefore line up under the parameter
                    ' columns added after the item columns.
                    If ReportFilters.Item(7) = "All" Then
                        mrow(k) = FormatNumber(gtotV11, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV11, 2)
                        k = k + 1
                        mrow(k) = FormatNumber(gtotV12, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV12, 2)
                        k = k + 1
                        mrow(k) = FormatNumber(gtotV13, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV13, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(gtotV21, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV21, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Both" Then
                        mrow(k) = FormatNumber(gtotV11, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV11, 2)
                        k = k + 1
                        If InventorySettings.AltUnit Then
                            mrow(k) = FormatNumber(gtotV12, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV12, 2)
                            k = k + 1
                        End If
                        If InventorySettings.SubUnit Then
                            mrow(k) = FormatNumber(gtotV13, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV13, 2)
                            k = k + 1
                        End If
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(gtotV21, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV21, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Main" Then
                        mrow(k) = FormatNumber(gtotV11, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV11, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(gtotV21, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV21, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Alternate" Then
                        mrow(k) = FormatNumber(gtotV12, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV12, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(gtotV21, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV21, 2)
                            k = k + 1
                        End If
                    ElseIf ReportFilters.Item(7) = "Sub" Then
                        mrow(k) = FormatNumber(gtotV13, 2)
                        If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                        Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV13, 2)
                        k = k + 1
                        If ReportFilters.Item(9) = "Y" Then
                            mrow(k) = FormatNumber(gtotV21, 2)
                            If Len(Trim(Throw_Total_Footer(k))) = 0 Then Throw_Total_Footer(k) = 0
                            Throw_Total_Footer(k) = FormatNumber(CDbl(Throw_Total_Footer(k)) + gtotV21, 2)
                            k = k + 1
                        End If
                    End If

                    ' mrow has 41 entries, so the item carries more subitems than there are
                    ' columns. Only the first cells, up to the column count, are shown.
                    Dim Lvw As ListViewItem = New ListViewItem(mrow)

                    ' Tag is built as a semicolon-separated descriptor. It starts with a
                    ' ClDetailed marker, followed by ONE entries naming this row's item and
                    ' location, an All entry, and the books-from value with the report date. A
                    ' fixed tail of mode and flag fields ends it.
                    Lvw.Tag = "ClDetailed;"
                    Lvw.Tag = Lvw.Tag & "ONE;" & ";" & lRs.Fields("IName").Value & ";"
                    Lvw.Tag = Lvw.Tag & "ONE;" & ";" & lRs.Fields("MCName").Value & ";"
                    Lvw.Tag = Lvw.Tag & "All;" & ";" & ";"
                    Lvw.Tag = Lvw.Tag & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(6) & ";"
                    Lvw.Tag = Lvw.Tag & "Name;Main;Y;N;N;N;;N;;N;;N;;N;;All;"
                    MastList.Items.Add(Lvw)
                End If

                ' MoveNext runs only after the inner recordset has been closed, so the next pair
                ' starts with fresh totals and a new parameter query.
                lRs.MoveNext()
            End While
        End If

        ' These final steps run whether the loop finished, was aborted or found no records. They
        ' leave reportAbort True and hide the progress bar, and DoEvents lets the UI repaint
        ' before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
