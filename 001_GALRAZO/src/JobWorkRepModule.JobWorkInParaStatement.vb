' Builds the "Job Work In" statement in a ListView. It picks the item parameter columns to show,
' adds columns and header labels, then runs one SQL query for the job-work master entries in the
' date range. Each returned entry gets one row with received, cleared, wastage and pending
' quantity, and can also have optional price, amount and process columns. When ReportFilters item
' 11 is "Y", the entry's adjustment entries follow as red sub-rows. Column totals build up in
' Throw_Total_Footer by column index, so the order in which columns are added and the order in
' which row cells are filled must stay the same. AppGlobals.reportAbort is the flag that stops a
' running fill, and ReportReload marks a report that is already built.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class JobWorkRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Item 0 is the account scope, with its group name in item
    ''' 1 and its account or category name in item 2. Item 3 is the item scope, with its group in
    ''' item 4 and its item or category name in item 5. Items 6 and 7 are the from and to dates, and
    ''' item 9 is the unit caption. A "Y" in item 10 adds price and amount, in item 11 adds
    ''' adjustment rows, in item 12 keeps only pending rows, and in item 14 adds tracking. Item 15
    ''' is the process scope, with items 16 and 17.
    ''' </summary>
    Public Sub JobWorkInParaStatement(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how dates are shown. That type
        ' uses GetDateForDateTimePicker, and any other type uses Format with "dd-MM-yyyy".
        Const compFinicialYear As String = CompanyDateTypeAD
        Dim ReportRowCounter As Long
        ' SrNo gives how many item parameter columns, from 1 to 5, are shown and selected.
        ' ParaCaption1 to ParaCaption5 give their headers. Any other SrNo adds no parameter
        ' columns at all.
        Dim udtConfigPara As ConfigurationInfo.udtInvParameterSetting


        'No Abort loop and reload Report if Report is called Again
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before the rebuild, so the next call with RefreshReport ticked takes the abort
            ' branch above instead of building again.
            ReportReload = True
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            LableHading.Text = "Job Work In Statements"
            ' Items and columns are both cleared, because the column set changes with the filters
            ' and the parameter setup.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Header and footer labels and the totals array are reset before any new totals are
            ' added.
            Call BlankHederFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' -1 is the group code kept when no single item group applies. For "ONE", it becomes
            ' the parent group of the named item. For "GROUP", it becomes the named group's own
            ' code.
            Dim tmpPgrCode As Long = -1
            Dim udtMasterGrp As MasterConfig.udtMasterItemGrp
            If ReportFilters.Item(3) = "ONE" Then
                tmpPgrCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0))
            ElseIf ReportFilters.Item(3) = "GROUP" Then
                tmpPgrCode = MasterData.MasterName2Code(ReportFilters.Item(4), 5, 0)
            End If
            ' The group is loaded even when the code is -1. If that group has ParameterConfigType
            ' set to No, the code falls back to -1.
            udtMasterGrp = MasterSettings.LoadItemGrpMaster(tmpPgrCode)
            If udtMasterGrp.ParameterConfigType = ConfigYesORNo.No Then tmpPgrCode = -1
            ' Scopes that can span several item groups always use -1, whatever the lines above
            ' found.
            If ReportFilters.Item(3) = "ALL" Or ReportFilters.Item(3) = "SELECTED" Or ReportFilters.Item(3) = "CATEGORY" Then
                tmpPgrCode = -1
            End If
            ' The returned SrNo and captions decide both the P1 to P5 headers and the para columns
            ' added to the SQL through tmpStr.
            udtConfigPara = objParameterConfig.LoadConfigParameter(tmpPgrCode)

            ' The column order set here must match the order in which tmpArray is filled in the
            ' row loop, because both footer totals and cell positions use the same index. For
            ' example, with tracking on, SrNo 2, price on and process on, the columns run from
            ' Date at 0 and Tracking at 3, through P1 and P2 at 6 and 7, to Pending at 12, Amount
            ' at 14 and Process at 15.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Job Id", 100, HorizontalAlignment.Center)
            ' The Tracking ID column is added only when item 14 is "Y". The row fill and the
            ' sub-row fill both check the same flag, to add or skip this one cell.
            If ReportFilters.Item(14) = "Y" Then MastList.Columns.Add("Tracking ID", 220, HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Item", 330, HorizontalAlignment.Left)

            ' tmpStr is added straight after jobid in the SELECT list. It holds exactly the para
            ' columns that match the headers added in the branch below, so that RsMastGitems has
            ' each para field the row loop reads.
            Dim tmpStr As String = ""
            If udtConfigPara.SrNo = 1 Then
                MastList.Columns.Add("P1(" & udtConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                tmpStr = ",para1"
            ElseIf udtConfigPara.SrNo = 2 Then
                MastList.Columns.Add("P1(" & udtConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtConfigPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                tmpStr = ",para1,para2"
            ElseIf udtConfigPara.SrNo = 3 Then
                MastList.Columns.Add("P1(" & udtConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtConfigPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtConfigPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                tmpStr = ",para1,para2,para3"
            ElseIf udtConfigPara.SrNo = 4 Then
                MastList.Columns.Add("P1(" & udtConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtConfigPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtConfigPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtConfigPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                tmpStr = ",para1,para2,para3,para4"
            ElseIf udtConfigPara.SrNo = 5 Then
                MastList.Columns.Add("P1(" & udtConfigPara.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P2(" & udtConfigPara.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P3(" & udtConfigPara.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P4(" & udtConfigPara.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("P5(" & udtConfigPara.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                tmpStr = ",para1,para2,para3,para4,para5"
            End If
            ' These four quantity columns always appear. Their values come from the MActQty,
            ' MAdjQty, WastagejQty and MPenQty sums in the query below.
            MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Cleared Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Wastage Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Qty", 100, HorizontalAlignment.Right)

            ' Price and Amount appear only when item 10 is "Y". The same flag decides whether the
            ' row loop fills those two cells.
            If ReportFilters.Item(10) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' The Process column depends on a system setting, not on a report filter. Both fill
            ' loops check the same setting.
            If systemSetting.EnableProcessManagement = True Then
                MastList.Columns.Add("Process", 330, HorizontalAlignment.Left)
            End If

            ' These adjustment columns come after every master column. A master row leaves them
            ' blank, and an adjustment sub-row leaves every master column blank.
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Adj. By", 100, HorizontalAlignment.Center)
                MastList.Columns.Add("Adj. Qty", 100, HorizontalAlignment.Right)
                If ReportFilters.Item(10) = "Y" Then
                    MastList.Columns.Add("Adj. Price", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Adj. Amount", 100, HorizontalAlignment.Right)
                End If

                MastList.Columns.Add("Remarks", 100, HorizontalAlignment.Left)
            End If
            ' Called only after the full column set exists, so it receives the final column list.
            Call FillColumnListCombo(MastList)


            ' Header 2 describes the account scope, taken from ReportFilters item 0.
            If ReportFilters.Item(0) = "ALL" Then Lbl_Header2.Text = "All Accounts"
            If ReportFilters.Item(0) = "SELECTED" Then Lbl_Header2.Text = "Selected Accounts"
            If ReportFilters.Item(0) = "GROUP" Then Lbl_Header2.Text = "Group Name : " & ReportFilters.Item(1)
            If ReportFilters.Item(0) = "ONE" Then Lbl_Header2.Text = "Account Name : " & ReportFilters.Item(2)
            If ReportFilters.Item(0) = "CATEGORY" Then Lbl_Header2.Text = "Category Name : " & ReportFilters.Item(2)

            ' Header 3 describes the item scope, taken from item 3. For "CATEGORY", item 5 holds
            ' the category name, not an item name.
            If ReportFilters.Item(3) = "ALL" Then Lbl_Header3.Text = "All Items"
            If ReportFilters.Item(3) = "SELECTED" Then Lbl_Header3.Text = "Selected Items"
            If ReportFilters.Item(3) = "GROUP" Then Lbl_Header3.Text = "Group Name : " & ReportFilters.Item(4)
            If ReportFilters.Item(3) = "ONE" Then Lbl_Header3.Text = "Item Name : " & ReportFilters.Item(5)
            If ReportFilters.Item(3) = "CATEGORY" Then Lbl_Header3.Text = "Category Name : " & ReportFilters.Item(5)
            Lbl_Header4.Text = "Unit : " & ReportFilters.Item(9) & ""
            ' The from and to dates are formatted the same way as the dates in each row.
            If AppGlobals.Comp_CompanyDateType = compFinicialYear Then
                Lbl_Header5.Text = "From : " & GetDateForDateTimePicker(ReportFilters.Item(6)) & " To : " & GetDateForDateTimePicker(ReportFilters.Item(7))
            Else
                Lbl_Header5.Text = "From : " & (Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")) & " To : " & (Format(CDate(ReportFilters.Item(7)), "dd-MM-yyyy"))
            End If
            Call AddBlankListItems("JobWorkInStatement", MastList)
            ' Holds 41 cells. The widest layout needs 25: 3, tracking, 2, 5 parameters, 5, 2
            ' price, process, 3 adjustment, 2 adjustment price, and remarks. The array is reused
            ' for every row.
            Dim tmpArray(40) As String

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Stops the ListView from repainting while rows are added. EndUpdate at the end of the
            ' method allows it again.
            MastList.BeginUpdate()
            ' Reused for each master row's adjustment query when item 11 is "Y".
            Dim tmpRs As ADODB.Recordset = New Recordset
            Dim tmpSql As String = ""
            ' The inner query returns one row per master entry (vchtype 4, method 1, rectype 803).
            ' Correlated subqueries add up every vchjobdetails line that shares its refcode, with
            ' method 1 as received and method 2 as adjustments. The outer SELECT only wraps the
            ' inner query so it can be sorted.
            tmpSql = "select * from "
            tmpSql += " (select refcode,vchcode,vchtype,vchno,dated,trackingid,jobid " & tmpStr & " "
            tmpSql += " ,processid,(select name from master1 where code=vchjobdetails.processid) as Processname"
            tmpSql += " ,mastercode1,(select name from master1 where code=vchjobdetails.mastercode1) as ItemName"
            tmpSql += " ,mastercode2,(select name from master1 where code=vchjobdetails.mastercode2) as PartyName"
            tmpSql += " ,v2,(select name from master1 where code=vchjobdetails.v2) as UnitName"
            ' MActQty sums v3 over the method 1 lines. MAdjQty sums v3 over the method 2 lines,
            ' and MPenQty sums v3 over both. So MPenQty equals MActQty plus MAdjQty whenever both
            ' sums are present.
            tmpSql += " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=1 and rectype in (803))  as MActQty"
            tmpSql += " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (803))  as MAdjQty"
            ' Wastage is the negated sum of v17 over the adjustment lines. Later it is added to
            ' MPenQty to give the pending quantity.
            tmpSql += " ,(select sum(vjd.v17 * -1) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method=2 and rectype in (803))  as WastagejQty"
            tmpSql += " ,(select sum(vjd.v3) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1,2) and rectype in (803))  as MPenQty"
            ' MActAmt and MadjAmt split v15 the same way as the quantities. They are used only
            ' when item 10 is "Y".
            tmpSql += " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (1) and rectype in (803))  as MActAmt"
            tmpSql += " ,(select sum(vjd.v15) from vchjobdetails as vjd where vjd.refcode=vchjobdetails.refcode and vjd.method in (2) and rectype in (803))  as MadjAmt"
            tmpSql += "  from vchjobdetails where vchtype=4 and method=1 "
            ' Both date bounds are inclusive and compare the numeric value that funcDateNum
            ' returns for each date.
            tmpSql += " and dated>=" & funcDateNum(CDate(ReportFilters.Item(6)), 0, False) & "  and dated<=" & funcDateNum(CDate(ReportFilters.Item(7)), 0, False) & " "

            tmpSql += " and rectype in (803)"
            If ReportFilters.Item(3) = "ALL" Then tmpSql = tmpSql & ""
            ' The group list from FuncGetGroupsUnder is followed directly by -1 inside the IN
            ' list. This adds an extra code to the list, which has no other effect on the results.
            If ReportFilters.Item(3) = "GROUP" Then tmpSql = tmpSql & " and  mastercode1 in (select code from master1 where parentgrp in (" & FuncGetGroupsUnder(ReportFilters.Item(4)) & "-1))"
            ' "ONE" and "CATEGORY" look up codes by name with MasterName2Code, passing different
            ' type arguments for an item and for a category.
            If ReportFilters.Item(3) = "ONE" Then tmpSql = tmpSql & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(5), 6, 0) & ""
            ' TempSelectedItem is placed into the IN list as it stands, so it must already be a
            ' comma-separated list of item codes.
            If ReportFilters.Item(3) = "SELECTED" Then tmpSql = tmpSql & " and mastercode1 in ( " & AppGlobals.TempSelectedItem & ") "
            If ReportFilters.Item(3) = "CATEGORY" Then
                tmpSql = tmpSql & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(5), 121, 0) & "))"
            End If
            If ReportFilters.Item(0) = "ALL" Then
                tmpSql = tmpSql & ""
            End If
            ' The account filters limit mastercode2, which the query names PartyName. The item
            ' filters above limit mastercode1, which it names ItemName.
            If ReportFilters.Item(0) = "GROUP" Then tmpSql = tmpSql & " and mastercode2 in (select code from master1 where mastertype=2 and parentgrp in (" & FuncGetAcGroupsUnder(ReportFilters.Item(1), False) & "-1))"
            If ReportFilters.Item(0) = "ONE" Then tmpSql = tmpSql & " and mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ""
            ' TempSelectedAccount must likewise be a ready-made comma-separated list of account
            ' codes.
            If ReportFilters.Item(0) = "SELECTED" Then tmpSql = tmpSql & " and mastercode2 in (" & AppGlobals.TempSelectedAccount & ")"
            If ReportFilters.Item(0) = "CATEGORY" Then
                tmpSql = tmpSql & " and mastercode2 in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters.Item(2), 101, 0) & "))"
            End If
            If ReportFilters.Item(15) = "ALL" Then
                tmpSql = tmpSql & ""
            End If
            ' The process filter uses item 16 for a process group and item 17 for a single
            ' process. Any item 15 value other than "GROUP" or "ONE" adds no condition.
            If ReportFilters.Item(15) = "GROUP" Then tmpSql = tmpSql & " and processid in (select code from master1 as m where m.parentgrp in (" & MasterData.MasterName2Code(ReportFilters.Item(16), 207, 0) & "))"
            If ReportFilters.Item(15) = "ONE" Then tmpSql = tmpSql & " and processid=" & MasterData.MasterName2Code(ReportFilters.Item(17), 206, 0) & ""
            ' Closes the derived table v so the ORDER BY below sorts the outer result.
            tmpSql += " ) as v "


            ' Rows appear by date, then voucher number, then voucher code. The same sort applies
            ' whether or not item 12 hides some of them.
            tmpSql += "  order by dated,vchno,vchcode"

            Dim RsMastGitems As New Recordset
            RsMastGitems = QueryExecutor.RunSqlQueryReturn(tmpSql, 1)
            ' Starts at 1, so the bar reaches 100 on the last record. For example, with 4 records
            ' it shows 25, 50, 75 and 100.
            ReportRowCounter = 1
            ' tmpMCnt is the column cursor. It always moves on past a cell, even when the field is
            ' null, so later cells stay under their own headers.
            Dim tmpMCnt As Integer = 0
            Dim Mprice As Boolean
            ' The fill loop moves through RsMastGitems one master entry at a time. It adds a row
            ' only when Mprice allows it.
            Do While RsMastGitems.EOF = False
                ' Checked once per record. The method never sets reportAbort back to False, so it
                ' must already be False when a rebuild starts, or the loop ends before its first
                ' row.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = (ReportRowCounter / RsMastGitems.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                Dim tmpDCOQty, tmpWastageQty As Double


                Dim tmpI As Integer = 0
                ' Slots 0 to 39 are cleared for each record. Null fields leave their slot
                ' unwritten, so without this a value from the previous row would show through.
                Do
                    tmpArray(tmpI) = ""
                    tmpI = tmpI + 1
                Loop Until tmpI > 39
                tmpMCnt = 0
                '***** Print Mater
                tmpDCOQty = 0
                tmpWastageQty = 0
                Mprice = False

                ' The pending quantity is MPenQty plus the negative wastage. For example,
                ' receiving 100 with adjustments of -60 gives MPenQty 40. A v17 total of 5 gives
                ' WastagejQty -5, so pending is 35.
                If IsDBNull(RsMastGitems.Fields("MPenQty").Value) = False Then tmpDCOQty = RsMastGitems.Fields("MPenQty").Value
                If IsDBNull(RsMastGitems.Fields("WastagejQty").Value) = False Then
                    tmpWastageQty = RsMastGitems.Fields("WastagejQty").Value
                    tmpDCOQty = tmpDCOQty + tmpWastageQty
                End If
                ' When item 12 is "Y", only records with pending above zero are shown, and only
                ' shown records add to the footer totals. Otherwise every record is shown.
                If ReportFilters.Item(12) = "Y" Then
                    If tmpDCOQty > 0 Then
                        Mprice = True
                    End If
                Else
                    Mprice = True
                End If
                ' Cells are filled in exactly the order the columns were added above.
                If Mprice = True Then
                    If IsDBNull(RsMastGitems.Fields("dated").Value) = False Then
                        If AppGlobals.Comp_CompanyDateType = compFinicialYear Then
                            tmpArray(tmpMCnt) = GetDateForDateTimePicker(RsMastGitems.Fields("dated").Value)
                        Else
                            tmpArray(tmpMCnt) = Format(RsMastGitems.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                    End If
                    tmpMCnt = tmpMCnt + 1
                    If IsDBNull(RsMastGitems.Fields("vchno").Value) = False Then tmpArray(tmpMCnt) = Trim(RsMastGitems.Fields("vchno").Value)
                    tmpMCnt = tmpMCnt + 1
                    If IsDBNull(RsMastGitems.Fields("jobid").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("jobid").Value
                    tmpMCnt = tmpMCnt + 1

                    If ReportFilters.Item(14) = "Y" Then
                        If IsDBNull(RsMastGitems.Fields("trackingid").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("trackingid").Value
                        tmpMCnt = tmpMCnt + 1
                    End If


                    If IsDBNull(RsMastGitems.Fields("PartyName").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("PartyName").Value
                    tmpMCnt = tmpMCnt + 1
                    If IsDBNull(RsMastGitems.Fields("ItemName").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("ItemName").Value
                    tmpMCnt = tmpMCnt + 1
                    ' tmpPara1 to tmpPara5 keep the raw parameter codes for the row Tag, while the
                    ' cells show the names from MasterParameterCode2Name. Any parameter beyond
                    ' SrNo stays empty in the Tag.
                    Dim tmpPara1 = ""
                    Dim tmpPara2 = ""
                    Dim tmpPara3 = ""
                    Dim tmpPara4 = ""
                    Dim tmpPara5 = ""
                    If udtConfigPara.SrNo = 1 Then
                        If IsDBNull(RsMastGitems.Fields("para1").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para1").Value)
                            tmpPara1 = RsMastGitems.Fields("para1").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                    ElseIf udtConfigPara.SrNo = 2 Then
                        If IsDBNull(RsMastGitems.Fields("para1").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para1").Value)
                            tmpPara1 = RsMastGitems.Fields("para1").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para2").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para2").Value)
                            tmpPara2 = RsMastGitems.Fields("para2").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                    ElseIf udtConfigPara.SrNo = 3 Then
                        If IsDBNull(RsMastGitems.Fields("para1").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para1").Value)
                            tmpPara1 = RsMastGitems.Fields("para1").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para2").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para2").Value)
                            tmpPara2 = RsMastGitems.Fields("para2").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para3").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para3").Value)
                            tmpPara3 = RsMastGitems.Fields("para3").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                    ElseIf udtConfigPara.SrNo = 4 Then
                        If IsDBNull(RsMastGitems.Fields("para1").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para1").Value)
                            tmpPara1 = RsMastGitems.Fields("para1").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para2").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para2").Value)
                            tmpPara2 = RsMastGitems.Fields("para2").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para3").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para3").Value)
                            tmpPara3 = RsMastGitems.Fields("para3").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para4").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para4").Value)
                            tmpPara4 = RsMastGitems.Fields("para4").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                    ElseIf udtConfigPara.SrNo = 5 Then
                        If IsDBNull(RsMastGitems.Fields("para1").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para1").Value)
                            tmpPara1 = RsMastGitems.Fields("para1").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para2").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para2").Value)
                            tmpPara2 = RsMastGitems.Fields("para2").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para3").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para3").Value)
                            tmpPara3 = RsMastGitems.Fields("para3").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para4").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para4").Value)
                            tmpPara4 = RsMastGitems.Fields("para4").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                        If IsDBNull(RsMastGitems.Fields("para5").Value) = False Then
                            tmpArray(tmpMCnt) = MasterData.MasterParameterCode2Name(RsMastGitems.Fields("para5").Value)
                            tmpPara5 = RsMastGitems.Fields("para5").Value
                        End If
                        tmpMCnt = tmpMCnt + 1
                    End If

                    ' The Unit cell shows the unit name looked up from v2 in the query.
                    If IsDBNull(RsMastGitems.Fields("UnitName").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("UnitName").Value
                    tmpMCnt = tmpMCnt + 1
                    ' With the 100/-60/5 example, Quantity shows 100, Cleared 60, Wastage 5 and
                    ' Pending 35. Each also adds to the footer total at the same column index.
                    If IsDBNull(RsMastGitems.Fields("MActQty").Value) = False Then
                        tmpArray(tmpMCnt) = CalDecimalValue(RsMastGitems.Fields("MActQty").Value, 2)
                        ' A blank footer cell is first set to 0, and the running total is rounded
                        ' to two decimals with CalDecimalValue after each addition.
                        If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                        Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + CDbl(RsMastGitems.Fields("MActQty").Value), 2)
                    End If
                    tmpMCnt = tmpMCnt + 1
                    If IsDBNull(RsMastGitems.Fields("MAdjQty").Value) = False Then
                        ' Adjustments are stored as negative v3, so they are negated to show the
                        ' cleared quantity as a positive number.
                        tmpArray(tmpMCnt) = CalDecimalValue(RsMastGitems.Fields("MAdjQty").Value * -1, 2)
                        If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                        Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + CDbl(RsMastGitems.Fields("MAdjQty").Value * -1), 2)
                    End If
                    tmpMCnt = tmpMCnt + 1
                    ' Wastage is always written, even as 0.00, because tmpWastageQty defaults to 0
                    ' when the field is null.
                    tmpArray(tmpMCnt) = CalDecimalValue(tmpWastageQty * -1, 2)
                    If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                    Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + (tmpWastageQty * -1), 2)
                    tmpMCnt = tmpMCnt + 1

                    tmpArray(tmpMCnt) = CalDecimalValue(tmpDCOQty, 2)
                    If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                    Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + (tmpDCOQty), 2)
                    tmpMCnt = tmpMCnt + 1
                    ' Amount is MActAmt plus MadjAmt, added whatever the sign of MadjAmt. Price is
                    ' amount divided by pending. For example, 1000 plus -650 gives 350, and 350
                    ' divided by 35 pending gives a price of 10.
                    If ReportFilters.Item(10) = "Y" Then
                        Dim tmpDCOAmt2 As Double = 0
                        If IsDBNull(RsMastGitems.Fields("MActAmt").Value) = False Then tmpDCOAmt2 = RsMastGitems.Fields("MActAmt").Value
                        If IsDBNull(RsMastGitems.Fields("MadjAmt").Value) = False Then
                            If RsMastGitems.Fields("MadjAmt").Value > 0 Then tmpDCOAmt2 = tmpDCOAmt2 + (RsMastGitems.Fields("MadjAmt").Value * 1)
                            If RsMastGitems.Fields("MadjAmt").Value < 0 Then tmpDCOAmt2 = tmpDCOAmt2 + RsMastGitems.Fields("MadjAmt").Value
                        End If

                        ' A pending quantity of zero forces the amount to 0 and the price to 0.00.
                        ' This avoids dividing by zero and keeps a fully cleared entry from adding
                        ' leftover value to the Amount total.
                        If tmpDCOQty = 0 Then tmpDCOAmt2 = 0
                        If tmpDCOQty <> 0 Then
                            tmpArray(tmpMCnt) = CalDecimalValue(tmpDCOAmt2 / tmpDCOQty, 2)
                        Else
                            tmpArray(tmpMCnt) = CalDecimalValue(0, 2)
                        End If
                        tmpMCnt = tmpMCnt + 1
                        tmpArray(tmpMCnt) = CalDecimalValue(tmpDCOAmt2, 2)
                        If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                        Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + (tmpDCOAmt2), 2)
                        tmpMCnt = tmpMCnt + 1
                    End If

                    ' The Process cell is the last master cell, so the adjustment columns that
                    ' follow stay blank on this row.
                    If systemSetting.EnableProcessManagement = True Then
                        If IsDBNull(RsMastGitems.Fields("Processname").Value) = False Then tmpArray(tmpMCnt) = RsMastGitems.Fields("Processname").Value
                        tmpMCnt = tmpMCnt + 1
                    End If
                    ' The ListViewItem takes its text and subitems from tmpArray.
                    Dim lvi As ListViewItem = New ListViewItem(tmpArray)
                    ' Red marks a master row whose pending quantity is zero or below, meaning it
                    ' is fully cleared or cleared beyond what was received.
                    If tmpDCOQty <= 0.0 Then lvi.ForeColor = Color.Red
                    ' The Tag is a semicolon-separated record. It holds a fixed prefix, then the
                    ' party, item and process names, then filters 6 to 10, then refcode, then the
                    ' five raw parameter codes, then filter 14. Sub-rows get the same Tag, so
                    ' every line of an entry carries the same reference.
                    lvi.Tag = "JobWorkInParaStatementdet;" & MasterData.MasterCode2Name(RsMastGitems.Fields("mastercode2").Value) & ";" & MasterData.MasterCode2Name(RsMastGitems.Fields("mastercode1").Value) & ";" & MasterData.MasterCode2Name(RsMastGitems.Fields("processid").Value) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & RsMastGitems.Fields("refcode").Value & ";" & tmpPara1 & ";" & tmpPara2 & ";" & tmpPara3 & ";" & tmpPara4 & ";" & tmpPara5 & ";" & ReportFilters.Item(14) & ";"
                    MastList.Items.Add(lvi)

                    ' Each adjustment group for this refcode becomes one red sub-row. The grouping
                    ' is by date, voucher type, voucher number and remarks, with v3 and v15
                    ' summed.
                    If ReportFilters.Item(11) = "Y" Then
                        Dim mystr As String
                        mystr = "select dated,vchtype,vchno,sum(v3) as qty,sum(v15) as amt,remarks"
                        mystr = mystr & " from vchjobdetails where method=2  and refcode=" & RsMastGitems.Fields("refcode").Value & "  and rectype in (803) "
                        mystr = mystr & " group by dated,vchtype,vchno,remarks"
                        tmpRs = QueryExecutor.RunSqlQueryReturn(mystr, 1)
                        Do While tmpRs.EOF = False
                            ' Sub-row cells restart at 0. Every master cell is blanked by
                            ' following the same flags as the column setup, so the adjustment
                            ' values land under the adjustment headers.
                            tmpMCnt = 0
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            If ReportFilters.Item(14) = "Y" Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            End If

                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            If udtConfigPara.SrNo = 1 Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            ElseIf udtConfigPara.SrNo = 2 Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            ElseIf udtConfigPara.SrNo = 3 Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            ElseIf udtConfigPara.SrNo = 4 Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            ElseIf udtConfigPara.SrNo = 5 Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            End If
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            If ReportFilters.Item(10) = "Y" Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            End If
                            If systemSetting.EnableProcessManagement = True Then
                                tmpArray(tmpMCnt) = ""
                                tmpMCnt = tmpMCnt + 1
                            End If
                            ' A null date is written as an empty cell, instead of being left as it
                            ' was.
                            If IsDBNull(tmpRs.Fields("dated").Value) = False Then
                                If AppGlobals.Comp_CompanyDateType = compFinicialYear Then
                                    tmpArray(tmpMCnt) = GetDateForDateTimePicker(tmpRs.Fields("dated").Value)
                                Else
                                    tmpArray(tmpMCnt) = Format(tmpRs.Fields("dated").Value, "dd-MM-yyyy")
                                End If
                            Else
                                tmpArray(tmpMCnt) = ""
                            End If
                            tmpMCnt = tmpMCnt + 1
                            ' Adj. By shows the voucher type's short name, then " ; ", then the
                            ' trimmed voucher number. It is empty when vchno is null.
                            If IsDBNull(tmpRs.Fields("vchno").Value) = False Then tmpArray(tmpMCnt) = MasterData.Vchtype2ShortName(tmpRs.Fields("vchtype").Value) & " ; " & Trim(tmpRs.Fields("vchno").Value) Else tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1
                            Dim tmpadjQty As Double = 0
                            ' Negated like Cleared Qty. For example, a group total of -60 shows as
                            ' 60 and adds 60 to that column's footer total.
                            If IsDBNull(tmpRs.Fields("qty").Value) = False Then tmpadjQty = CalDecimalValue(tmpRs.Fields("qty").Value * -1, 2)
                            tmpArray(tmpMCnt) = CalDecimalValue(tmpadjQty, 2)
                            If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                            Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + (tmpadjQty), 2)
                            tmpMCnt = tmpMCnt + 1


                            If ReportFilters.Item(10) = "Y" Then
                                Dim tmpadjAmt As Double = 0
                                If IsDBNull(tmpRs.Fields("amt").Value) = False Then
                                    ' A positive amount is negated and a negative one is kept, so
                                    ' the adjustment amount is never positive. For example, either
                                    ' 600 or -600 gives -600, and with an Adj. Qty of 60 the Adj.
                                    ' Price is -10.
                                    If tmpRs.Fields("amt").Value > 0 Then tmpadjAmt = tmpRs.Fields("amt").Value * -1
                                    If tmpRs.Fields("amt").Value < 0 Then tmpadjAmt = tmpRs.Fields("amt").Value
                                End If
                                ' A zero adjustment quantity shows a price of 0.00 instead of
                                ' dividing.
                                If tmpadjQty <> 0 Then
                                    tmpArray(tmpMCnt) = CalDecimalValue(tmpadjAmt / tmpadjQty, 2)
                                Else
                                    tmpArray(tmpMCnt) = CalDecimalValue(0, 2)
                                End If
                                tmpMCnt = tmpMCnt + 1
                                tmpArray(tmpMCnt) = CalDecimalValue(tmpadjAmt, 2)
                                If Len(Trim(Throw_Total_Footer(tmpMCnt))) = 0 Then Throw_Total_Footer(tmpMCnt) = 0
                                Throw_Total_Footer(tmpMCnt) = CalDecimalValue(Throw_Total_Footer(tmpMCnt) + (tmpadjAmt), 2)
                                tmpMCnt = tmpMCnt + 1
                            End If

                            ' Remarks is the last cell. Slots after it stay empty from the
                            ' clearing done at the start of this record.
                            If IsDBNull(tmpRs.Fields("remarks").Value) = False Then tmpArray(tmpMCnt) = tmpRs.Fields("remarks").Value Else tmpArray(tmpMCnt) = ""
                            tmpMCnt = tmpMCnt + 1

                            ' The filled sub-row array is passed to FillListView with the party
                            ' code, before it is also added below as a red item.
                            Call FillListView(MastList, tmpArray, 0, 1, 1, 1, RsMastGitems.Fields("masterCode2").Value)

                            lvi = New ListViewItem(tmpArray)
                            lvi.Tag = "JobWorkInParaStatementdet;" & MasterData.MasterCode2Name(RsMastGitems.Fields("mastercode2").Value) & ";" & MasterData.MasterCode2Name(RsMastGitems.Fields("mastercode1").Value) & ";" & MasterData.MasterCode2Name(RsMastGitems.Fields("processid").Value) & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & ReportFilters.Item(8) & ";" & ReportFilters.Item(9) & ";" & ReportFilters.Item(10) & ";" & RsMastGitems.Fields("refcode").Value & ";" & tmpPara1 & ";" & tmpPara2 & ";" & tmpPara3 & ";" & tmpPara4 & ";" & tmpPara5 & ";" & ReportFilters.Item(14) & ";"
                            lvi.ForeColor = Color.Red
                            MastList.Items.Add(lvi)
                            ' Advances to the next adjustment group for this refcode.
                            tmpRs.MoveNext()
                        Loop

                    End If
                End If
                ' Outside the Mprice check, so records hidden by item 12 still advance the
                ' recordset.
                RsMastGitems.MoveNext()
            Loop
        End If

        ' Reached after a finished fill, after an abort from inside the loop, and after the
        ' refresh branch. Each path leaves reportAbort and tmpentercnt True and hides the progress
        ' bar.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub


    End Sub
End Class
