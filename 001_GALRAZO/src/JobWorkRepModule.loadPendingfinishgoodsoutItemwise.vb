' Builds the pending finished-goods-out report into a ListView supplied by the caller. With item
' mode ALL, GROUP, SELECTED or CATEGORY it shows one summed row per item; with any other item
' mode, such as ONE, it shows one row per voucher line with optional parameter values.
' loadPendingfinishgoodsoutItemwise reads its choices from fixed positions in ReportFilters, adds
' the columns, builds one SQL string and runs it through QueryExecutor. It then walks the
' recordset, writing each cell and adding each quantity into Throw_Total_Footer at that cell's
' column index. AddPendingFGOutItemQty adds each further job of an item into the item's existing
' row and into the footer totals. The column order set before the query and the order the loop
' writes cells must stay identical, because footer slots and merge targets are addressed only by
' column position.
Partial Public Class JobWorkRepModule

    ''' <summary>
    ''' ReportFilters is read by position. 0 is the item mode and 1 the item group name. 2 is the
    ''' item or item-category name. 3 is the party mode, 4 the party group and 5 the party or
    ''' party-category name. 6 and 7 are the from and to dates. 8 is the master1 column used as the
    ''' item's display name. 9 is the unit mode (All, Main, Alternate or Sub). 10 is 'Due' to test
    ''' due dates. 11 is 'Y' to show parameter columns. SelectedMaster(1) and SelectedMaster(2) hold
    ''' item and party code lists that are pasted into SQL IN clauses.
    ''' </summary>
    Public Sub loadPendingfinishgoodsoutItemwise(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Voucher dates and the period heading go through Convert2FinDate only when
        ' AppGlobals.Comp_CompanyDateType equals this constant. Otherwise they use the dd-MM-yyyy
        ' pattern. The Due Date cell never uses this switch and is always formatted dd-MM-yyyy,
        ' whatever the company setting.
        Const CompFinDate As String = CompanyDateTypeAD
        ' SrNo counts rows for the progress bar only and never appears in a column. It starts at
        ' 1, so the first row read already shows a non-zero percentage.
        Dim SrNo As Long
        Dim tparaConfig As ConfigurationInfo.udtInvParameterSetting
        Dim Str, vchcode As String
        Dim newitem As System.Windows.Forms.ListViewItem
        ' lLen is the next free column index in ArrItem. It is set back to 0 for every row and
        ' advanced after every cell, including cells left empty. That keeps each value under the
        ' header added for it, and makes Throw_Total_Footer(lLen) refer to the same column as the
        ' cell.
        Dim lLen As Integer
        ' lkey holds the item code of the previous recordset row and lPartyKey the previous party
        ' code. Comparing them with the current row decides whether a new ListView row starts, or,
        ' in the item-wise layout, whether quantities are added into the last row. lkey is set to
        ' -1 below; lPartyKey starts at the Long default of 0.
        Dim lkey, lPartyKey As Long
        ' uspQty and ospqty1 (first row of an item) and supQty and apclqty (later rows) carry the
        ' total and pqty1-style quantity used to choose a voucher-line row's Tag. They are zeroed
        ' before each use, so a NULL column leaves 0 rather than the previous row's value.
        Dim supQty, apclqty, uspQty, ospqty1 As Double
        Dim clqty, cltqty, pend, upend, lpend, mclqty, mpqty1, apqty, speqty As Double
        Dim mpf As MasterConfig.udtMasterItemGrp
        Dim paraCode As Long
        Dim fstr, fstr1, fstr2, fstr3 As String
        Dim Qstr As String
        Dim sPartyName As String
        Dim RcdReader As ADODB.Recordset
        ' With the refresh box ticked and a report already loaded (ReportReload True), nothing is
        ' rebuilt. The list keeps its rows and columns, and only the flag, progress bar and
        ' DoEvents steps after End If run. Those same closing steps also run after a full rebuild.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is set before any work. The next call with the refresh box ticked
            ' therefore takes the early path above. Because the parameter is ByRef, the caller's
            ' own variable is changed.
            ReportReload = True
            LableHading.Text = "Pending FG Out (Item Wise)"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels and the footer array are passed to LoadExitReportLabel
            ' before this method sets Lbl_Header2 and Lbl_Header4. Those two assignments therefore
            ' replace whatever that call left on them.
            Call LoadExitReportLabel(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' paraCode selects the parameter configuration passed to LoadConfigParameter; -1 means
            ' no item-group configuration. For ONE, the item name is first turned into a code with
            ' master type 6 and then into its parent group's code. For GROUP, the group name is
            ' looked up with master type 5. Every other mode leaves -1 here.
            paraCode = -1
            If ReportFilters(0) = "ONE" Then
                paraCode = MasterData.MasterCode2ParGrpCode(MasterData.MasterName2Code(ReportFilters(2), 6, 0))
            ElseIf ReportFilters(0) = "GROUP" Then
                paraCode = MasterData.MasterName2Code(ReportFilters(1), 5, 0)
            End If
            ' The group master decides whether the group has its own parameter setup; a
            ' ParameterConfigType of 0 sets paraCode back to -1. For ALL, SELECTED and CATEGORY
            ' the value is still -1 at this point, so LoadItemGrpMaster is called with -1 in those
            ' cases as well.
            mpf = MasterSettings.LoadItemGrpMaster(paraCode)
            If mpf.ParameterConfigType = 0 Then paraCode = -1
            ' ALL, SELECTED and CATEGORY always end up with -1. GROUP keeps its group's code when
            ' that group has a configuration, and ONE keeps its item's parent group code under the
            ' same condition.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then paraCode = -1
            ' tparaConfig.SrNo is the number of parameter columns shown in the voucher-line layout
            ' when ReportFilters(11) is 'Y'. Headers exist for values 1 to 12; any other value
            ' adds no parameter header. The item-wise layout never reads tparaConfig, so the GROUP
            ' configuration has no visible effect on its columns.
            tparaConfig = objCollection.LoadConfigParameter(paraCode)
            ' Item-wise layout, one row per item. Column indexes are fixed. With unit mode All,
            ' index 0 is the item, 1, 3 and 5 are the main, alternate and sub pending quantities,
            ' and 2, 4 and 6 are their units. Otherwise 1 is the pending quantity and 2 its unit.
            ' The merge calls to AddPendingFGOutItemQty pass these indexes directly.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Left)
                ' Only the exact text 'All' gives three quantity/unit pairs. Main, Alternate and
                ' Sub each give one pair, filled by the v1, v2 or v3 sum that the query picks for
                ' that mode.
                If ReportFilters(9) = "All" Then
                    MastList.Columns.Add("Main Pen. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Main Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Alt. Pen. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Unit", 80, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sub. Pen. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Unit", 80, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                End If
            Else
                ' Voucher-line layout, used for any item mode other than the four multi-item ones.
                ' The columns are reference (filled with the job id), date, party, optional
                ' parameters, total quantity with unit, pending quantity or quantities, and due
                ' date. The loop writes its cells in exactly this order.
                MastList.Columns.Add("Ref. No.", 80, HorizontalAlignment.Left)
                MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
                ' Each parameter header shows P<n> followed by the caption configured for that
                ' position, so the number of headers equals tparaConfig.SrNo. For example, SrNo 3
                ' adds P1, P2 and P3 at indexes 3 to 5, which moves Total Qty. to index 6 and its
                ' Unit to 7.
                If ReportFilters(11) = "Y" Then
                    If tparaConfig.SrNo = 1 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 2 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 3 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 4 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 5 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 6 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 7 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 8 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & tparaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 9 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & tparaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & tparaConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 10 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & tparaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & tparaConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & tparaConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 11 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & tparaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & tparaConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & tparaConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P11(" & tparaConfig.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                    ElseIf tparaConfig.SrNo = 12 Then
                        MastList.Columns.Add("P1(" & tparaConfig.ParaCaption1 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P2(" & tparaConfig.ParaCaption2 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P3(" & tparaConfig.ParaCaption3 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P4(" & tparaConfig.ParaCaption4 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P5(" & tparaConfig.ParaCaption5 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P6(" & tparaConfig.ParaCaption6 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P7(" & tparaConfig.ParaCaption7 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P8(" & tparaConfig.ParaCaption8 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P9(" & tparaConfig.ParaCaption9 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P10(" & tparaConfig.ParaCaption10 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P11(" & tparaConfig.ParaCaption11 & ")", 100, HorizontalAlignment.Left)
                        MastList.Columns.Add("P12(" & tparaConfig.ParaCaption12 & ")", 100, HorizontalAlignment.Left)
                    End If
                End If
                ' Total Qty. and its Unit follow the parameter columns, at index 3 plus the number
                ' of parameter headers. The loop's footer totals for this column use the same
                ' index.
                MastList.Columns.Add("Total Qty.", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
                ' Pending quantity is three columns without units in All mode and one column
                ' otherwise, and Due Date is always last. With SrNo 12 and All mode a row needs 3
                ' + 12 + 2 + 3 + 1 = 21 cells, indexes 0 to 20. In a single unit mode it needs 19.
                If ReportFilters(9) = "All" Then
                    MastList.Columns.Add("Main Pen. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Alt. Pen. Qty.", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Sub. Pen. Qty.", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("Pending Qty.", 100, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Due Date", 100, HorizontalAlignment.Left)
            End If

            ' The period heading uses positions 6 and 7. CDate throws if either is not a valid
            ' date, and that happens before any query is built or any row is added.
            If AppGlobals.Comp_CompanyDateType = CompFinDate Then
                Lbl_Header2.Text = "From : " & Convert2FinDate(CDate(ReportFilters(6))) & " To : " & Convert2FinDate(CDate(ReportFilters(7)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(6)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(7)), "dd-MM-yyyy")
            End If
            ' Lbl_Header4 names the item selection. SELECTED sets no text here, so in that mode
            ' the label keeps whatever it held before this point.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Items"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If
            ' In the item-wise layout, fstr limits the correlated subqueries (alias ip) to the
            ' report period and nothing else. fstr2 is empty, so the outer select gets no
            ' parameter columns.
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                fstr2 = ""
                fstr3 = ""
                ' 'Due' in position 10 makes every period test use the due date column (duedated)
                ' instead of the voucher date (dated). Both ends of the range are inclusive. Any
                ' other value uses dated.
                If ReportFilters(10) = "Due" Then
                    fstr = " and ip.duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and ip.duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                    fstr1 = " and v.duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and v.duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                Else
                    fstr = " and ip.dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and ip.dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                    fstr1 = " and v.dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and v.dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                End If
            Else
                ' fstr2 adds par1 to par12 to the voucher-line select. Each is a separate lookup
                ' in FGParameterDetails for the same voucher code, item serial (srno against
                ' ItemSrno) and voucher type as the current TrackFinishGoods row. The loop reads
                ' these par<n> names for the parameter cells; when no detail row matches, the
                ' value is NULL and the cell stays blank.
                fstr2 = ", (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par1,(select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par2,(select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par3,(select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par4,(select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par5,(select para6 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par6,(select para7 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par7,(select para8 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par8,(select para9 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par9,(select para10 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par10,(select para11 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par11,(select para12 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par12"
                fstr3 = ", (select para1 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par1,(select para2 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par2,(select para3 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par3,(select para4 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par4,(select para5 from FGParameterDetails as g where g.vchcode=TrackFinishGoods.vchcode and g.ItemSrno=TrackFinishGoods.srno and g.vchtype=TrackFinishGoods.vchtype) as par5"
                ' In the voucher-line layout the period test also requires ip.par1 to ip.par5 to
                ' equal the outer row's par1 to par5, so each sum covers only lines with the same
                ' first five parameter values. For example, lines of one job with par1 10 and par1
                ' 11 get separate sums. Where a par column is NULL the SQL equality is not true,
                ' so such a line matches no rows and the sum comes back NULL.
                If ReportFilters(10) = "Due" Then
                    fstr = " and ip.duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and ip.duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
                    fstr1 = " and v.duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and v.duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & " and v.par1=trackfinishgoods.par1 and v.par2=trackfinishgoods.par2 and v.par3=trackfinishgoods.par3 and v.par4=trackfinishgoods.par4 and v.par5=trackfinishgoods.par5"
                Else
                    fstr = " and ip.dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and ip.dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & " and ip.par1=trackfinishgoods.par1 and ip.par2=trackfinishgoods.par2 and ip.par3=trackfinishgoods.par3 and ip.par4=trackfinishgoods.par4 and ip.par5=trackfinishgoods.par5"
                    fstr1 = " and v.dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and v.dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & " and v.par1=trackfinishgoods.par1 and v.par2=trackfinishgoods.par2 and v.par3=trackfinishgoods.par3 and v.par4=trackfinishgoods.par4 and v.par5=trackfinishgoods.par5"
                End If
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call initProgress("PendingfinishgoodsoutItemwise", MastList)


            ' ArrItem holds one row's cell texts by column index. It has slots 0 to 100, but each
            ' row clears only 0 to 20, the widest the voucher-line layout can reach, as counted at
            ' the Due Date column.
            Dim ArrItem(100) As String
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Starting at -1 makes the first recordset row differ from its own item code, so it
            ' always opens a new ListView row, provided no item code is -1.
            lkey = -1
            uspQty = 0
            ospqty1 = 0
            supQty = 0
            apclqty = 0
            clqty = 0
            ' Single quotes in the party name are doubled so the name can sit inside the quoted
            ' SQL literals of the party ONE tests; for example, A'B becomes A''B. Concatenating an
            ' empty string first turns a Nothing entry into an empty name.
            sPartyName = Replace(ReportFilters(5) & "", "'", "''")
            If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                ' Item-wise query. The inner select groups matching TrackFinishGoods rows by item
                ' and job id, one group per item/job pair. Each quantity is a correlated subquery
                ' against the same table under alias ip. The outer select drops groups whose
                ' quantity is zero and sorts by the item's display name.
                Qstr += "  select * from (select itemcode,jobid,"
                ' ReportFilters(8) is pasted in as the master1 column name, so Iname, the sort
                ' order and the drill-down Tag all follow that choice. It must be an existing
                ' column name, or the query fails.
                Qstr = Qstr & "  (select " & ReportFilters(8) & " from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
                If ReportFilters(9) = "All" Then

                    ' In All mode, v1, v2 and v3 are summed per item and job over record types 11,
                    ' 29, 7, 41 and 59 and voucher types 11, 4 and 39 within the period, giving
                    ' mclqty, aclqty and sclqty. The unit names come from the item's master1 row:
                    ' its v1, v4 and v8 fields hold the codes of the master rows whose names are
                    ' the main, alternate and sub units.
                    Qstr = Qstr & "  (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as mclqty,"
                    Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as munit "
                    Qstr = Qstr & " ,(select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as aclqty,"
                    Qstr = Qstr & "  (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit "
                    ' None of these sums tests the party. With a party filter, the filter decides
                    ' which item/job groups appear, but each quantity shown still covers every
                    ' party's lines for that item and job.
                    Qstr = Qstr & "  ,(select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as sclqty,"
                    Qstr = Qstr & "  (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "
                ElseIf ReportFilters(9) = "Main" Then

                    ' In a single unit mode, clqty sums the chosen field over voucher types 11, 4
                    ' and 39, and pqty1 sums it over every non-zero voucher type. The loop shows
                    ' clqty only when pqty1 is not NULL. Main uses v1 with unit code v1, Alternate
                    ' uses v2 with v4, and Sub uses v3 with v8.
                    Qstr = Qstr & "  (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as clqty,"
                    Qstr = Qstr & "    (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode "
                    Qstr = Qstr & "  " & fstr & " and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                    Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "

                ElseIf ReportFilters(9) = "Alternate" Then
                    Qstr = Qstr & "  (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as clqty,"
                    Qstr = Qstr & "    (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode "
                    Qstr = Qstr & "  " & fstr & " and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                    Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                ElseIf ReportFilters(9) = "Sub" Then
                    Qstr = Qstr & "  (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode and ip.jobid=trackfinishgoods.jobid "
                    Qstr = Qstr & "  " & fstr & "  and ip.vchtype in(11,4,39)) as clqty,"
                    Qstr = Qstr & "    (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode "
                    Qstr = Qstr & "  " & fstr & " and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                    Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                End If
                ' Group rows come only from method 1 lines with the same record and voucher types
                ' used in the sums. An item/job pair therefore appears only if at least one such
                ' line belongs to a voucher accepted by the test below.
                Qstr = Qstr & "  from trackfinishgoods where rectype  in (11,29,7,41,59)  and method=1  and vchtype in(11,4,39) "
                ' The line's voucher code must match a tran1 header of type 11 or 39 whose date or
                ' due date lies in the period. This header test is separate from the per-line date
                ' tests that fstr adds to the sums.
                Qstr = Qstr & "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
                If ReportFilters(10) = "Due" Then
                    Qstr = Qstr & " and duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                Else
                    Qstr = Qstr & " and dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                End If
                Qstr = Qstr & "    )"
                ' Item filter. ALL adds nothing. GROUP takes items under the groups listed by
                ' filITGRP. ONE takes the single code found by name with master type 6. SELECTED
                ' takes the caller's code list. CATEGORY takes items linked in mastercategory to
                ' the category code found with master type 121.
                If ReportFilters(0) = "ALL" Then
                    Qstr = Qstr & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    ' The -1 is appended directly after filITGRP's text. A result such as '12,15,'
                    ' gives IN (12,15,-1), and an empty result gives IN (-1), which still parses
                    ' and matches only a code of -1.
                    Qstr = Qstr & "  and  itemcode in (select code from master1 where parentgrp in (" & filITGRP(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    Qstr = Qstr & "  and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Qstr = Qstr & "  and itemcode in ( " & SelectedMaster(1) & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Qstr = Qstr & "  and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
                End If
                ' Party filter on the group rows. GROUP uses filMultiparty's list closed with -1,
                ' limited to master type 2. ONE matches the escaped name against either name or
                ' alias. SELECTED uses SelectedMaster(2). Any other value, CATEGORY included, adds
                ' no clause here.
                If ReportFilters(3) = "ALL" Then
                    Qstr = Qstr & ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    Qstr = Qstr & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    Qstr = Qstr & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') )"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Qstr = Qstr & "  and partycode in (" & SelectedMaster(2) & ")"
                End If
                ' Grouping by item and job can give several rows for one item. Ordering by Iname
                ' keeps them together, which the loop needs, since it merges a row into the
                ' previous ListView row only when the item code equals the one just read. A zero
                ' total drops the group (mclqty in All mode, clqty otherwise), and a NULL total
                ' also fails the <> 0 test.
                Qstr = Qstr & "   group by itemcode,jobid) as v where "
                If ReportFilters(9) = "All" Then
                    Qstr = Qstr & "     v.mclqty<>0 order by Iname "
                Else
                    Qstr = Qstr & "     v.clqty<>0 order by Iname "
                End If
            Else
                ' Voucher-line query. Each inner row is one group of TrackFinishGoods lines
                ' carrying date, job, record type, due date, item, party, voucher, parameters
                ' (through fstr2), voucher type, tran1 series code, party name and item display
                ' name. The quantity columns that follow depend on both the party mode and the
                ' unit mode.
                Qstr = "select * from(select dated,jobid,rectype,duedated,itemcode,partycode,vchcode" & fstr2 & ",vchtype,(select seriescode from tran1 as t where t.vchcode=trackfinishgoods.vchcode) as series,(select name from master1 as m where m.code=trackfinishgoods.partycode) as pname,(select " & ReportFilters(8) & " from master1 as m where m.code=trackfinishgoods.itemcode)as Iname,"
                ' In every party branch, qty1 sums method 1 lines of voucher types 11, 4 and 39,
                ' and pqty1 sums lines of any non-zero voucher type. clqty sums types 11, 4 and
                ' 39, narrowed to the chosen parties outside ALL. In All mode the m, a and s
                ' prefixed versions use v1, v2 and v3. The loop reads qty1 and pqty1 for the cells
                ' and the Tag choice, and reads opqty only for a first row's pending cell.
                If ReportFilters(3) = "ALL" Then
                    If ReportFilters(9) = "All" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as mopqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as mqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as mpqty1,"
                        ' mclqty here uses the same types as the item-wise query, but through fstr
                        ' it is also limited to lines with the outer row's first five parameter
                        ' values.
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as mclqty,"
                        Qstr = Qstr & "(select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as aopqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as aqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as apqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as aclqty,"
                        Qstr = Qstr & "(select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit, "
                        Qstr = Qstr & "(select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as sopqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as sqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as spqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as sclqty,"
                        Qstr = Qstr & "(select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "
                    ElseIf ReportFilters(9) = "Main" Then
                        ' With party ALL and unit mode Main, opqty has no fstr. It therefore sums
                        ' v1 over the item and job across every period and every parameter
                        ' combination, restricted only by record type and a non-zero voucher type.
                        Qstr = Qstr & "     (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid ) as opqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Alternate" Then
                        ' With party ALL, Alternate and Sub compute opqty from lines that share
                        ' the outer row's refcode and job id and have method 1 or 2. There is no
                        ' item, type, period or parameter test, which is why refcode is part of
                        ' the grouping below.
                        Qstr = Qstr & " (select sum(v2) from TrackFinishGoods as t where  t.method in (1,2) and   t.refcode= TrackFinishGoods.refcode and t.jobid=trackfinishgoods.jobid ) as opqty,"

                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Sub" Then
                        Qstr = Qstr & "(select sum(v3) from TrackFinishGoods as t where  t.method in (1,2) and   t.refcode= TrackFinishGoods.refcode and t.jobid=trackfinishgoods.jobid  ) as opqty,"

                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.vchtype in(11,4,39) and ip.jobid=trackfinishgoods.jobid ) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    End If
                ElseIf ReportFilters(3) = "GROUP" Then
                    If ReportFilters(9) = "All" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid  )as mopqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as mqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as mpqty1,"
                        ' The group list from filMultiparty is closed with -1 exactly as in the
                        ' outer party filter, so an empty list turns this sum into one that only a
                        ' party code of -1 could satisfy.
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as mclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as aopqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as aqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as apqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as aclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit, "
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as sopqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as sqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as spqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as sclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "
                    ElseIf ReportFilters(9) = "Main" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Alternate" Then
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Sub" Then
                        Qstr = Qstr & "(select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as opqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1)))as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    End If
                ElseIf ReportFilters(3) = "ONE" Then
                    If ReportFilters(9) = "All" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as mopqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as mqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as mpqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as mclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as aopqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as aqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as apqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as aclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit, "
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as sopqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as sqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as spqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as sclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "
                    ElseIf ReportFilters(9) = "Main" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as opqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Alternate" Then
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Sub" Then
                        Qstr = Qstr & "(select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as opqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid and ip.partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') ) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    End If
                ElseIf ReportFilters(3) = "SELECTED" Then
                    If ReportFilters(9) = "All" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as mopqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as mqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as mpqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as mclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6))as munit, "
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & " and ip.jobid=trackfinishgoods.jobid  )as aopqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as aqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as apqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as aclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit, "
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as sopqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as sqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as spqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as sclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "

                    ElseIf ReportFilters(9) = "Main" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Alternate" Then
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid  )as opqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Sub" Then
                        Qstr = Qstr & "(select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and partycode in (" & SelectedMaster(2) & ") and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    End If
                ElseIf ReportFilters(3) = "CATEGORY" Then
                    If ReportFilters(9) = "All" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as mopqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as mqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as mpqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as mclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as munit, "
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as aopqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as aqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as apqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as aclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as aunit, "
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as sopqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as sqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as spqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as sclqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as sunit "
                    ElseIf ReportFilters(9) = "Main" Then
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v1) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v1 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Alternate" Then
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v2) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v4 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    ElseIf ReportFilters(9) = "Sub" Then
                        Qstr = Qstr & "(select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid )as opqty,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.vchtype in(11,4,39) and ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid  and ip.method=1) as qty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.vchtype<>0     and ip.jobid=trackfinishgoods.jobid   and ip.jobid=trackfinishgoods.jobid) as pqty1,"
                        Qstr = Qstr & " (select sum(v3) from trackfinishgoods as ip where  ip.rectype  in (11,29,7,41,59) and ip.itemcode=trackfinishgoods.itemcode " & fstr & "  and ip.jobid=trackfinishgoods.jobid and ip.partycode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(5), 101, 0) & ")) and ip.vchtype in(11,4,39)) as clqty,"
                        Qstr = Qstr & " (select name from master1 where code in(select v8 from master1 as m where m.code=trackfinishgoods.itemcode  and m.mastertype=6)) as unit "
                    End If
                End If
                ' The outer conditions repeat those of the item-wise query: method 1, record types
                ' 11, 29, 7, 41 and 59, voucher types 11, 4 and 39, and a tran1 voucher of type 11
                ' or 39 inside the period.
                Qstr = Qstr & "  from trackfinishgoods where rectype  in (11,29,7,41,59)  and method=1  and vchtype in(11,4,39) "
                Qstr = Qstr & "  and vchcode in  (select vchcode from tran1 where vchtype in(11,39)  "
                If ReportFilters(10) = "Due" Then
                    Qstr = Qstr & " and duedated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and duedated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                Else
                    Qstr = Qstr & " and dated>=" & GetSQLDateTimeValue(CDate(ReportFilters(6)), 0, False) & "  and dated<=" & GetSQLDateTimeValue(CDate(ReportFilters(7)), 0, False) & ""
                End If
                Qstr = Qstr & "    )"
                ' The item and party clauses below are the same as in the item-wise query, so a
                ' change to either filter has to be made in both places.
                If ReportFilters(0) = "ALL" Then
                    Qstr = Qstr & ""
                ElseIf ReportFilters(0) = "GROUP" Then
                    Qstr = Qstr & "  and  itemcode in (select code from master1 where parentgrp in (" & filITGRP(ReportFilters(1)) & "-1))"
                ElseIf ReportFilters(0) = "ONE" Then
                    Qstr = Qstr & "  and itemcode = " & MasterData.MasterName2Code(ReportFilters(2), 6, 0) & ""
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Qstr = Qstr & "  and itemcode in ( " & SelectedMaster(1) & ") "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Qstr = Qstr & "  and itemcode in(select mastercode from mastercategory where catecode in (" & MasterData.MasterName2Code(ReportFilters(2), 121, 0) & "))"
                End If
                If ReportFilters(3) = "ALL" Then
                    Qstr = Qstr & ""
                ElseIf ReportFilters(3) = "GROUP" Then
                    Qstr = Qstr & "  and partycode in (select code from master1 where mastertype=2  and parentgrp in (" & filMultiparty(ReportFilters(4), False) & "-1))"
                ElseIf ReportFilters(3) = "ONE" Then
                    Qstr = Qstr & "  and partycode in (select code from master1 where  mastertype=2   and (name='" & sPartyName & "' or alias='" & sPartyName & "') )"
                ElseIf ReportFilters(3) = "SELECTED" Then
                    Qstr = Qstr & "  and partycode in (" & SelectedMaster(2) & ")"
                End If
                ' The grouping keeps voucher lines apart: srno and par1 to par5 are included, and
                ' refcode is included for the Alternate and Sub opqty. Unlike the item-wise query
                ' there is no non-zero test, so lines whose quantities are zero or NULL are listed
                ' too. Rows come back in voucher date order.
                Qstr = Qstr & " group by itemcode,jobid,rectype,vchcode,dated,duedated,partycode,srno,vchtype,par1,par2,par3,par4,par5,refcode ) as v " _
                             & " order by dated "
            End If
            lpend = 0
            cltqty = 0
            mclqty = 0
            mpqty1 = 0
            uspQty = 0
            ospqty1 = 0
            supQty = 0
            RcdReader = New ADODB.Recordset
            ' The whole result is fetched before the loop. RecordCount is needed for the
            ' percentage, and an empty result hits EOF at once, leaving only the headers and
            ' labels.
            RcdReader = QueryExecutor.RunSqlQueryReturn(Qstr, 1)
            SrNo = 1
            ' The loop stops before a row whenever AppGlobals.reportAbort is True. This method
            ' sets that flag True only at its end and never sets it False.
            While Not RcdReader.EOF
                If AppGlobals.reportAbort Then Exit While
                ' The percentage is the row number divided by the record count: with 4 rows the
                ' bar shows 25, 50, 75 and 100. CInt rounds, so row 1 of 3 gives 33.
                PrgressBar.Value = CInt((SrNo / RcdReader.RecordCount) * 100)
                SrNo = SrNo + 1
                ' Cells 0 to 20 are cleared because each row is written by position. A skipped
                ' cell, such as a NULL parameter or quantity, must not keep the previous row's
                ' text.
                ArrItem(0) = ""
                ArrItem(1) = ""
                ArrItem(2) = ""
                ArrItem(3) = ""
                ArrItem(4) = ""
                ArrItem(5) = ""
                ArrItem(6) = ""
                ArrItem(7) = ""
                ArrItem(8) = ""
                ArrItem(9) = ""
                ArrItem(10) = ""
                ArrItem(11) = ""
                ArrItem(12) = ""
                ArrItem(13) = ""
                ArrItem(14) = ""
                ArrItem(15) = ""
                ArrItem(16) = ""
                ArrItem(17) = ""
                ArrItem(18) = ""
                ArrItem(19) = ""
                ArrItem(20) = ""
                ' Per-row reset: lLen goes back to column 0 and the quantity holders go back to 0
                ' before the row is read.
                lLen = 0
                pend = 0
                apqty = 0
                speqty = 0
                upend = 0
                uspQty = 0
                supQty = 0
                apclqty = 0
                ospqty1 = 0
                ' Item-wise rows: each recordset row is one item/job group from the grouped query,
                ' already sorted by item display name.
                If ReportFilters(0) = "ALL" Or ReportFilters(0) = "GROUP" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then
                    ' A new item code opens a ListView row. A repeat of the previous code (another
                    ' job of the same item) is added into the last row instead. For example, an
                    ' item with two jobs whose mclqty values are 10 and 5 shows one row with a
                    ' main pending value of 15, and its footer slot grows by 15 in total.
                    If lkey <> RcdReader.Fields("itemcode").Value Then
                        ArrItem(lLen) = RcdReader.Fields("Iname").Value
                        lLen += 1
                        If ReportFilters(9) = "All" Then
                            ' In All mode the three quantity/unit pairs fill indexes 1 to 6. When
                            ' a quantity is NULL, both its cell and its unit cell stay empty, yet
                            ' lLen still moves by two so the next pair keeps its own columns.
                            If Not IsDBNull(RcdReader.Fields("mclqty").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mclqty").Value, 2)
                                ' An empty footer slot is first set to 0 so the addition is
                                ' numeric. The slot's text plus a Double is evaluated as a number,
                                ' and the result is stored back as text through GetDecimalString
                                ' with 2. For example, a slot holding '12.50' plus 3 adds up to
                                ' 15.5 before formatting.
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mclqty").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("munit").Value) Then ArrItem(lLen) = RcdReader.Fields("munit").Value
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                            If Not IsDBNull(RcdReader.Fields("aclqty").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("aclqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("aclqty").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("aunit").Value) Then ArrItem(lLen) = RcdReader.Fields("aunit").Value
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                            If Not IsDBNull(RcdReader.Fields("sclqty").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("sclqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("sclqty").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("sunit").Value) Then ArrItem(lLen) = RcdReader.Fields("sunit").Value
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                        Else
                            ' A single unit mode tests pqty1 for NULL but writes and totals clqty.
                            ' When pqty1 is NULL, both the quantity and unit cells stay blank and
                            ' the footer is unchanged.
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("clqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("clqty").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("unit").Value) Then ArrItem(lLen) = RcdReader.Fields("unit").Value
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                        End If
                        newitem = New System.Windows.Forms.ListViewItem(ArrItem)
                        ' Drill-down Tag. Split on ';', it gives the report key and then fields
                        ' that line up with ReportFilters indexes 0 to 11 for a one-item run:
                        ' 'ONE', an empty group, this row's item display name, and the current
                        ' filters 3 to 11. Only the first row of an item gets this Tag, and merged
                        ' jobs leave it unchanged.
                        newitem.Tag = "PendingfinishgoodsoutItemwise" & ";ONE;" & ";" & RcdReader.Fields("Iname").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";"
                        MastList.Items.Add(newitem)
                    Else
                        ' For the All layout, indexes 1, 3 and 5 are the main, alternate and sub
                        ' pending columns; otherwise index 1 is the single pending column. Unit
                        ' cells are left as they are. NULL quantities are skipped inside
                        ' AddPendingFGOutItemQty.
                        If ReportFilters(9) = "All" Then
                            Call AddPendingFGOutItemQty(MastList.Items(MastList.Items.Count - 1), Throw_Total_Footer, 1, RcdReader.Fields("mclqty").Value)
                            Call AddPendingFGOutItemQty(MastList.Items(MastList.Items.Count - 1), Throw_Total_Footer, 3, RcdReader.Fields("aclqty").Value)
                            Call AddPendingFGOutItemQty(MastList.Items(MastList.Items.Count - 1), Throw_Total_Footer, 5, RcdReader.Fields("sclqty").Value)
                        ElseIf Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                            Call AddPendingFGOutItemQty(MastList.Items(MastList.Items.Count - 1), Throw_Total_Footer, 1, RcdReader.Fields("clqty").Value)
                        End If
                    End If
                    ' The item code is remembered so that the next row with the same code is
                    ' merged into this ListView row.
                    lkey = RcdReader.Fields("itemcode").Value
                Else
                    ' Voucher-line layout, for the first row read or the first row after the item
                    ' code changes. It fills reference, date, party, parameters, quantities and
                    ' due date in header order and then picks the Tag.
                    If lkey <> RcdReader.Fields("itemcode").Value Then
                        ArrItem(lLen) = RcdReader.Fields("jobid").Value
                        lLen += 1
                        If AppGlobals.Comp_CompanyDateType = CompFinDate Then
                            ArrItem(lLen) = Convert2FinDate(CDate(RcdReader.Fields("dated").Value))
                        Else
                            ArrItem(lLen) = Format(RcdReader.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        lLen += 1
                        ArrItem(lLen) = RcdReader.Fields("pname").Value
                        lLen += 1
                        ' Parameter cells are written only when ReportFilters(11) is 'Y', matching
                        ' the headers. A NULL parameter leaves a blank cell but still advances
                        ' lLen, so later cells stay under their headers. Each code is turned into
                        ' display text by MasterParameterCode2Name.
                        If ReportFilters(11) = "Y" Then
                            If tparaConfig.SrNo = 1 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 2 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 3 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 4 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 5 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 6 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 7 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 8 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par8").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par8").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 9 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par8").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par8").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par9").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par9").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 10 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par8").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par8").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par9").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par9").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par10").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par10").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 11 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par8").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par8").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par9").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par9").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par10").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par10").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par11").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par11").Value)
                                lLen += 1
                            ElseIf tparaConfig.SrNo = 12 Then
                                If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par6").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par6").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par7").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par7").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par8").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par8").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par9").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par9").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par10").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par10").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par11").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par11").Value)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("par12").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par12").Value)
                                lLen += 1
                            End If
                        End If
                        ' Total Qty. cell: mqty1 with munit in All mode, pqty1 with unit
                        ' otherwise. Later rows of the same item use qty1 for this column instead,
                        ' so the first and later rows draw it from different sums.
                        If ReportFilters(9) = "All" Then
                            ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mqty1").Value, 2)
                            If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                            Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mqty1").Value), 2)
                            lLen += 1
                            If Not IsDBNull(RcdReader.Fields("munit").Value) Then ArrItem(lLen) = RcdReader.Fields("munit").Value
                            lLen += 1
                        Else
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("pqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("pqty1").Value), 2)
                            End If
                            lLen += 1
                            If Not IsDBNull(RcdReader.Fields("unit").Value) Then ArrItem(lLen) = RcdReader.Fields("unit").Value
                            lLen += 1
                        End If
                        ' Pending cells: All mode writes mpqty1, apqty1 and spqty1, and a single
                        ' unit mode writes opqty. Each non-NULL value is also added into the
                        ' footer slot of its own column.
                        If ReportFilters(9) = "All" Then
                            If Not IsDBNull(RcdReader.Fields("mpqty1").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mpqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mpqty1").Value), 2)
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                            If Not IsDBNull(RcdReader.Fields("apqty1").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("apqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("apqty1").Value), 2)
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                            If Not IsDBNull(RcdReader.Fields("spqty1").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("spqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("spqty1").Value), 2)
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                        Else
                            If Not IsDBNull(RcdReader.Fields("opqty").Value) Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("opqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("opqty").Value), 2)
                                lLen += 1
                            Else
                                ArrItem(lLen) = ""
                                lLen += 1
                            End If
                        End If

                        ' The due date always uses dd-MM-yyyy, regardless of the company date type
                        ' applied to the voucher date column.
                        ArrItem(lLen) = Format(RcdReader.Fields("duedated").Value, "dd-MM-yyyy")
                        lLen += 1
                        newitem = New System.Windows.Forms.ListViewItem(ArrItem)
                        ' uspQty takes the total (mqty1 or qty1) and ospqty1 the pqty1-style sum
                        ' of the same row, each falling back to 0 on NULL. Only the single-unit
                        ' Tag test below reads them.
                        uspQty = 0
                        ospqty1 = 0
                        If ReportFilters(9) = "All" Then
                            If Not IsDBNull(RcdReader.Fields("mqty1").Value) Then
                                uspQty = RcdReader.Fields("mqty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("mpqty1").Value) Then
                                ospqty1 = RcdReader.Fields("mpqty1").Value
                            End If
                        ElseIf ReportFilters(9) = "Main" Then
                            If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                uspQty = RcdReader.Fields("qty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                ospqty1 = RcdReader.Fields("pqty1").Value
                            End If
                        ElseIf ReportFilters(9) = "Alternate" Then
                            If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                uspQty = RcdReader.Fields("qty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                ospqty1 = RcdReader.Fields("pqty1").Value
                            End If
                        ElseIf ReportFilters(9) = "Sub" Then
                            If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                uspQty = RcdReader.Fields("qty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                ospqty1 = RcdReader.Fields("pqty1").Value
                            End If
                        End If
                        ' All mode gives the voucher Tag when any unit group has a pqty1-style sum
                        ' of 0, or one equal to its qty1-style sum, after each value passes
                        ' through RecalculateBalance.Num. For example, mpqty1 40 against mqty1 100
                        ' fails the main test, but apqty1 0 passes the alternate test, so the row
                        ' still gets the voucher Tag.
                        If ReportFilters(9) = "All" Then
                            If (RecalculateBalance.Num(RcdReader.Fields("mpqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("mpqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("mqty1").Value)) Or (RecalculateBalance.Num(RcdReader.Fields("apqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("apqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("aqty1").Value)) Or (RecalculateBalance.Num(RcdReader.Fields("spqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("spqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("sqty1").Value)) Then
                                ' Voucher Tag: voucher code, series code and voucher type, each
                                ' followed by ';'.
                                newitem.Tag = RcdReader.Fields("vchcode").Value & ";" & RcdReader.Fields("series").Value & ";" & RcdReader.Fields("vchtype").Value & ";"
                            Else
                                ' Parameter-detail Tag: the ...Paradet key, then party name, job
                                ' id, item name, the period dates, the item column choice, the
                                ' unit mode, the record type and par1 to par5, all separated by
                                ' ';'.
                                newitem.Tag = "PendingfinishgoodsoutItemwiseParadet" & ";" & RcdReader.Fields("pname").Value & ";" & RcdReader.Fields("jobid").Value & ";" & RcdReader.Fields("Iname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & RcdReader.Fields("rectype").Value & ";" & RcdReader.Fields("par1").Value & ";" & RcdReader.Fields("par2").Value & ";" & RcdReader.Fields("par3").Value & ";" & RcdReader.Fields("par4").Value & ";" & RcdReader.Fields("par5").Value & ";"
                            End If
                        Else
                            ' Single unit mode gives the voucher Tag when the pqty1 sum is 0 or
                            ' equals the qty1 sum. For example, qty1 100 with pqty1 100 or 0 gives
                            ' the voucher Tag, while pqty1 40 gives the parameter-detail Tag.
                            If ospqty1 = 0 Or ospqty1 = uspQty Then
                                newitem.Tag = RcdReader.Fields("vchcode").Value & ";" & RcdReader.Fields("series").Value & ";" & RcdReader.Fields("vchtype").Value & ";"
                            Else
                                newitem.Tag = "PendingfinishgoodsoutItemwiseParadet" & ";" & RcdReader.Fields("pname").Value & ";" & RcdReader.Fields("jobid").Value & ";" & RcdReader.Fields("Iname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & RcdReader.Fields("rectype").Value & ";" & RcdReader.Fields("par1").Value & ";" & RcdReader.Fields("par2").Value & ";" & RcdReader.Fields("par3").Value & ";" & RcdReader.Fields("par4").Value & ";" & RcdReader.Fields("par5").Value & ";"
                            End If
                        End If
                        MastList.Items.Add(newitem)
                    Else
                        ' Later rows of the same item take this branch when the party differs from
                        ' lPartyKey, and the Else below otherwise; both write the same cells in
                        ' the same order. lPartyKey is set only in this part, so the first later
                        ' row is compared with 0 or with the last party recorded.
                        If lPartyKey <> RcdReader.Fields("partycode").Value Then
                            ArrItem(lLen) = RcdReader.Fields("jobid").Value
                            lLen += 1
                            If AppGlobals.Comp_CompanyDateType = CompFinDate Then
                                ArrItem(lLen) = Convert2FinDate(CDate(RcdReader.Fields("dated").Value))
                            Else
                                ArrItem(lLen) = Format(RcdReader.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            lLen += 1
                            ArrItem(lLen) = RcdReader.Fields("pname").Value
                            lLen += 1
                            If ReportFilters(11) = "Y" Then
                                If tparaConfig.SrNo = 1 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 2 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 3 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 4 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 5 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo >= 6 Then
                                    For P As Integer = 1 To tparaConfig.SrNo
                                        If Not IsDBNull(RcdReader.Fields("par" & P).Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par" & P).Value)
                                        lLen += 1
                                    Next
                                End If
                            End If
                            ' Total Qty. here is mqty1 in All mode and qty1 otherwise, whereas the
                            ' first row of the item used pqty1 in a single unit mode.
                            If ReportFilters(9) = "All" Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mqty1").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("munit").Value) Then ArrItem(lLen) = RcdReader.Fields("munit").Value
                                lLen += 1
                            Else
                                If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("qty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("qty1").Value), 2)
                                End If
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("unit").Value) Then ArrItem(lLen) = RcdReader.Fields("unit").Value
                                lLen += 1
                            End If
                            If ReportFilters(9) = "All" Then
                                If Not IsDBNull(RcdReader.Fields("mpqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mpqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mpqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                                If Not IsDBNull(RcdReader.Fields("apqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("apqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("apqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                                If Not IsDBNull(RcdReader.Fields("spqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("spqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("spqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                            Else
                                ' Pending column for later rows: pqty1 in a single unit mode,
                                ' where the first row of the item showed opqty.
                                If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("pqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("pqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                            End If
                            ArrItem(lLen) = Format(RcdReader.Fields("duedated").Value, "dd-MM-yyyy")
                            lLen += 1
                        Else
                            ' Same party as the recorded one: the cell layout matches the branch
                            ' above exactly, so any column change has to be made here, above and
                            ' in the first-row branch to keep headers and footer slots aligned.
                            ArrItem(lLen) = RcdReader.Fields("jobid").Value
                            lLen += 1
                            If AppGlobals.Comp_CompanyDateType = CompFinDate Then
                                ArrItem(lLen) = Convert2FinDate(CDate(RcdReader.Fields("dated").Value))
                            Else
                                ArrItem(lLen) = Format(RcdReader.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            lLen += 1
                            ArrItem(lLen) = RcdReader.Fields("pname").Value
                            lLen += 1
                            If ReportFilters(11) = "Y" Then
                                If tparaConfig.SrNo = 1 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 2 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 3 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 4 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo = 5 Then
                                    If Not IsDBNull(RcdReader.Fields("par1").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par1").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par2").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par2").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par3").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par3").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par4").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par4").Value)
                                    lLen += 1
                                    If Not IsDBNull(RcdReader.Fields("par5").Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par5").Value)
                                    lLen += 1
                                ElseIf tparaConfig.SrNo >= 6 Then
                                    For P As Integer = 1 To tparaConfig.SrNo
                                        If Not IsDBNull(RcdReader.Fields("par" & P).Value) Then ArrItem(lLen) = MasterData.MasterParameterCode2Name(RcdReader.Fields("par" & P).Value)
                                        lLen += 1
                                    Next
                                End If
                            End If
                            If ReportFilters(9) = "All" Then
                                ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mqty1").Value, 2)
                                If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mqty1").Value), 2)
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("munit").Value) Then ArrItem(lLen) = RcdReader.Fields("munit").Value
                                lLen += 1
                            Else
                                If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("qty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("qty1").Value), 2)
                                End If
                                lLen += 1
                                If Not IsDBNull(RcdReader.Fields("unit").Value) Then ArrItem(lLen) = RcdReader.Fields("unit").Value
                                lLen += 1
                            End If
                            If ReportFilters(9) = "All" Then
                                If Not IsDBNull(RcdReader.Fields("mpqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("mpqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("mpqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                                If Not IsDBNull(RcdReader.Fields("apqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("apqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("apqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                                If Not IsDBNull(RcdReader.Fields("spqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("spqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("spqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                            Else
                                If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                    ArrItem(lLen) = GetDecimalString(RcdReader.Fields("pqty1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(lLen))) = 0 Then Throw_Total_Footer(lLen) = 0
                                    Throw_Total_Footer(lLen) = GetDecimalString(Throw_Total_Footer(lLen) + CDbl(RcdReader.Fields("pqty1").Value), 2)
                                    lLen += 1
                                Else
                                    ArrItem(lLen) = ""
                                    lLen += 1
                                End If
                            End If
                            ArrItem(lLen) = Format(RcdReader.Fields("duedated").Value, "dd-MM-yyyy")
                            lLen += 1
                        End If
                        ' The party is recorded after the cells are built, so the next later row
                        ' compares against this one.
                        lPartyKey = RcdReader.Fields("partycode").Value
                        newitem = New System.Windows.Forms.ListViewItem(ArrItem)
                        ' supQty and apclqty do for later rows what uspQty and ospqty1 do for the
                        ' first row: they hold the total and the pqty1-style sum, each 0 when
                        ' NULL.
                        supQty = 0
                        apclqty = 0
                        If ReportFilters(9) = "All" Then
                            If Not IsDBNull(RcdReader.Fields("mqty1").Value) Then
                                supQty = RcdReader.Fields("mqty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("mpqty1").Value) Then
                                apclqty = RcdReader.Fields("mpqty1").Value
                            End If
                        Else
                            If Not IsDBNull(RcdReader.Fields("qty1").Value) Then
                                supQty = RcdReader.Fields("qty1").Value
                            End If
                            If Not IsDBNull(RcdReader.Fields("pqty1").Value) Then
                                apclqty = RcdReader.Fields("pqty1").Value
                            End If
                        End If
                        ' The Tag rule is the same as for the first row of an item. All mode
                        ' checks the three unit groups through RecalculateBalance.Num; a single
                        ' unit mode compares apclqty with 0 and with supQty.
                        If ReportFilters(9) = "All" Then
                            If (RecalculateBalance.Num(RcdReader.Fields("mpqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("mpqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("mqty1").Value)) Or (RecalculateBalance.Num(RcdReader.Fields("apqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("apqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("aqty1").Value)) Or (RecalculateBalance.Num(RcdReader.Fields("spqty1").Value) = 0 Or RecalculateBalance.Num(RcdReader.Fields("spqty1").Value) = RecalculateBalance.Num(RcdReader.Fields("sqty1").Value)) Then
                                newitem.Tag = RcdReader.Fields("vchcode").Value & ";" & RcdReader.Fields("series").Value & ";" & RcdReader.Fields("vchtype").Value & ";"
                            Else
                                newitem.Tag = "PendingfinishgoodsoutItemwiseParadet" & ";" & RcdReader.Fields("pname").Value & ";" & RcdReader.Fields("jobid").Value & ";" & RcdReader.Fields("Iname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & RcdReader.Fields("rectype").Value & ";" & RcdReader.Fields("par1").Value & ";" & RcdReader.Fields("par2").Value & ";" & RcdReader.Fields("par3").Value & ";" & RcdReader.Fields("par4").Value & ";" & RcdReader.Fields("par5").Value & ";"
                            End If
                        Else
                            If apclqty = 0 Or apclqty = supQty Then
                                newitem.Tag = RcdReader.Fields("vchcode").Value & ";" & RcdReader.Fields("series").Value & ";" & RcdReader.Fields("vchtype").Value & ";"
                            Else
                                newitem.Tag = "PendingfinishgoodsoutItemwiseParadet" & ";" & RcdReader.Fields("pname").Value & ";" & RcdReader.Fields("jobid").Value & ";" & RcdReader.Fields("Iname").Value & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & RcdReader.Fields("rectype").Value & ";" & RcdReader.Fields("par1").Value & ";" & RcdReader.Fields("par2").Value & ";" & RcdReader.Fields("par3").Value & ";" & RcdReader.Fields("par4").Value & ";" & RcdReader.Fields("par5").Value & ";"
                            End If
                        End If
                        MastList.Items.Add(newitem)
                    End If
                    ' lkey is updated after every voucher-line row, so the next row with this item
                    ' code takes the later-row path.
                    lkey = RcdReader.Fields("itemcode").Value
                End If
                RcdReader.MoveNext()
            End While
            ' Exit While on abort also reaches this point, so the recordset is closed whether the
            ' loop ends at EOF or stops early.
            RcdReader.Close()
        End If
        ' This step runs on both paths. The flags are raised, the progress bar is hidden and
        ' DoEvents lets the window process pending messages so the final state is painted. With
        ' reportAbort left True, a later pass through the loop here stops at once unless other
        ' code clears the flag first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds one more job's quantity of an item into an existing ListView row and into the footer
    ''' total for the same column. Row and the array are references, so although they are passed
    ''' ByVal, the changes reach the caller's list item and footer array. Col must be an existing
    ''' subitem index; the caller passes 1, 3 or 5 for the All layout and 1 otherwise.
    ''' </summary>
    Private Sub AddPendingFGOutItemQty(ByVal Row As System.Windows.Forms.ListViewItem, ByVal Throw_Total_Footer() As String, ByVal Col As Integer, ByVal Qty As Object)
        ' A NULL quantity changes neither the cell nor the total, so a job with no value in this
        ' unit leaves the row as it was.
        If IsDBNull(Qty) Then Exit Sub
        ' A blank cell, left empty when the first job's quantity was NULL, is treated as 0 so CDbl
        ' does not throw on an empty string. For example, a blank cell plus 4 becomes 4, formatted
        ' by GetDecimalString with 2.
        If Len(Trim(Row.SubItems(Col).Text)) = 0 Then Row.SubItems(Col).Text = "0"
        Row.SubItems(Col).Text = GetDecimalString(CDbl(Row.SubItems(Col).Text) + CDbl(Qty), 2)
        ' The footer slot follows the same rule: empty becomes 0, then its text is added
        ' numerically to the quantity and stored back formatted, so the footer always equals the
        ' sum of that column's merged values.
        If Len(Trim(Throw_Total_Footer(Col))) = 0 Then Throw_Total_Footer(Col) = 0
        Throw_Total_Footer(Col) = GetDecimalString(Throw_Total_Footer(Col) + CDbl(Qty), 2)
    End Sub

End Class
