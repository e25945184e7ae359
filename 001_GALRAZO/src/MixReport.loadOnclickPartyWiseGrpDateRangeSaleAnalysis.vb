' Builds a party-wise sales analysis in a ListView with one row per subgroup under a chosen parent
' group, running one SQL query per subgroup and reading its settings by position from
' ReportFilters. It first lays out the columns and header labels for the chosen layout. It then
' walks the subgroup codes from master1, runs the aggregate query for each one, and turns each
' result row into a ListViewItem. As it goes, it adds every non-null numeric cell into the
' caller's Throw_Total_Footer at the same column index. The RefreshReport checkbox and the ByRef
' ReportReload flag make a repeat call act as a stop request instead of a rebuild, and
' AppGlobals.reportAbort, checked once per result row, ends the walk early. Every path leaves
' through ReportEnd, which sets the two AppGlobals flags to True and hides the progress bar.
Imports System.Data.SQLite
Imports GALRAZO.T1.TRAN1
Imports GALRAZO.SqlConnector
Imports BasicFunctions_vb

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position. Slot 0 is the parent group name, resolved with
    ''' MasterData.MasterName2Code(…, 1, 0). Slot 1 is a Y/N switch for the extra filter, and slot 2
    ''' is that filter's name, resolved with MasterName2Code(…, 11, 0). Slots 3 and 4 are the from
    ''' and to dates, parsed with CDate. Slots 5, 6 and 7 are Y/N switches for the Unit and quantity
    ''' columns, for the show-every-row mode, and for the voucher count columns. Slot 8 picks one of
    ''' four layouts by exact text.
    ''' </summary>
    Public Sub loadOnclickPartyWiseGrpDateRangeSaleAnalysis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' A 1-based position within the current subgroup's result set, used only to drive the
        ' progress bar. It is reset to 1 for each subgroup.
        Dim cntr As Integer
        ' Cells for one ListView row. The widest layout (Sales And Sales Return with slots 5 and 7
        ' both Y) fills indices 0 to 9, so 15 slots leave headroom. Only indices 0 to 10 are
        ' blanked per row, so a cell index above 10 would carry a value over from an earlier row.
        Dim Item_Arr(0 To 14) As String
        Dim LvItem As ListViewItem
        Dim ReportQuery As String
        ' Index of the next cell to fill. The same number indexes Throw_Total_Footer, so footer
        ' slot n always holds the running total of ListView column n. It starts at 1 for each row
        ' because cell 0 is the account name.
        Dim ColCnt As Integer
        ' Acts as a stop toggle. A call made while the checkbox is ticked and ReportReload is
        ' already True builds nothing and only raises the abort flag. Any other call builds the
        ' report and sets ReportReload so that the next ticked call takes this branch.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' These two flags get the same values that ReportEnd gives them, so stopping and
            ' finishing leave the globals alike.
            AppGlobals.tmpentercnt = True
            ' The result-row loop of a build in progress checks this flag before each row and
            ' leaves through ReportEnd when it is True.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted before
            ' control goes back to the caller.
            Application.DoEvents()
        Else
            ' Set first, before any query runs. This way a later call with RefreshReport ticked
            ' sees True and takes the stop branch, even while this build is still filling the
            ' list.
            ReportReload = True
            LableHading.Text = "Party Wise Grp Sales Analysis"
            ' Both items and columns are cleared because the column set depends on slots 5, 7 and
            ' 8 and differs between runs.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' setCaptions gets the header and footer labels and the footer array before anything
            ' else. The assignments below to Lbl_Header3, and to Lbl_Header2 when slot 1 is Y,
            ' come after it and so take effect last.
            setCaptions(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column 0 exists in every layout. The loop always writes the account name from the
            ' query's accgrp field into cell 0.
            MastList.Columns.Add("Account Name", 240, HorizontalAlignment.Left)
            ' The columns added in each branch must stay in the same order in which the row loop
            ' fills cells, because cells are placed by the running ColCnt index and not by name.
            ' With slots 5 and 7 both Y this branch gives 10 columns: Account Name, Unit, Sales
            ' Qty., Return Qty., Nett Sales Qty., Sales Amt., Return Amt., Nett Sales Amt. and the
            ' two voucher counts.
            If ReportFilters(8) = "Sales And Sales Return" Then
                ' When slot 5 is not Y the four quantity-related columns are omitted, so Sales
                ' Amt. becomes column 1 and every later column shifts left by four.
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                ' The voucher count columns always come last, so they can be switched off without
                ' moving any amount column.
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("No. of Vch (Sales)", 90, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of Vch (S Return)", 90, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(8) = "Nett Sale" Then
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                    MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("No. of Vch (Sales)", 120, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(8) = "Sales Only" Then
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                    MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("No. of Vch (Sales)", 120, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters(8) = "Sales Return Only" Then
                If ReportFilters(5) = "Y" Then
                    MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                    MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
                End If
                MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                If ReportFilters(7) = "Y" Then
                    MastList.Columns.Add("No. of Vch (S Return)", 120, HorizontalAlignment.Right)
                End If
            End If

            ' Slot 1 = "Y" is also what switches the query below to the variant that filters on
            ' slot 2, so this header appears exactly when that filter applies.
            If ReportFilters(1) = "Y" Then
                Lbl_Header2.Text = "MC Name : " & ReportFilters(2)
            End If
            ' When the company's date type equals CustomDateType, both dates go through
            ' FormatCustomDate. Otherwise they go through the fixed dd-MM-yyyy pattern. Both paths
            ' read slots 3 and 4 with CDate, so those slots must hold text CDate can parse.
            If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                Lbl_Header3.Text = "Date From : " & FormatCustomDate(CDate(ReportFilters(3))) & " To : " & FormatCustomDate(CDate(ReportFilters(4)))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If

            ' The Details view is what makes the added columns and row subitems visible as a grid.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim i As Integer
            ' Runs after every column for this layout exists. It is keyed by the same report name
            ' that the row tags below do not use, so the two strings are independent.
            set_Width_Listview("OnclickPartyWiseGrpDateRangeSaleAnalysis", MastList)

            ' Holds the subgroup codes. Its outer loop sets how many aggregate queries run: one
            ' per code.
            Dim rsSubgroupMaster As New ADODB.Recordset
            ' Selects the code of every master1 row with mastertype 2 whose parentgrp equals the
            ' code resolved from slot 0. An empty result skips the loop, and the report ends with
            ' columns but no rows.
            rsSubgroupMaster = QueryExecutor.RunSqlQueryReturn("select code from master1 where mastertype=2 and parentgrp= " & MasterData.MasterName2Code(ReportFilters(0), 1, 0), 1)

            ' Each pass handles one subgroup code, builds and runs its aggregate query, and
            ' appends at most one ListView row.
            While Not rsSubgroupMaster.EOF
                ' The two query variants have the same column list. The Y variant adds a match on
                ' the code resolved from slot 2 to every sum, every count and the outer WHERE.
                If ReportFilters(1) = "N" Then
                    ' The outer query is grouped by tran1.v1 and limited further down to a single
                    ' v1 value, so it returns one row when matching lines exist and none
                    ' otherwise. netqty and netamt are signed sums over both voucher types 9 and 3
                    ' together.
                    ReportQuery = "   SELECT tran1.v1, sum(tran2.v145) AS netqty, sum(tran2.v3) AS netamt,"
                    ' saleqty sums tran2.v145 over voucher type 9 with the sign flipped. For
                    ' example, two lines with v145 of -6 and -4 give saleqty 10. The voucher set
                    ' is tied to the outer row through t1.v1 = tran1.v1, so it is the same party
                    ' as the outer row.
                    ReportQuery = ReportQuery & "(select sum(tran2.v145 *-1) from tran2   where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleqty, "
                    ReportQuery = ReportQuery & "(select sum(tran2.v3 *-1) from tran2   where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleamt, "
                    ' salertnqty sums tran2.v145 over voucher type 3 without flipping the sign. So
                    ' in the example, a return line of 2 gives salertnqty 2, while the outer
                    ' netqty is -6 + -4 + 2 = -8.
                    ReportQuery = ReportQuery & "(select sum(tran2.v145) from tran2       where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnqty, "
                    ReportQuery = ReportQuery & "(select sum(tran2.v3) from tran2       where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnamt, "
                    ' count() returns 0, not NULL, when no voucher matches. That is why salevch
                    ' and sreturnvch can be compared with 0 directly in the filtered mode below.
                    ' These counts test t.dated on tran1, while the sums test tran2.dated.
                    ReportQuery = ReportQuery & "(select count(t.vchcode) from tran1 as t where t.v1=tran1.v1 and t.vchtype=9 and t.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " ) as salevch, "
                    ReportQuery = ReportQuery & "(select count(t.vchcode) from tran1 as t where t.v1=tran1.v1 and t.vchtype=3 and t.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " ) as sreturnvch, "
                    ' accgrp is the master1 name for the subgroup code. It fills cell 0 and is
                    ' also embedded in the row tag.
                    ReportQuery = ReportQuery + "(select name from master1 where code= tran1.v1) AS accgrp"
                    ReportQuery = ReportQuery + " FROM tran1 LEFT JOIN tran2 ON tran1.vchcode=tran2.vchcode"
                    ' The outer range is applied to tran1.dated, while each subquery applies its
                    ' own range to tran2.dated or t.dated. All of them use the same two CDate
                    ' values from slots 3 and 4, formatted by DateSerial4Sql.
                    ReportQuery = ReportQuery & " WHERE tran2.trantype = 1 and tran1.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " "
                    ' The code is concatenated directly from the current subgroup row, so the
                    ' query is rebuilt from scratch for every subgroup.
                    ReportQuery = ReportQuery + " and tran2.vchtype in (9,3) and tran1.v1 = " & rsSubgroupMaster.Fields("code").Value & ""
                    ReportQuery = ReportQuery + " GROUP BY tran1.v1 "
                Else
                    ' Same column list as the N variant. Every sum below also requires
                    ' tran2.mastercode2 to equal the code resolved from slot 2, and
                    ' MasterName2Code is called again in each place it is needed.
                    ReportQuery = "   SELECT tran1.v1, sum(tran2.v145) AS netqty, sum(tran2.v3) AS netamt,"
                    ReportQuery = ReportQuery & "(select sum(tran2.v145 *-1) from tran2   where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and   tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleqty, "
                    ReportQuery = ReportQuery & "(select sum(tran2.v3 *-1) from tran2   where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleamt, "
                    ReportQuery = ReportQuery & "(select sum(tran2.v145) from tran2       where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnqty, "
                    ReportQuery = ReportQuery & "(select sum(tran2.v3) from tran2       where  tran2.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran2.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnamt, "
                    ' The voucher counts apply the same filter through t.v2 on tran1 rather than
                    ' through tran2.mastercode2. So a voucher is counted by its header value,
                    ' while the sums use the line value.
                    ReportQuery = ReportQuery & "(select count(t.vchcode) from tran1 as t where t.v2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and t.v1=tran1.v1 and t.vchtype=9 and t.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " ) as salevch, "
                    ReportQuery = ReportQuery & "(select count(t.vchcode) from tran1 as t where t.v2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & " and t.v1=tran1.v1 and t.vchtype=3 and t.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and t.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " ) as sreturnvch, "
                    ReportQuery = ReportQuery + "(select name from master1 where code= tran1.v1) AS accgrp"
                    ReportQuery = ReportQuery + " FROM tran1 LEFT JOIN tran2 ON tran1.vchcode=tran2.vchcode"
                    ReportQuery = ReportQuery & " WHERE tran2.trantype = 1 and tran1.dated >= " & DateSerial4Sql(CDate(ReportFilters(3)), 0, False) & " and tran1.dated <= " & DateSerial4Sql(CDate(ReportFilters(4)), 0, False) & " "
                    ' The outer WHERE repeats the mastercode2 match. Without it, netqty and netamt
                    ' would include lines that the filtered subqueries leave out.
                    ReportQuery = ReportQuery + " and tran2.vchtype in (9,3) and tran1.v1 = " & rsSubgroupMaster.Fields("code").Value & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ""
                    ReportQuery = ReportQuery + " GROUP BY tran1.v1 "

                End If
                Dim rsTranGrp As ADODB.Recordset
                rsTranGrp = New ADODB.Recordset
                ' Opened with the same second argument of 1 as the subgroup query. The loop below
                ' relies on its EOF, MoveNext and RecordCount.
                rsTranGrp = QueryExecutor.RunSqlQueryReturn(ReportQuery, 1)
                ' Restarting at 1 here makes the bar start again for each subgroup instead of
                ' tracking the whole report.
                cntr = 1
                While Not rsTranGrp.EOF
                    ' The flag is read once per result row. Every exit from this method leaves it
                    ' True, so it must be False when the loop starts for any rows to be listed.
                    If AppGlobals.reportAbort = True Then
                        rsTranGrp.Close()
                        rsSubgroupMaster.Close()
                        ' Both open recordsets are closed first because the jump skips the normal
                        ' Close calls after the loops. Rows already added stay in the list, and
                        ' footer totals keep what was added so far.
                        GoTo ReportEnd
                    Else
                        ' Percentage of rows handled so far. Because each query returns at most
                        ' one row, this is 1 / 1 * 100 = 100 on the only pass, so the bar shows
                        ' 100 for every subgroup that has data.
                        PrgressBar.Value = cntr / rsTranGrp.RecordCount * 100
                        cntr = cntr + 1
                        ' Cells 0 to 10 are blanked so that a layout with fewer columns does not
                        ' show values left over from an earlier row.
                        Item_Arr(0) = ""
                        Item_Arr(1) = ""
                        Item_Arr(2) = ""
                        Item_Arr(3) = ""
                        Item_Arr(4) = ""
                        Item_Arr(5) = ""
                        Item_Arr(6) = ""
                        Item_Arr(7) = ""
                        Item_Arr(8) = ""
                        Item_Arr(9) = ""
                        Item_Arr(10) = ""
                        ' Cell 0 is set separately from accgrp, so per-field filling always starts
                        ' at column 1.
                        ColCnt = 1
                        ' With slot 6 = "Y", every row the query returns is listed, even when both
                        ' voucher counts are 0. The else branch further down lists a row only when
                        ' the relevant count is nonzero.
                        If ReportFilters(6) = "Y" Then
                            Item_Arr(0) = rsTranGrp.Fields("accgrp").Value
                            If ReportFilters(8) = "Sales And Sales Return" Then
                                If ReportFilters(5) = "Y" Then
                                    ' The Unit cell holds the fixed text "Unit" and adds nothing
                                    ' to the footer. It still advances ColCnt, which keeps the
                                    ' quantity cells under their captions.
                                    Item_Arr(ColCnt) = "Unit"
                                    ColCnt = ColCnt + 1
                                    ' A NULL sum means there are no matching lines of that voucher
                                    ' type. The cell then shows Val2(0, 2), and the footer slot is
                                    ' left unchanged.
                                    If Not IsDBNull(rsTranGrp.Fields("saleqty").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleqty").Value, 2)
                                        ' Footer slots arrive as strings and may be blank. A blank
                                        ' slot is set to 0 before adding, so CDbl never sees an
                                        ' empty string. For example, a blank slot followed by
                                        ' saleqty 10 and then 5 ends up as the Val2 result of 15.
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        ' The running total is stored back into the string array
                                        ' after Val2(…, 2), so each addition re-reads the previous
                                        ' total through CDbl.
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    If Not IsDBNull(rsTranGrp.Fields("salertnqty").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' Net quantity is shown as a magnitude. Using the earlier
                                    ' example, netqty -8 is multiplied by -1 and shown as 8, and 8
                                    ' is added to the footer. A positive netqty is shown and added
                                    ' as is.
                                    If Not IsDBNull(rsTranGrp.Fields("netqty").Value) Then
                                        If rsTranGrp.Fields("netqty").Value < 0 Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        ' A NULL netqty stores the plain value 0 here, not the
                                        ' result of Val2(0, 2) used by the other missing cells.
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' This is the first cell after the quantity block. It lands in
                                ' column 1 when slot 5 is not Y, and in column 5 when it is Y,
                                ' which matches the captions added above.
                                If Not IsDBNull(rsTranGrp.Fields("saleamt").Value) Then
                                    Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                        Throw_Total_Footer(ColCnt) = 0
                                    End If
                                    Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleamt").Value), 2)
                                    ColCnt = ColCnt + 1
                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If

                                ' Return amounts are the unflipped tran2.v3 sum for voucher type
                                ' 3, summed as they come from the query.
                                If Not IsDBNull(rsTranGrp.Fields("salertnamt").Value) Then
                                    Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                        Throw_Total_Footer(ColCnt) = 0
                                    End If
                                    Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnamt").Value), 2)
                                    ColCnt = ColCnt + 1
                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If
                                ' Like net quantity, net amount is shown as a magnitude. A netamt
                                ' of -1500 is shown and totalled as 1500, so the footer holds the
                                ' sum of magnitudes and not a signed net.
                                If Not IsDBNull(rsTranGrp.Fields("netamt").Value) Then
                                    If rsTranGrp.Fields("netamt").Value < 0 Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If

                                ' The voucher counts are placed into the cell as returned, without
                                ' Val2. The footer addition still goes through Val2(…, 2), the
                                ' same as the amount cells.
                                If ReportFilters(7) = "Y" Then
                                    If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                        Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' Its footer slot is the one right after the sales count. With
                                    ' slots 5 and 7 both Y, these are slots 8 and 9.
                                    If Not IsDBNull(rsTranGrp.Fields("sreturnvch").Value) Then
                                        Item_Arr(ColCnt) = rsTranGrp.Fields("sreturnvch").Value
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("sreturnvch").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                            ElseIf ReportFilters(8) = "Nett Sale" Then
                                If ReportFilters(5) = "Y" Then
                                    Item_Arr(ColCnt) = "Unit"
                                    ColCnt = ColCnt + 1
                                    ' Same magnitude rule as in the combined layout. A negative
                                    ' netqty is flipped before display and before it is added to
                                    ' the footer.
                                    If Not IsDBNull(rsTranGrp.Fields("netqty").Value) Then
                                        If rsTranGrp.Fields("netqty").Value < 0 Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' The net amount lands in column 1, or column 3 when the Unit and
                                ' quantity cells are present.
                                If Not IsDBNull(rsTranGrp.Fields("netamt").Value) Then
                                    If rsTranGrp.Fields("netamt").Value < 0 Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value * -1, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value * -1), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If
                                ' Only the sales voucher count is shown in this layout. sreturnvch
                                ' is computed by the query but not used here.
                                If ReportFilters(7) = "Y" Then
                                    If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                        Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If
                            ElseIf ReportFilters(8) = "Sales Only" Then
                                If ReportFilters(5) = "Y" Then
                                    Item_Arr(ColCnt) = "Unit"
                                    ColCnt = ColCnt + 1
                                    If Not IsDBNull(rsTranGrp.Fields("saleqty").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' saleamt is already positive for ordinary sales because the query
                                ' negates tran2.v3. It is added to the footer without a sign test.
                                If Not IsDBNull(rsTranGrp.Fields("saleamt").Value) Then
                                    Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                        Throw_Total_Footer(ColCnt) = 0
                                    End If
                                    Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleamt").Value), 2)
                                    ColCnt = ColCnt + 1
                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If


                                If ReportFilters(7) = "Y" Then
                                    If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                        Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If
                            ElseIf ReportFilters(8) = "Sales Return Only" Then
                                If ReportFilters(5) = "Y" Then
                                    Item_Arr(ColCnt) = "Unit"
                                    ColCnt = ColCnt + 1
                                    If Not IsDBNull(rsTranGrp.Fields("salertnqty").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnqty").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnqty").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If

                                ' salertnamt is the unflipped sum and is shown and totalled with
                                ' whatever sign the query returns.
                                If Not IsDBNull(rsTranGrp.Fields("salertnamt").Value) Then
                                    Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                        Throw_Total_Footer(ColCnt) = 0
                                    End If
                                    Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnamt").Value), 2)
                                    ColCnt = ColCnt + 1
                                Else
                                    Item_Arr(ColCnt) = Val2((0), 2)
                                    ColCnt = ColCnt + 1
                                End If


                                If ReportFilters(7) = "Y" Then
                                    If Not IsDBNull(rsTranGrp.Fields("sreturnvch").Value) Then
                                        Item_Arr(ColCnt) = rsTranGrp.Fields("sreturnvch").Value
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("sreturnvch").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                End If
                            End If
                            ' The item takes all 15 strings. Entries beyond the number of columns
                            ' are stored as subitems but are not shown.
                            LvItem = New ListViewItem(Item_Arr)
                            ' The tag is a semicolon list. It holds a report key, this row's
                            ' account name in the place of slot 0, and then slots 1 onward, each
                            ' followed by ";". For example, nine filters give the key, the name
                            ' and eight more values, ending with a trailing ";".
                            LvItem.Tag = "OnclickPartyWiseTransSaleAnalysis;" & rsTranGrp.Fields("accgrp").Value & ";"
                            Dim jj As Integer = ReportFilters.Count - 1
                            ' The loop starts at 1 because slot 0, the group name, has already
                            ' been replaced by the row's account name.
                            For i = 1 To jj
                                LvItem.Tag = LvItem.Tag & ReportFilters(i) & ";"
                            Next
                            MastList.Items.Add(LvItem)
                        Else
                            ' The combined and net layouts accept a row when either count is
                            ' nonzero. The Sales Only and Sales Return Only layouts are tested
                            ' separately below with their own count.
                            If (rsTranGrp.Fields("salevch").Value <> 0 Or rsTranGrp.Fields("sreturnvch").Value <> 0) Then
                                If ReportFilters(8) = "Sales And Sales Return" Then
                                    ' Cell 0 is set inside each layout branch here, unlike the
                                    ' show-every-row path, so a row rejected by the count test
                                    ' leaves cell 0 blank.
                                    Item_Arr(0) = rsTranGrp.Fields("accgrp").Value
                                    If ReportFilters(5) = "Y" Then
                                        Item_Arr(ColCnt) = "Unit"
                                        ColCnt = ColCnt + 1
                                        ' From here to the tag, the cells are filled exactly as in
                                        ' the show-every-row path for this layout. Any change to
                                        ' one path's cell order has to be made in both.
                                        If Not IsDBNull(rsTranGrp.Fields("saleqty").Value) Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                        If Not IsDBNull(rsTranGrp.Fields("salertnqty").Value) Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                        ' Same magnitude rule for net quantity: the sign is
                                        ' dropped before display and before the footer addition.
                                        If Not IsDBNull(rsTranGrp.Fields("netqty").Value) Then
                                            If rsTranGrp.Fields("netqty").Value < 0 Then
                                                Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                    Throw_Total_Footer(ColCnt) = 0
                                                End If
                                                Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                    Throw_Total_Footer(ColCnt) = 0
                                                End If
                                                Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    If Not IsDBNull(rsTranGrp.Fields("saleamt").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    If Not IsDBNull(rsTranGrp.Fields("salertnamt").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' Same magnitude rule for net amount as in the other layouts.
                                    If Not IsDBNull(rsTranGrp.Fields("netamt").Value) Then
                                        If rsTranGrp.Fields("netamt").Value < 0 Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' The two count cells are filled only when slot 7 is Y, which
                                    ' matches the two optional columns added for this layout.
                                    If ReportFilters(7) = "Y" Then
                                        If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                            Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = (0)
                                            ColCnt = ColCnt + 1
                                        End If
                                        If Not IsDBNull(rsTranGrp.Fields("sreturnvch").Value) Then
                                            Item_Arr(ColCnt) = rsTranGrp.Fields("sreturnvch").Value
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("sreturnvch").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = (0)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' Each layout branch creates and adds its own item. Because
                                    ' slot 8 matches at most one layout, each result row adds at
                                    ' most one item across the blocks below.
                                    LvItem = New ListViewItem(Item_Arr)
                                    LvItem.Tag = "OnclickPartyWiseTransSaleAnalysis;" & rsTranGrp.Fields("accgrp").Value & ";"
                                    Dim jj As Integer = ReportFilters.Count - 1
                                    For i = 1 To jj
                                        LvItem.Tag = LvItem.Tag & ReportFilters(i) & ";"
                                    Next
                                    MastList.Items.Add(LvItem)
                                ElseIf ReportFilters(8) = "Nett Sale" Then
                                    Item_Arr(0) = rsTranGrp.Fields("accgrp").Value
                                    If ReportFilters(5) = "Y" Then
                                        Item_Arr(ColCnt) = "Unit"
                                        ColCnt = ColCnt + 1
                                        ' A NULL netqty gives Val2(0, 2) here, while the
                                        ' show-every-row Nett Sale path does the same. Only the
                                        ' combined layout's show-every-row path stores a plain 0.
                                        If Not IsDBNull(rsTranGrp.Fields("netqty").Value) Then
                                            If rsTranGrp.Fields("netqty").Value < 0 Then
                                                Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value * -1, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                    Throw_Total_Footer(ColCnt) = 0
                                                End If
                                                Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value * -1), 2)
                                                ColCnt = ColCnt + 1
                                            Else
                                                Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netqty").Value, 2)
                                                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                    Throw_Total_Footer(ColCnt) = 0
                                                End If
                                                Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netqty").Value), 2)
                                                ColCnt = ColCnt + 1
                                            End If
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' Same magnitude rule for net amount, added into the footer
                                    ' slot right after the optional quantity cells.
                                    If Not IsDBNull(rsTranGrp.Fields("netamt").Value) Then
                                        If rsTranGrp.Fields("netamt").Value < 0 Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value * -1, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value * -1), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("netamt").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("netamt").Value), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' Only the sales count is shown in this layout, as in its
                                    ' column setup.
                                    If ReportFilters(7) = "Y" Then
                                        If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                            Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = (0)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' The tag is built the same way as in the other branches, so
                                    ' every listed row carries the same filter layout in its tag.
                                    LvItem = New ListViewItem(Item_Arr)
                                    LvItem.Tag = "OnclickPartyWiseTransSaleAnalysis;" & rsTranGrp.Fields("accgrp").Value & ";"
                                    Dim jj As Integer = ReportFilters.Count - 1
                                    For i = 1 To jj
                                        LvItem.Tag = LvItem.Tag & ReportFilters(i) & ";"
                                    Next
                                    MastList.Items.Add(LvItem)
                                End If
                            End If
                            ' Sales Only needs at least one type 9 voucher for the party. A row
                            ' with only returns is skipped.
                            If rsTranGrp.Fields("salevch").Value <> 0 Then
                                If (ReportFilters(8) = "Sales Only") Then
                                    ' ColCnt is still 1 at this point, because no earlier block in
                                    ' this pass matched the Sales Only layout and advanced it.
                                    Item_Arr(0) = rsTranGrp.Fields("accgrp").Value
                                    If ReportFilters(5) = "Y" Then
                                        Item_Arr(ColCnt) = "Unit"
                                        ColCnt = ColCnt + 1
                                        If Not IsDBNull(rsTranGrp.Fields("saleqty").Value) Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' A NULL saleamt stores a plain 0 here, while the
                                    ' show-every-row Sales Only path uses Val2(0, 2).
                                    If Not IsDBNull(rsTranGrp.Fields("saleamt").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("saleamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("saleamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = (0)
                                        ColCnt = ColCnt + 1
                                    End If
                                    ' The sales count is necessarily nonzero in this block, so the
                                    ' cell and footer always receive a positive count.
                                    If ReportFilters(7) = "Y" Then
                                        If Not IsDBNull(rsTranGrp.Fields("salevch").Value) Then
                                            Item_Arr(ColCnt) = rsTranGrp.Fields("salevch").Value
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salevch").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = (0)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' This is the only place in filtered mode that adds a Sales
                                    ' Only row.
                                    LvItem = New ListViewItem(Item_Arr)
                                    LvItem.Tag = "OnclickPartyWiseTransSaleAnalysis;" & rsTranGrp.Fields("accgrp").Value & ";"
                                    Dim jj As Integer = ReportFilters.Count - 1
                                    For i = 1 To jj
                                        LvItem.Tag = LvItem.Tag & ReportFilters(i) & ";"
                                    Next
                                    MastList.Items.Add(LvItem)
                                End If
                            End If
                            ' Sales Return Only needs at least one type 3 voucher for the party. A
                            ' row with only sales is skipped.
                            If rsTranGrp.Fields("sreturnvch").Value <> 0 Then
                                If (ReportFilters(8) = "Sales Return Only") Then
                                    ' As with Sales Only, no earlier block has advanced ColCnt for
                                    ' this layout, so the cells start at column 1.
                                    Item_Arr(0) = rsTranGrp.Fields("accgrp").Value
                                    If ReportFilters(5) = "Y" Then
                                        Item_Arr(ColCnt) = "Unit"
                                        ColCnt = ColCnt + 1
                                        If Not IsDBNull(rsTranGrp.Fields("salertnqty").Value) Then
                                            Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnqty").Value, 2)
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnqty").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = Val2((0), 2)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If

                                    ' Return amounts keep the sign returned by the query, so the
                                    ' footer sums them as they are.
                                    If Not IsDBNull(rsTranGrp.Fields("salertnamt").Value) Then
                                        Item_Arr(ColCnt) = Val2(rsTranGrp.Fields("salertnamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                            Throw_Total_Footer(ColCnt) = 0
                                        End If
                                        Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("salertnamt").Value), 2)
                                        ColCnt = ColCnt + 1
                                    Else
                                        Item_Arr(ColCnt) = Val2((0), 2)
                                        ColCnt = ColCnt + 1
                                    End If

                                    ' The return count is nonzero in this block, so the count cell
                                    ' and its footer slot always receive a positive value.
                                    If ReportFilters(7) = "Y" Then
                                        If Not IsDBNull(rsTranGrp.Fields("sreturnvch").Value) Then
                                            Item_Arr(ColCnt) = rsTranGrp.Fields("sreturnvch").Value
                                            If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                                                Throw_Total_Footer(ColCnt) = 0
                                            End If
                                            Throw_Total_Footer(ColCnt) = Val2(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(rsTranGrp.Fields("sreturnvch").Value), 2)
                                            ColCnt = ColCnt + 1
                                        Else
                                            Item_Arr(ColCnt) = (0)
                                            ColCnt = ColCnt + 1
                                        End If
                                    End If
                                    ' This is the only place in filtered mode that adds a Sales
                                    ' Return Only row.
                                    LvItem = New ListViewItem(Item_Arr)
                                    LvItem.Tag = "OnclickPartyWiseTransSaleAnalysis;" & rsTranGrp.Fields("accgrp").Value & ";"
                                    Dim jj As Integer = ReportFilters.Count - 1
                                    For i = 1 To jj
                                        LvItem.Tag = LvItem.Tag & ReportFilters(i) & ";"
                                    Next
                                    MastList.Items.Add(LvItem)
                                End If
                            End If
                        End If
                        ' Advances only on the normal path. The abort path leaves the loop through
                        ' ReportEnd instead.
                        rsTranGrp.MoveNext()
                    End If
                End While
                ' Each subgroup's recordset is closed before the next query runs, so at most two
                ' recordsets are open at any time.
                rsTranGrp.Close()
                ' Moves on to the next subgroup code. The next pass rebuilds the query text and
                ' resets cntr.
                rsSubgroupMaster.MoveNext()
            End While
            ' Closed only after all subgroups are done. The abort path closes it itself before
            ' jumping.
            rsSubgroupMaster.Close()
        End If
' Shared exit for the stop branch, a normal finish and an abort. All three leave the same global
' flags and hide the progress bar.
ReportEnd:
        ' Set on every exit. The stop branch and this label give the flag the same value.
        AppGlobals.tmpentercnt = True
        ' Left True on every exit. Any later build must have it cleared before its row loop, or it
        ' stops at the first result row.
        AppGlobals.reportAbort = True
        ' The bar is only hidden here. Its Value is left at whatever the last row set.
        PrgressBar.Visible = False
        ' Lets the hide and the final list contents repaint before the method returns to its
        ' caller.
        Application.DoEvents()
    End Sub

End Class
