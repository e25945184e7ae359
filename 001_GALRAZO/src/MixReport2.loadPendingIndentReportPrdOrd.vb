' Builds the item-wise pending production order report in a ListView. It picks the columns from
' the unit mode and the optional parameter settings, builds one SQL statement from the report
' filters, runs it through ADODB, and turns each result row into a list item while adding running
' column totals to the footer array. The columns chosen before the query and the cells filled for
' each row follow the same branches in the same order, so a column added in one place must be
' added in the other. Shared state lives in AppGlobals (the abort flag and the selected item and
' MC lists) and in the ByRef arguments.
Imports ADODB
Imports System.Data.OleDb
Partial Public Class MixReport2
    ''' <summary>
    ''' Entry point for this report. ReportFilters is read by index: 0–2 are the MC scope, MC group
    ''' name and MC name; 3–5 are the item scope, item group name and item or category name; 6 and 7
    ''' are the from and to dates; 8 is the item-name column; 9 is the unit mode; 10 is passed
    ''' through to the row tag; 11 is "Y" for parameter columns. ReportReload is ByRef because the
    ''' first load sets it to True, and that changes how later calls behave.
    ''' </summary>
    Sub loadPendingIndentReportPrdOrd(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' When the refresh box is checked and a load has already happened (ReportReload True), the
        ' method does not rebuild the report. It only raises the abort flag and hides the progress
        ' bar, so a loop still running in another call stops at its next row check.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint, and lets other queued UI events run,
            ' before the method falls through to its common exit code.
            Application.DoEvents()
        Else
            ' Set before any work, so the next call made while the refresh box is checked takes
            ' the abort-only branch above.
            ReportReload = True
            LableHading.Text = "Pending Production Order Report - Item Wise"
            ' Both items and columns are cleared because the column set depends on this run's unit
            ' mode and parameter settings. Columns left over from an earlier run would not line up
            ' with the cells built below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Resets the header and footer labels and the footer total array. The per-column
            ' totals added in the row loop treat a blank slot as zero, so they start from whatever
            ' this call leaves behind.
            Call ClearReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim bln_ItemGroupMaster As MasterConfig.udtMasterItemGrp
            ' -1 is the fallback group code. It is kept whenever no item group applies, and it is
            ' what LoadConfigParameter receives in that case.
            Dim lng_ItemGroupMaster_Code As Long = -1
            ' For a single item, the item name is converted to its code and then to its parent
            ' group code. For an item group, the group name is converted directly. Any other item
            ' scope keeps -1.
            If ReportFilters(3) = "ONE" Then
                lng_ItemGroupMaster_Code = master_one.MasterCode2ParGrpCode(master_one.MasterName2Code(ReportFilters(5), 6, 0))
            ElseIf ReportFilters(3) = "GROUP" Then
                lng_ItemGroupMaster_Code = master_one.MasterName2Code(ReportFilters(4), 5, 0)
            End If
            bln_ItemGroupMaster = gLoadingConfig.LoadItemGrpMaster(lng_ItemGroupMaster_Code)
            ' A group whose parameter configuration type is NOTAPPLICABLE is treated as having no
            ' group, so the default parameter settings for -1 are loaded instead.
            If bln_ItemGroupMaster.ParameterConfigType = MasterConfig.ENUM_ITEMCONFIG.NOTAPPLICABLE Then
                lng_ItemGroupMaster_Code = -1
            End If
            ' This test is on filter 0 (the MC scope), not filter 3. When it is "ALL", "SELECTED"
            ' or "CATEGORY", the group code found above is thrown away and -1 is used. So the
            ' group only matters when filter 0 is some other value, such as "GROUP" or "ONE".
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                lng_ItemGroupMaster_Code = -1
            End If
            Dim gblnParameterBasedPassageNoConfi As ConfigurationInfo.udtInvParameterSetting
            ' SrNo in the returned settings gives how many parameter columns (1 to 5) are shown
            ' when filter 11 is "Y", and ParaCaption1–5 give their header text. Any other SrNo
            ' adds no parameter columns.
            gblnParameterBasedPassageNoConfi = gParaConfig.LoadConfigParameter(lng_ItemGroupMaster_Code)
            ' Item and MC are always the first two columns, at positions 0 and 1. The row loop
            ' fills them first for the same reason.
            MastList.Columns.Add("Item Detail", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("MC Detail", 100, HorizontalAlignment.Left)
            ' This holds the extra column list for both the outer SELECT and the outer GROUP BY.
            ' It stays empty unless parameter columns are shown, and in that case rows that differ
            ' only by parameter values are added together into one line.
            Dim str_ParaMaterGroupByFiled_added As String = ""
            ' Example: with filter 11 = "Y" and SrNo = 3, columns P1–P3 are added at positions 2–4
            ' and the string becomes ",Para1,Para2,Para3". The unit columns then start at position
            ' 5.
            If ReportFilters(11) = "Y" Then
                If gblnParameterBasedPassageNoConfi.SrNo = 1 Then
                    MastList.Columns.Add("P1(" & gblnParameterBasedPassageNoConfi.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    str_ParaMaterGroupByFiled_added = ",Para1"
                ElseIf gblnParameterBasedPassageNoConfi.SrNo = 2 Then
                    MastList.Columns.Add("P1(" & gblnParameterBasedPassageNoConfi.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & gblnParameterBasedPassageNoConfi.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    str_ParaMaterGroupByFiled_added = ",Para1,Para2"
                ElseIf gblnParameterBasedPassageNoConfi.SrNo = 3 Then
                    MastList.Columns.Add("P1(" & gblnParameterBasedPassageNoConfi.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & gblnParameterBasedPassageNoConfi.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & gblnParameterBasedPassageNoConfi.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    str_ParaMaterGroupByFiled_added = ",Para1,Para2,Para3"
                ElseIf gblnParameterBasedPassageNoConfi.SrNo = 4 Then
                    MastList.Columns.Add("P1(" & gblnParameterBasedPassageNoConfi.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & gblnParameterBasedPassageNoConfi.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & gblnParameterBasedPassageNoConfi.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & gblnParameterBasedPassageNoConfi.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    str_ParaMaterGroupByFiled_added = ",Para1,Para2,Para3,Para4"
                ElseIf gblnParameterBasedPassageNoConfi.SrNo = 5 Then
                    MastList.Columns.Add("P1(" & gblnParameterBasedPassageNoConfi.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P2(" & gblnParameterBasedPassageNoConfi.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P3(" & gblnParameterBasedPassageNoConfi.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P4(" & gblnParameterBasedPassageNoConfi.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("P5(" & gblnParameterBasedPassageNoConfi.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    str_ParaMaterGroupByFiled_added = ",Para1,Para2,Para3,Para4,Para5"
                End If
            End If
            ' "All" always adds main, alternate and sub unit groups (four columns each). "Both"
            ' always adds the main group and adds the alternate or sub group only if the company
            ' enables it. Any other value gets one generic group of four. The row loop fills that
            ' generic group only for "Main", "Alternate" and "Sub".
            If ReportFilters(9) = "All" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(9) = "Both" Then
                MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty (MU)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty (MU)", 100, HorizontalAlignment.Right)
                ' These company flags are tested again in the row loop, in the same order. That
                ' keeps cell positions matching the columns when only one of the two extra units
                ' is enabled.
                If Company.AltUnit = True Then
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Indent Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (AU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (AU)", 100, HorizontalAlignment.Right)
                End If
                If Company.SubUnit = True Then
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Indent Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adjust Qty (SU)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Pending Qty (SU)", 100, HorizontalAlignment.Right)
                End If
            Else
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Indent Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Adjust Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)
            End If
            ' The header shows the unit mode exactly as passed in, for example "Unit : Both".
            Lbl_Header2.Text = "Unit : " & ReportFilters(9) & ""
            ' The item-scope header has no text for "SELECTED". In that case Lbl_Header4 keeps
            ' whatever ClearReportHeaderFooter left.
            If ReportFilters(3) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(3) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(4)
            ElseIf ReportFilters(3) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(5)
            ElseIf ReportFilters(3) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(5)
            End If
            ' Any MC scope other than "ALL" or "GROUP" (including "SELECTED") falls into the "MC
            ' Name" header with filter 2.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header5.Text = "All MCs"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header5.Text = "MC Group Name : " & ReportFilters(1)
            Else
                Lbl_Header5.Text = "MC Name : " & ReportFilters(2)
            End If
            ' One reusable buffer for each row's cells. It has slots 0 to 40, and the position
            ' counter in the loop moves through it as columns are filled. It must have at least as
            ' many slots as the widest column layout above.
            Dim tmpstr(40) As String
            ' Details view is what shows the columns and sub-items. Full-row select and grid lines
            ' only change how rows look and are selected.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim str_PendingIndentReportPrdOrd As String = ""
            ' The outer query adds up the inner per-reference rows into one line per item, MC and
            ' unit names, plus parameter codes when they are shown. The "1"-suffixed names are the
            ' ones the row loop reads.
            str_PendingIndentReportPrdOrd &= " select itemcode,ItemName,MCName,MUnitName,AUnitName,SUnitName"
            str_PendingIndentReportPrdOrd &= ",sum(MActQty) as MActQty1,sum(AActQty) as AActQty1,sum(SActQty) as SActQty1"
            str_PendingIndentReportPrdOrd &= ",sum(MAdjQty) as MAdjQty1,sum(AAdjQty) as AAdjQty1,sum(SAdjQty) as SAdjQty1 "
            str_PendingIndentReportPrdOrd &= ",sum(MPenQty) as MPenQty1,sum(APenQty) as APenQty1,sum(SPenQty)  as SPenQty1 "
            ' When parameters are off this adds nothing, so Para1–Para5 are neither selected nor
            ' grouped and the row loop must not read them. The loop only reads them under the same
            ' filter 11 and SrNo test.
            str_PendingIndentReportPrdOrd &= "" & str_ParaMaterGroupByFiled_added & ""
            ' The inner query always carries all five parameter columns, so the outer query can
            ' pick any prefix of them without changing the derived table.
            str_PendingIndentReportPrdOrd &= " from (select RefCode,itemcode,partycode,para1,para2,para3,para4,para5"
            ' The item name is read from the master column named by filter 8. That name is
            ' bracket-quoted by QuotePendingIndentColumnName, so it is treated as a single column
            ' name.
            str_PendingIndentReportPrdOrd &= ",(select " & QuotePendingIndentColumnName(ReportFilters(8)) & " from master1 where code=VchItemRef.ItemCode) as ItemName"
            str_PendingIndentReportPrdOrd &= ",(select name from master1 where code=VchItemRef.partycode) as MCName"
            ' Columns v1, v4 and v8 of the item's master record hold the codes of its main,
            ' alternate and sub unit masters. Each code is turned into a unit name here, and an
            ' empty match gives NULL, which the row loop leaves blank.
            str_PendingIndentReportPrdOrd &= ",(select m.name from master1 as m where m.code in (select v1 from master1 where code=VchItemRef.ItemCode))  as MUnitName"
            str_PendingIndentReportPrdOrd &= ",(select m.name from master1 as m where m.code in (select v4 from master1 where code=VchItemRef.ItemCode))  as AUnitName"
            ' The quantity subqueries that follow are correlated on RefCode only. They add up
            ' every VchItemRef line sharing the reference of the outer line, whatever its voucher
            ' type, split by method.
            str_PendingIndentReportPrdOrd &= ",(select m.name from master1 as m where m.code in (select v8 from master1 where code=VchItemRef.ItemCode))  as SUnitName"
            'Actual Qty.
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.MainQty) from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=1)  as MActQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.AltQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=1)  as AActQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.SubQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=1)  as SActQty"
            'Adjust Qty.
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.MainQty) from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=2)  as MAdjQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.AltQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=2)  as AAdjQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.SubQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method=2)  as SAdjQty"
            'Pending Qty.
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.MainQty) from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method in (1,2))  as MPenQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.AltQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method in (1,2))  as APenQty"
            str_PendingIndentReportPrdOrd &= ",(select sum(vir.SubQty)  from VchItemRef as vir where vir.RefCode=VchItemRef.RefCode and vir.method in (1,2))  as SPenQty"
            ' Only method-1 lines with these fixed voucher and record type codes start an inner
            ' row. Their RefCode then decides which lines the subqueries above add up.
            str_PendingIndentReportPrdOrd &= " from VchItemRef where vchtype=31 and method=1 and rectype=" & 39 & " "
            ' Both date bounds are inclusive. CDate throws if filter 6 or 7 cannot be read as a
            ' date, and that happens before any query runs.
            str_PendingIndentReportPrdOrd &= "" & "  and dated>=" & CalendarColumn2(CDate(ReportFilters(6)), 0, False) & "" & "  and dated<=" & CalendarColumn2(CDate(ReportFilters(7)), 0, False) & ""
            If ReportFilters(3) = "ALL" Then
                str_PendingIndentReportPrdOrd &= "" & ""
            End If
            If ReportFilters(3) = "GROUP" Then
                ' The group helper's result goes directly in front of -1 inside the IN list. For
                ' example, a result of "12,15," gives "in (12,15,-1)", and an empty result gives
                ' "in (-1)", which matches nothing.
                str_PendingIndentReportPrdOrd &= " and  itemcode in (select code from master1 where parentgrp in (" & GetAllGroupCode(ReportFilters(4)) & "-1))"
            End If
            If ReportFilters(3) = "ONE" Then
                ' The item name is converted to its code at query time. The same conversion was
                ' already done above for the parameter group lookup.
                str_PendingIndentReportPrdOrd &= " and itemcode = " & master_one.MasterName2Code(ReportFilters(5), 6, 0) & ""
            End If
            If ReportFilters(3) = "SELECTED" Then
                ' TempSelectedItem is dropped into the IN list as it is, so it must already hold a
                ' comma-separated list of item codes before this method runs.
                str_PendingIndentReportPrdOrd &= " and itemcode in ( " & AppGlobals.TempSelectedItem & ") "
            End If
            If ReportFilters(3) = "CATEGORY" Then
                ' A category scope keeps the items that mastercategory links to the named
                ' category's code.
                str_PendingIndentReportPrdOrd &= " and itemcode in(select mastercode from mastercategory where catecode in (" & master_one.MasterName2Code(ReportFilters(5), 121, 0) & "))"
            End If
            If ReportFilters(0) = "ALL" Then
                str_PendingIndentReportPrdOrd &= "" & ""
            End If
            If ReportFilters(0) = "GROUP" Then
                ' Like the item group filter, the MC group list ends with -1, and the mastertype
                ' check keeps the match limited to MC masters.
                str_PendingIndentReportPrdOrd &= " and partycode in (select code from master1 where mastertype=11 and parentgrp in (" & GetAllGroupMCCode(CStr(ReportFilters(1))) & "-1))"
            End If
            If ReportFilters(0) = "ONE" Then
                str_PendingIndentReportPrdOrd &= " and partycode = " & master_one.MasterName2Code(ReportFilters(2), 11, 0) & ""
            End If
            If ReportFilters(0) = "SELECTED" Then
                ' TempSelectedMC, like TempSelectedItem, must already hold a comma-separated list
                ' of MC codes.
                str_PendingIndentReportPrdOrd &= " and partycode in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' The inner GROUP BY collapses several method-1 lines for the same reference, item, MC
            ' and parameter values into one row. Otherwise the per-reference subquery totals would
            ' be counted once for each line.
            str_PendingIndentReportPrdOrd &= " group by RefCode,itemcode,partycode,para1,para2,para3,para4,para5 )  as v "
            ' The outer grouping must list every non-aggregated column of the outer SELECT,
            ' including the optional parameter columns, which is why the same string is appended
            ' in both places.
            str_PendingIndentReportPrdOrd &= " group by itemcode,ItemName,MCName,MUnitName,AUnitName,SUnitName " & str_ParaMaterGroupByFiled_added & " "
            str_PendingIndentReportPrdOrd &= " order by ItemName"
            Dim RsPendingIndentReportPrdOrd As New ADODB.Recordset
            RsPendingIndentReportPrdOrd = QueryExecutor.RunSqlQueryReturn(str_PendingIndentReportPrdOrd, 1)
            Dim int_rssrno As Integer
            int_rssrno = 1
            ' The abort flag is checked before each row. The method never sets it to False, so it
            ' must be False when the call starts or the loop stops at the first row.
            Do While RsPendingIndentReportPrdOrd.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' Progress is the current row number over the total row count, times 100. Example:
                ' row 3 of 12 gives 25.
                PrgressBar.Value = (int_rssrno / RsPendingIndentReportPrdOrd.RecordCount) * 100
                int_rssrno += 1
                Dim MPenQty As Double
                ' Clearing the buffer stops values from the previous row showing in cells this row
                ' leaves unfilled, such as NULL names or quantities.
                For j As Integer = 0 To 39
                    tmpstr(j) = ""
                Next
                MPenQty = 0
                If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value) = False Then
                    MPenQty = RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value
                End If
                ' Rows whose main-unit pending quantity is zero or NULL are skipped. This test
                ' uses the main unit even when the report shows only alternate or sub units.
                If MPenQty <> 0 Then
                    ' tmppo is the position of the next cell. It moves forward even when a value
                    ' is NULL, so later cells stay under their own columns.
                    Dim tmppo As Integer = 0
                    Dim tmppara1 As String = ""
                    Dim tmppara2 As String = ""
                    Dim tmppara3 As String = ""
                    Dim tmppara4 As String = ""
                    Dim tmppara5 As String = ""
                    If IsDBNull(RsPendingIndentReportPrdOrd.Fields("ItemName").Value) = False Then
                        tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("ItemName").Value
                    End If
                    tmppo += 1
                    If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MCName").Value) = False Then
                        tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("MCName").Value
                    End If
                    tmppo += 1

                    ' The parameter cells show names from MasterParameterCode2Name. The raw codes
                    ' are also kept in tmppara1–5 for the row tag, and fields past SrNo stay
                    ' empty.
                    If ReportFilters(11) = "Y" Then
                        If gblnParameterBasedPassageNoConfi.SrNo = 1 Then 'Para1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para1").Value)
                            End If
                            tmppo += 1

                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmppara1 = RsPendingIndentReportPrdOrd.Fields("para1").Value
                            End If
                        ElseIf gblnParameterBasedPassageNoConfi.SrNo = 2 Then 'Para1+2 
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para1").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para2").Value)
                            End If
                            tmppo += 1

                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmppara1 = RsPendingIndentReportPrdOrd.Fields("para1").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmppara2 = RsPendingIndentReportPrdOrd.Fields("para2").Value
                            End If
                        ElseIf gblnParameterBasedPassageNoConfi.SrNo = 3 Then 'Para1+2+3
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para1").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para2").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para3").Value)
                            End If
                            tmppo += 1

                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmppara1 = RsPendingIndentReportPrdOrd.Fields("para1").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmppara2 = RsPendingIndentReportPrdOrd.Fields("para2").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmppara3 = RsPendingIndentReportPrdOrd.Fields("para3").Value
                            End If
                        ElseIf gblnParameterBasedPassageNoConfi.SrNo = 4 Then 'Para1+2+3+4
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para1").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para2").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para3").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para4").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para4").Value)
                            End If
                            tmppo += 1

                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmppara1 = RsPendingIndentReportPrdOrd.Fields("para1").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmppara2 = RsPendingIndentReportPrdOrd.Fields("para2").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmppara3 = RsPendingIndentReportPrdOrd.Fields("para3").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para4").Value) = False Then
                                tmppara4 = RsPendingIndentReportPrdOrd.Fields("para4").Value
                            End If
                        ElseIf gblnParameterBasedPassageNoConfi.SrNo = 5 Then 'Para1+2+3+4+5
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para1").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para2").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para3").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para4").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para4").Value)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para5").Value) = False Then
                                tmpstr(tmppo) = master_one.MasterParameterCode2Name(RsPendingIndentReportPrdOrd.Fields("para5").Value)
                            End If
                            tmppo += 1

                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para1").Value) = False Then
                                tmppara1 = RsPendingIndentReportPrdOrd.Fields("para1").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para2").Value) = False Then
                                tmppara2 = RsPendingIndentReportPrdOrd.Fields("para2").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para3").Value) = False Then
                                tmppara3 = RsPendingIndentReportPrdOrd.Fields("para3").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para4").Value) = False Then
                                tmppara4 = RsPendingIndentReportPrdOrd.Fields("para4").Value
                            End If
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("para5").Value) = False Then
                                tmppara5 = RsPendingIndentReportPrdOrd.Fields("para5").Value
                            End If
                        End If
                    End If
                    ' Each quantity cell also adds its value into Throw_Total_Footer at the same
                    ' position, so the footer array is indexed by column exactly like the row
                    ' cells.
                    If ReportFilters(9) = "All" Then
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("MUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value, 2)
                            ' A blank total slot is first set to 0 so the CDbl conversion works.
                            ' Each running total is rounded to two decimals as it is stored, for
                            ' example "10.50" plus 4.25 is stored as "14.75".
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value) = False Then
                            ' The adjust value is negated both in the cell and in its running
                            ' total, so the footer adds up the shown figures, not the stored ones.
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("AUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("SUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value), 2)
                        End If
                        tmppo += 1
                    ElseIf ReportFilters(9) = "Both" Then
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("MUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value), 2)
                        End If
                        tmppo += 1
                        If Company.AltUnit = True Then
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("AUnitName").Value
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value), 2)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1), 2)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value), 2)
                            End If
                            tmppo += 1
                        End If
                        If Company.SubUnit = True Then
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("SUnitName").Value
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value), 2)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1), 2)
                            End If
                            tmppo += 1
                            If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value) = False Then
                                tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                                Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value), 2)
                            End If
                            tmppo += 1
                        End If
                    ElseIf ReportFilters(9) = "Main" Then
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("MUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("MPenQty1").Value), 2)
                        End If
                        tmppo += 1
                    ElseIf ReportFilters(9) = "Alternate" Then
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("AUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("AAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("APenQty1").Value), 2)
                        End If
                        tmppo += 1
                    ElseIf ReportFilters(9) = "Sub" Then
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SUnitName").Value) = False Then tmpstr(tmppo) = RsPendingIndentReportPrdOrd.Fields("SUnitName").Value
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SActQty1").Value), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SAdjQty1").Value * -1), 2)
                        End If
                        tmppo += 1
                        If IsDBNull(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value) = False Then
                            tmpstr(tmppo) = GetDecimalString(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(tmppo))) = 0 Then Throw_Total_Footer(tmppo) = 0
                            Throw_Total_Footer(tmppo) = GetDecimalString(CDbl(Throw_Total_Footer(tmppo)) + CDbl(RsPendingIndentReportPrdOrd.Fields("SPenQty1").Value), 2)
                        End If
                        tmppo += 1
                    End If
                    ' The ListViewItem takes the whole buffer. The first string is the item text
                    ' and the rest become sub-items, and those past the last column are not
                    ' displayed.
                    Dim lvi As New ListViewItem(tmpstr)
                    ' The tag is a ';'-separated record: a fixed prefix, MC name, item name, both
                    ' dates, unit mode, filters 10 and 11, then the five raw parameter codes and a
                    ' trailing ';'. Anything reading it depends on this field order.
                    lvi.Tag = "PendingIndentReportPrdOrdParadet" & _
                                ";" & RsPendingIndentReportPrdOrd.Fields("MCName").Value & _
                                ";" & master_one.MasterCode2Name(RsPendingIndentReportPrdOrd.Fields("itemcode").Value) & _
                                ";" & ReportFilters(6) & _
                                ";" & ReportFilters(7) & _
                                ";" & ReportFilters(9) & _
                                ";" & ReportFilters(10) & _
                                ";" & ReportFilters(11) & _
                                ";" & tmppara1 & _
                                ";" & tmppara2 & _
                                ";" & tmppara3 & _
                                ";" & tmppara4 & _
                                ";" & tmppara5 & ";"
                    MastList.Items.Add(lvi)
                End If
                RsPendingIndentReportPrdOrd.MoveNext()
            Loop
            ' The recordset is closed after normal completion or an abort exit, before the common
            ' exit code below runs.
            RsPendingIndentReportPrdOrd.Close()
        End If
        ' Reached by both branches. Raising the abort flag at the end means a stale run of this
        ' loop cannot continue, and the next load needs the flag cleared before it starts.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Wraps a column name in square brackets for use as a SQL identifier, trimming spaces and
    ''' doubling any ']'. Example: "Print Name" becomes "[Print Name]", and "a]b" becomes "[a]]b]".
    ''' </summary>
    Private Function QuotePendingIndentColumnName(ByVal columnName As Object) As String
        Return "[" & CStr(columnName).Trim().Replace("]", "]]") & "]"
    End Function
End Class
