' Builds a sales analysis for a date range, grouped by the parent group of each account, and shows
' it in a WinForms ListView. The single method reads its options from positions 0 to 7 of
' ReportFilters and adds a column set that matches the chosen mode. It then builds one of two SQL
' strings, with or without a filter on a master code resolved from a name, runs it through
' QueryExecutor and walks the returned ADODB recordset. For each record it fills a string array in
' the same order as the columns and adds running totals into the caller's Throw_Total_Footer array
' at the same column index. Each row gets a semicolon-separated tag holding the group name and all
' filter values. The shared AppGlobals.gv flags reportAbort and tmpentercnt can stop the loop
' early, and both are set True on every exit.
Imports System.Math
Imports Bl
Imports BL.BLL
Imports ADODB
Imports DBO
Imports System.IO.File
Imports System.Globalization.CultureInfo
Imports DENLib.connection
Imports System.Windows.Forms.DialogResult
Imports System.Runtime.InteropServices
Partial Public Class MixReport


    ''' <summary>
    ''' Fills MastList and the header labels from the filter list. The filter positions used are: 0
    ''' (Y/N, filter by a master named in 1), 2 and 3 (from and to dates, parsed with CDate), 4 (Y
    ''' adds unit and quantity columns), 5 (Y lists every group, otherwise only groups with
    ''' vouchers), 6 (Y adds voucher-count columns) and 7 (the mode string). Throw_Total_Footer is
    ''' indexed by column position and receives running totals as formatted strings. ReportReload is
    ''' ByRef so the caller sees that it was set.
    ''' </summary>
    Public Sub loadPartyWiseGrpDateRangeSaleAnalysis(ByRef LableHading As Label, _
                                 ByRef PrgressBar As ProgressBar, _
                                 ByRef MastList As ListView, _
                                 ByRef ReportFilters As ArrayList, _
                                 ByRef Throw_Total_Footer() As String, _
                                 ByRef Lbl_Header2 As Label, _
                                 ByRef Lbl_Header3 As Label, _
                                 ByRef Lbl_Header4 As Label, _
                                 ByRef Lbl_Header5 As Label, _
                                 ByRef Lbl_Footer1 As Label, _
                                 ByRef Lbl_Footer2 As Label, _
                                 ByRef Lbl_Footer3 As Label, _
                                 ByRef Lbl_Footer4 As Label, _
                                 ByRef SelectedMaster() As String, _
                                 ByRef RefreshReport As CheckBox, _
                                 ByRef ReportReload As Boolean)
        ' Counts records read so far, starting at 1, and drives the progress bar percentage.
        Dim RowCounter As Long


        ' When the refresh box is ticked and a load has already been flagged, the method stops
        ' here: it sets the same flags as a finished run, hides the progress bar and returns
        ' without touching the list. In every other case ReportReload is set True, so a later call
        ' with the box ticked takes this early exit.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.gv.tmpentercnt = True
            AppGlobals.gv.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control returns to the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Item Wise Grp Sales Analysis"
        ' Both items and columns are cleared because the column set depends on the mode and option
        ' flags, and columns left from an earlier run would shift every value one or more places.
        MastList.Items.Clear()
        MastList.Columns.Clear()

        MastList.Refresh()

        ' Runs before any totals are added. The loop below treats a blank footer slot as zero, so
        ' the totals start from whatever this call leaves in Throw_Total_Footer.
        Call ResetReportFields(Lbl_Header2, _
                                           Lbl_Header3, _
                                 Lbl_Header4, _
                                 Lbl_Header5, _
                                 Lbl_Footer1, _
                                 Lbl_Footer2, _
                                 Lbl_Footer3, _
                                 Lbl_Footer4, _
                                Throw_Total_Footer)

        ' Column 0 is the group name in every mode. This is why the value index in the loop starts
        ' at 1.
        MastList.Columns.Add("Account Group Name", 240, HorizontalAlignment.Left)


        ' Each mode adds its columns in a fixed order, and the matching branch in the loop writes
        ' its values in that same order. A column added, removed or moved here must be changed the
        ' same way in both loop branches, or the values and footer totals land under the wrong
        ' headings. If position 7 matches no mode, only the group name column exists.
        If ReportFilters.Item(7) = "Sales And Sales Return" Then

            ' With the unit option, this mode has ten columns, positions 0 to 9: name, Unit, three
            ' quantities, three amounts and two voucher counts.
            If ReportFilters.Item(4) = "Y" Then

                MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)

            End If

            MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)


            ' The voucher-count columns always come last, after the amount columns.
            If ReportFilters.Item(6) = "Y" Then

                MastList.Columns.Add("No. of Vch (Sales)", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of Vch (S Return)", 90, HorizontalAlignment.Right)

            End If

        ElseIf ReportFilters.Item(7) = "Nett Sale" Then


            ' Nett Sale shows a single quantity and a single amount, built from the summed nqty
            ' and namt rather than from the separate sale and return sums.
            If ReportFilters.Item(4) = "Y" Then

                MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)


            End If

            MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)

            If ReportFilters.Item(6) = "Y" Then

                MastList.Columns.Add("No. of Vch (Sales)", 120, HorizontalAlignment.Right)


            End If

        ElseIf ReportFilters.Item(7) = "Sales Only" Then

            ' Sales Only uses the sqty, samt and svch fields. Sales Return Only below uses srqty,
            ' sramt and srvch in the same layout.
            If ReportFilters.Item(4) = "Y" Then

                MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)

                MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)

            End If

            MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)

            If ReportFilters.Item(6) = "Y" Then

                MastList.Columns.Add("No. of Vch (Sales)", 120, HorizontalAlignment.Right)

            End If

        ElseIf ReportFilters.Item(7) = "Sales Return Only" Then


            ' Like Sales Only, this mode ends up with at most five columns: name, Unit, quantity,
            ' amount and voucher count.
            If ReportFilters.Item(4) = "Y" Then

                MastList.Columns.Add("Unit", 60, HorizontalAlignment.Left)
                MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)

            End If

            MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)

            If ReportFilters.Item(6) = "Y" Then

                MastList.Columns.Add("No. of Vch (S Return)", 120, HorizontalAlignment.Right)


            End If


        End If



        ' The master name in position 1 is shown only when the filter flag is Y. Otherwise
        ' Lbl_Header2 keeps the text that ResetReportFields left in it.
        If ReportFilters.Item(0) = "Y" Then
            Lbl_Header2.Text = "MC Name : " & ReportFilters.Item(1)
        End If
        ' The company's date setting picks the format. A normal date type goes through dateNormal,
        ' and any other type uses a fixed day-month-year pattern. Both format the same CDate
        ' values that the query uses.
        If AppGlobals.gv.Comp_CompanyDateType = DateTypeNormal Then
            Lbl_Header3.Text = "Date From : " & dateNormal(CDate(ReportFilters.Item(2))) & " To : " & dateNormal(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header3.Text = "Date From : " & Microsoft.VisualBasic.Strings.Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Microsoft.VisualBasic.Strings.Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If


        MastList.View = View.Details
        MastList.GridLines = True

        MastList.FullRowSelect = True


        ' Holds positions 0 to 14. The widest layout fills positions 0 to 9, so there is spare
        ' room.
        Dim Fields_Value(14) As String
        Dim ListItem As ListViewItem
        Dim Query As String
        Dim rs As Recordset
        Dim Field_Index As Integer
        ' Called only after the mode-specific columns exist, so it works on the final column set.
        ' The name string passed in is the key for this report.
        Call FieldsWidthAdjustment("PartyWiseGrpDateRangeSaleAnalysis", MastList)

        ' With no master filter, each SQL subquery is restricted only by the date range and the
        ' voucher's v1 account.
        If ReportFilters.Item(0) = "N" Then
            ' The outer query adds up the per-account figures from the inner query for each parent
            ' group name (accgrp). Two accounts under the same parent group therefore give one
            ' report row whose values are the sums of both.
            Query = " SELECT  sum(netqty) as nqty ,sum(netamt) as namt,sum(saleqty) as sqty,sum(saleamt) as samt,sum(salertnqty) as srqty,sum(salertnamt) as sramt,sum(salevch) as svch,sum(sreturnvch) as srvch,accgrp"
            ' The inner query produces one row per tran1.v1. netqty and netamt sum v145 and v3
            ' over the joined tran2 lines of both voucher types, so sales and returns are combined
            ' into one net figure.
            Query += " from(  SELECT tran1.v1, sum(tran2.v145) AS netqty, sum(tran2.v3) AS netamt,"
            ' The sale quantity is negated inside the sum. For example, two matching lines with
            ' v145 of -5 and -3 give saleqty 8. Only lines whose voucher has vchtype 9 and the
            ' same v1 are counted.
            Query += "(select sum(tran2.v145 *-1) from tran2   where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleqty, "
            Query += "(select sum(tran2.v3 *-1) from tran2   where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleamt, "
            ' The return sums for vchtype 3 are not negated, unlike the sale sums above. If a
            ' subquery finds no lines, it gives NULL, and the loop then shows zero.
            Query += "(select sum(tran2.v145) from tran2       where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnqty, "
            Query += "(select sum(tran2.v3) from tran2       where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnamt, "
            ' The voucher counts come from tran1 alone and are filtered on tran1's own date. They
            ' count vouchers, not lines: a voucher with four lines adds 1.
            Query += "(select count(t.vchcode) from tran1 as t where t.v1=tran1.v1 and t.vchtype=9 and t.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " ) as salevch, "
            Query += "(select count(t.vchcode) from tran1 as t where t.v1=tran1.v1 and t.vchtype=3 and t.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " ) as sreturnvch, "

            ' Two steps through master1 are needed. The first finds the account row for v1, and
            ' the second finds the name of its parentgrp row. Accounts whose parent lookup finds
            ' nothing get a NULL accgrp and are grouped together.
            Query += "(select name from master1 where code=(select parentgrp from master1 where code= tran1.v1)) AS accgrp"

            ' The WHERE clause tests tran2 columns, so tran1 rows with no matching tran2 line are
            ' left out even though the join is a LEFT JOIN.
            Query += " FROM tran1 LEFT JOIN tran2 ON tran1.vchcode=tran2.vchcode"
            Query += " WHERE tran2.trantype = 1 and tran1.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran1.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " "
            ' Only lines of vchtype 9 and 3 feed netqty and netamt, which keeps other voucher
            ' types out of the net figures.
            Query += " and tran2.vchtype in (9,3)"

            ' The inner grouping must be by v1, because each correlated subquery refers to
            ' tran1.v1.
            Query += " GROUP BY tran1.v1  order by tran1.v1 "
            Query += "  ) as v group by accgrp"

        Else

            ' Has the same shape and column aliases as the unfiltered query, so the loop reads
            ' both alike. The only difference is the extra master-code condition in each part.
            Query = " SELECT  sum(netqty) as nqty ,sum(netamt) as namt,sum(saleqty) as sqty,sum(saleamt) as samt,sum(salertnqty) as srqty,sum(salertnamt) as sramt,sum(salevch) as svch,sum(sreturnvch) as srvch,accgrp"
            Query += " from(  SELECT tran1.v1, sum(tran2.v145) AS netqty, sum(tran2.v3) AS netamt,"
            ' The master name from position 1 is turned into a code by MasterData.MasterName2Code,
            ' and tran2.mastercode2 must equal it. The lookup is called again for each condition,
            ' so the same name is resolved several times per query.
            Query += "(select sum(tran2.v145 *-1) from tran2   where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and   tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleqty, "
            Query += "(select sum(tran2.v3 *-1) from tran2   where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=9 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as saleamt, "
            Query += "(select sum(tran2.v145) from tran2       where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnqty, "
            Query += "(select sum(tran2.v3) from tran2       where  tran2.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran2.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and  tran2.vchcode in (select t1.vchcode from tran1 as t1 where t1.vchtype=3 and t1.v1 =tran1.v1  ) and tran2.trantype=1   ) as salertnamt, "
            ' The voucher counts filter on tran1.v2, while the quantity and amount parts filter on
            ' tran2.mastercode2, so the counts and the sums are restricted through different
            ' columns.
            Query += "(select count(t.vchcode) from tran1 as t where t.v2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and t.v1=tran1.v1 and t.vchtype=9 and t.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " ) as salevch, "
            Query += "(select count(t.vchcode) from tran1 as t where t.v2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & " and t.v1=tran1.v1 and t.vchtype=3 and t.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and t.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " ) as sreturnvch, "


            Query += "(select name from master1 where code=(select parentgrp from master1 where code= tran1.v1)) AS accgrp"

            Query += " FROM tran1 LEFT JOIN tran2 ON tran1.vchcode=tran2.vchcode"
            Query += " WHERE tran2.trantype = 1 and tran1.dated >= " & Date_Code(CDate(ReportFilters.Item(2)), 0, False) & " and tran1.dated <= " & Date_Code(CDate(ReportFilters.Item(3)), 0, False) & " "
            ' The same condition on the main lines decides which accounts appear at all. An
            ' account with no lines for that master has no inner row, even if its subqueries would
            ' find something.
            Query += " and tran2.vchtype in (9,3) and tran2.mastercode2 = " & MasterData.MasterName2Code(ReportFilters.Item(1), 11, 0) & ""
            Query += " GROUP BY tran1.v1 order by tran1.v1 "
            Query += "  ) as v group by accgrp"

        End If

        rs = New Recordset

        ' The new Recordset created on the line above is replaced at once by the one this call
        ' returns.
        rs = QueryExecutor.RunSqlQueryReturn(Query, 1)
        ' Starts at 1 so the first record already shows progress. With 4 records the bar moves 25,
        ' 50, 75, 100.
        RowCounter = 1
        ' If the recordset is empty, the loop body never runs, so the percentage division is never
        ' reached.
        Do Until rs.EOF


            ' A run that starts with reportAbort already True adds no rows. This method sets the
            ' flag True on both of its exits.
            If AppGlobals.gv.reportAbort = True Then
                Exit Do
            End If


            ' RowCounter / RecordCount * 100. For example, record 3 of 8 gives 37.5, which is set
            ' as the bar value.
            PrgressBar.Value = RowCounter / rs.RecordCount * 100
            RowCounter = RowCounter + 1
            ' Positions 0 to 10 are blanked for each record, so values from the previous group do
            ' not show in columns the current mode leaves unwritten.
            Fields_Value(0) = ""
            Fields_Value(1) = ""
            Fields_Value(2) = ""
            Fields_Value(3) = ""
            Fields_Value(4) = ""
            Fields_Value(5) = ""
            Fields_Value(6) = ""
            Fields_Value(7) = ""
            Fields_Value(8) = ""
            Fields_Value(9) = ""
            Fields_Value(10) = ""
            ' Every value written, including the literal "Unit", adds 1. The array position and
            ' the footer slot therefore both follow the column order set up above.
            Field_Index = 1



            ' With position 5 set to Y, every group row is listed. In the other branch, a row
            ' appears only when the group has vouchers of the kind the mode needs.
            If ReportFilters.Item(5) = "Y" Then

                ' The group name is set before the mode is checked. If the mode string matches
                ' nothing, the row holds just the name.
                Fields_Value(0) = rs.Fields("accgrp").Value


                If ReportFilters.Item(7) = "Sales And Sales Return" Then

                    If ReportFilters.Item(4) = "Y" Then

                        ' The Unit cell holds the fixed text "Unit" and adds nothing to the
                        ' footer. Its slot in Throw_Total_Footer is left untouched.
                        Fields_Value(Field_Index) = "Unit"
                        Field_Index = Field_Index + 1


                        ' A NULL sum shows as zero and does not touch the footer. Only real values
                        ' are added to the running total.
                        If IsDBNull(rs.Fields("sqty").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("sqty").Value, 2)

                            ' A blank or empty footer slot is set to 0 first, so the CDbl just
                            ' below has a number to convert.
                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            ' Adds this record to the running total and stores it formatted again
                            ' to two decimals. For example, with the slot blank, sqty 12.5 makes
                            ' it 12.5 formatted, and a later 7.5 brings it to 20 formatted.
                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sqty").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1

                        End If

                        If IsDBNull(rs.Fields("srqty").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("srqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srqty").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1

                        End If

                        If IsDBNull(rs.Fields("nqty").Value) = False Then
                            ' The net quantity is sign-flipped before display and before it is
                            ' added to the total, so net sales show positive and a net return
                            ' negative. For example, nqty -80 shows 80.00 and adds 80 to the
                            ' footer.
                            If rs.Fields("nqty").Value < 0 Then

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                Field_Index = Field_Index + 1
                            Else

                                ' Non-negative quantities are also multiplied by -1. For example,
                                ' nqty 40 shows -40.00 and lowers the footer by 40.
                                Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                Field_Index = Field_Index + 1

                            End If

                        Else
                            ' A NULL net quantity writes a plain 0 here, not the two-decimal form
                            ' used in the other NULL cases.
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1
                        End If

                    End If


                    ' The amount columns follow the quantity block, so their position depends on
                    ' whether the unit option added four columns before them.
                    If IsDBNull(rs.Fields("samt").Value) = False Then
                        Fields_Value(Field_Index) = Format_Num(rs.Fields("samt").Value, 2)


                        If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                            Throw_Total_Footer(Field_Index) = 0
                        End If

                        Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("samt").Value), 2)
                        Field_Index = Field_Index + 1
                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1

                    End If

                    If IsDBNull(rs.Fields("sramt").Value) = False Then
                        Fields_Value(Field_Index) = Format_Num(rs.Fields("sramt").Value, 2)

                        If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                            Throw_Total_Footer(Field_Index) = 0
                        End If

                        Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sramt").Value), 2)
                        Field_Index = Field_Index + 1
                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1

                    End If

                    ' Net amount is shown as a magnitude. Negative values are flipped and positive
                    ' ones are kept: namt -500 shows 500.00, namt 300 shows 300.00, and both add
                    ' their shown value to the footer. This differs from the quantity above, which
                    ' is flipped in both cases.
                    If IsDBNull(rs.Fields("namt").Value) = False Then

                        If rs.Fields("namt").Value < 0 Then

                            Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value * -1), 2)
                            Field_Index = Field_Index + 1
                        Else

                            Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value), 2)
                            Field_Index = Field_Index + 1

                        End If

                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1
                    End If

                    ' Voucher counts are written only when position 6 is Y. This keeps the row the
                    ' same length as the header, which added these columns under the same test.
                    If ReportFilters.Item(6) = "Y" Then

                        If IsDBNull(rs.Fields("svch").Value) = False Then

                            ' The cell shows the raw count, while the footer for this column is
                            ' stored with two decimals, for example 3, 5 and a total of 8.00.
                            Fields_Value(Field_Index) = rs.Fields("svch").Value

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                            Field_Index = Field_Index + 1

                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If


                        If IsDBNull(rs.Fields("srvch").Value) = False Then

                            Fields_Value(Field_Index) = rs.Fields("srvch").Value

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srvch").Value), 2)
                            Field_Index = Field_Index + 1

                        Else
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1
                        End If


                    End If


                ElseIf ReportFilters.Item(7) = "Nett Sale" Then


                    ' Nett Sale uses the same handling as the combined mode: nqty is flipped in
                    ' both branches, and namt is shown as its magnitude.
                    If ReportFilters.Item(4) = "Y" Then

                        Fields_Value(Field_Index) = "Unit"
                        Field_Index = Field_Index + 1

                        If IsDBNull(rs.Fields("nqty").Value) = False Then

                            If rs.Fields("nqty").Value < 0 Then

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                Field_Index = Field_Index + 1
                            Else

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                Field_Index = Field_Index + 1

                            End If

                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If

                    End If

                    ' The amount goes into the column right after the quantity, or into column 1
                    ' when the unit option is off.
                    If IsDBNull(rs.Fields("namt").Value) = False Then
                        If rs.Fields("namt").Value < 0 Then

                            Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value * -1, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value * -1), 2)
                            Field_Index = Field_Index + 1
                        Else

                            Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value), 2)
                            Field_Index = Field_Index + 1

                        End If

                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1
                    End If


                    ' In this mode only the sales voucher count is shown. The return count has no
                    ' column here.
                    If ReportFilters.Item(6) = "Y" Then

                        If IsDBNull(rs.Fields("svch").Value) = False Then

                            Fields_Value(Field_Index) = rs.Fields("svch").Value

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                            Field_Index = Field_Index + 1

                        Else
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1
                        End If

                    End If


                ElseIf ReportFilters.Item(7) = "Sales Only" Then


                    ' Sales Only writes the sale quantity straight from the query. Its sign was
                    ' already flipped in SQL, so no further flip happens here.
                    If ReportFilters.Item(4) = "Y" Then

                        Fields_Value(Field_Index) = "Unit"
                        Field_Index = Field_Index + 1

                        If IsDBNull(rs.Fields("sqty").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("sqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sqty").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If
                    End If



                    ' The footer slot for Sales Amt. is 3 with the unit option on and 1 with it
                    ' off, matching the header order.
                    If IsDBNull(rs.Fields("samt").Value) = False Then
                        Fields_Value(Field_Index) = Format_Num(rs.Fields("samt").Value, 2)


                        If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                            Throw_Total_Footer(Field_Index) = 0
                        End If

                        Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("samt").Value), 2)
                        Field_Index = Field_Index + 1
                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1

                    End If

                    ' The svch count is written into the last column added for this mode.
                    If ReportFilters.Item(6) = "Y" Then

                        If IsDBNull(rs.Fields("svch").Value) = False Then

                            Fields_Value(Field_Index) = rs.Fields("svch").Value

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                            Field_Index = Field_Index + 1

                        Else
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1
                        End If

                    End If

                ElseIf ReportFilters.Item(7) = "Sales Return Only" Then

                    ' Sales Return Only writes srqty and sramt as the query returns them, with no
                    ' change of sign.
                    If ReportFilters.Item(4) = "Y" Then


                        Fields_Value(Field_Index) = "Unit"
                        Field_Index = Field_Index + 1

                        If IsDBNull(rs.Fields("srqty").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("srqty").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srqty").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If

                    End If


                    ' The amount slot follows the quantity exactly as the header was built:
                    ' position 3 with units, position 1 without.
                    If IsDBNull(rs.Fields("sramt").Value) = False Then
                        Fields_Value(Field_Index) = Format_Num(rs.Fields("sramt").Value, 2)

                        If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                            Throw_Total_Footer(Field_Index) = 0
                        End If

                        Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sramt").Value), 2)
                        Field_Index = Field_Index + 1
                    Else
                        Fields_Value(Field_Index) = Format_Num(0, 2)
                        Field_Index = Field_Index + 1

                    End If

                    ' The srvch count fills the final column when position 6 is Y.
                    If ReportFilters.Item(6) = "Y" Then


                        If IsDBNull(rs.Fields("srvch").Value) = False Then

                            Fields_Value(Field_Index) = rs.Fields("srvch").Value

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srvch").Value), 2)
                            Field_Index = Field_Index + 1

                        Else
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1
                        End If

                    End If
                End If

                ' The item is built from the whole array, so positions past the last header column
                ' also become subitems. The blanked ones stay empty.
                ListItem = New ListViewItem(Fields_Value)

                ' The tag has the form "OnclickPartyWiseGrpDateRangeSaleAnalysis;<group>;<filter
                ' 0>;<filter 1>;…", with a trailing semicolon after each part. A semicolon inside
                ' a group name or filter value would add an extra part to the split.
                ListItem.Tag = "OnclickPartyWiseGrpDateRangeSaleAnalysis;" & rs.Fields("accgrp").Value & ";"
                Dim iTag As Integer
                ' Every filter value is appended in list order, so the tag holds the whole report
                ' setup that produced the row.
                For iTag = 0 To ReportFilters.Count - 1
                    ListItem.Tag = ListItem.Tag & ReportFilters.Item(iTag) & ";"
                Next

                ' One list row is added per recordset record in this branch, whatever the mode.
                MastList.Items.Add(ListItem)

            Else
                ' With position 5 not Y, the combined and Nett Sale modes need at least one sale
                ' or return voucher. The blocks at the Sales Only and Sales Return Only checks
                ' below test only the count their own mode needs.
                If rs.Fields("svch").Value <> 0 Or rs.Fields("srvch").Value <> 0 Then

                    ' The three blocks that follow each check for a different mode. Because the
                    ' modes exclude one another, each record adds at most one row.
                    If ReportFilters.Item(7) = "Sales And Sales Return" Then


                        ' The group name is set inside each mode block here. A record skipped by
                        ' every block keeps the blank name from the reset above.
                        Fields_Value(0) = rs.Fields("accgrp").Value


                        ' This layout mirrors the show-all branch exactly. A change to one branch
                        ' has to be copied to the other to keep the rows and the header aligned.
                        If ReportFilters.Item(4) = "Y" Then

                            Fields_Value(Field_Index) = "Unit"
                            Field_Index = Field_Index + 1

                            If IsDBNull(rs.Fields("sqty").Value) = False Then
                                Fields_Value(Field_Index) = Format_Num(rs.Fields("sqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sqty").Value), 2)
                                Field_Index = Field_Index + 1
                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1

                            End If

                            If IsDBNull(rs.Fields("srqty").Value) = False Then
                                Fields_Value(Field_Index) = Format_Num(rs.Fields("srqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srqty").Value), 2)
                                Field_Index = Field_Index + 1
                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1

                            End If

                            If IsDBNull(rs.Fields("nqty").Value) = False Then
                                If rs.Fields("nqty").Value < 0 Then

                                    Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                    If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                        Throw_Total_Footer(Field_Index) = 0
                                    End If

                                    Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                    Field_Index = Field_Index + 1
                                Else

                                    Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                    If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                        Throw_Total_Footer(Field_Index) = 0
                                    End If

                                    Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                    Field_Index = Field_Index + 1

                                End If

                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1

                            End If
                        End If

                        If IsDBNull(rs.Fields("samt").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("samt").Value, 2)


                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("samt").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1

                        End If


                        If IsDBNull(rs.Fields("sramt").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("sramt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sramt").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1

                        End If

                        If IsDBNull(rs.Fields("namt").Value) = False Then

                            If rs.Fields("namt").Value < 0 Then

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value * -1), 2)
                                Field_Index = Field_Index + 1
                            Else

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value), 2)
                                Field_Index = Field_Index + 1

                            End If

                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If

                        If ReportFilters.Item(6) = "Y" Then

                            If IsDBNull(rs.Fields("svch").Value) = False Then

                                Fields_Value(Field_Index) = rs.Fields("svch").Value

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                                Field_Index = Field_Index + 1

                            Else
                                Fields_Value(Field_Index) = 0
                                Field_Index = Field_Index + 1
                            End If

                            If IsDBNull(rs.Fields("srvch").Value) = False Then

                                Fields_Value(Field_Index) = rs.Fields("srvch").Value

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srvch").Value), 2)
                                Field_Index = Field_Index + 1

                            Else
                                Fields_Value(Field_Index) = 0
                                Field_Index = Field_Index + 1
                            End If

                        End If


                        ' Builds and tags the row in the same way as the show-all branch.
                        ListItem = New ListViewItem(Fields_Value)

                        ListItem.Tag = "OnclickPartyWiseGrpDateRangeSaleAnalysis;" & rs.Fields("accgrp").Value & ";"
                        Dim iTag As Integer
                        For iTag = 0 To ReportFilters.Count - 1
                            ListItem.Tag = ListItem.Tag & ReportFilters.Item(iTag) & ";"
                        Next

                        MastList.Items.Add(ListItem)


                    ElseIf ReportFilters.Item(7) = "Nett Sale" Then


                        ' Nett Sale rows appear here when either voucher count is nonzero, even if
                        ' the net amount comes to zero.
                        Fields_Value(0) = rs.Fields("accgrp").Value

                        If ReportFilters.Item(4) = "Y" Then

                            Fields_Value(Field_Index) = "Unit"
                            Field_Index = Field_Index + 1

                            If IsDBNull(rs.Fields("nqty").Value) = False Then

                                If rs.Fields("nqty").Value < 0 Then

                                    Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                    If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                        Throw_Total_Footer(Field_Index) = 0
                                    End If

                                    Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                    Field_Index = Field_Index + 1
                                Else

                                    Fields_Value(Field_Index) = Format_Num(rs.Fields("nqty").Value * -1, 2)

                                    If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                        Throw_Total_Footer(Field_Index) = 0
                                    End If

                                    Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("nqty").Value * -1), 2)
                                    Field_Index = Field_Index + 1

                                End If

                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1
                            End If

                        End If


                        If IsDBNull(rs.Fields("namt").Value) = False Then

                            If rs.Fields("namt").Value < 0 Then

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value * -1, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value * -1), 2)
                                Field_Index = Field_Index + 1
                            Else

                                Fields_Value(Field_Index) = Format_Num(rs.Fields("namt").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("namt").Value), 2)
                                Field_Index = Field_Index + 1

                            End If

                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1
                        End If


                        If ReportFilters.Item(6) = "Y" Then

                            If IsDBNull(rs.Fields("svch").Value) = False Then

                                Fields_Value(Field_Index) = rs.Fields("svch").Value

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                                Field_Index = Field_Index + 1

                            Else
                                Fields_Value(Field_Index) = 0
                                Field_Index = Field_Index + 1
                            End If

                        End If

                        ' The tag format is the same as in every other branch, so each row carries
                        ' the same parts.
                        ListItem = New ListViewItem(Fields_Value)
                        ListItem.Tag = "OnclickPartyWiseGrpDateRangeSaleAnalysis;" & rs.Fields("accgrp").Value & ";"
                        Dim iTag As Integer
                        For iTag = 0 To ReportFilters.Count - 1
                            ListItem.Tag = ListItem.Tag & ReportFilters.Item(iTag) & ";"
                        Next

                        MastList.Items.Add(ListItem)


                    End If


                End If

                ' Sales Only rows are kept only for groups with at least one sales voucher. A
                ' group with returns alone is left out.
                If rs.Fields("svch").Value <> 0 Then


                    If ReportFilters.Item(7) = "Sales Only" Then

                        ' Filling starts again from position 0. Field_Index is still 1 here,
                        ' because the block above wrote nothing when the mode differed.
                        Fields_Value(0) = rs.Fields("accgrp").Value

                        If ReportFilters.Item(4) = "Y" Then

                            Fields_Value(Field_Index) = "Unit"
                            Field_Index = Field_Index + 1

                            If IsDBNull(rs.Fields("sqty").Value) = False Then
                                Fields_Value(Field_Index) = Format_Num(rs.Fields("sqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sqty").Value), 2)
                                Field_Index = Field_Index + 1
                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1

                            End If

                        End If


                        If IsDBNull(rs.Fields("samt").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("samt").Value, 2)


                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("samt").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            ' A NULL sales amount writes a plain 0 here, while the show-all branch
                            ' writes the two-decimal form.
                            Fields_Value(Field_Index) = 0
                            Field_Index = Field_Index + 1

                        End If


                        If ReportFilters.Item(6) = "Y" Then


                            If IsDBNull(rs.Fields("svch").Value) = False Then

                                Fields_Value(Field_Index) = rs.Fields("svch").Value

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("svch").Value), 2)
                                Field_Index = Field_Index + 1

                            Else
                                Fields_Value(Field_Index) = 0
                                Field_Index = Field_Index + 1
                            End If
                        End If

                        ' Adds the Sales Only row only after all of its mode-specific cells and
                        ' footer slots are filled.
                        ListItem = New ListViewItem(Fields_Value)
                        ListItem.Tag = "OnclickPartyWiseGrpDateRangeSaleAnalysis;" & rs.Fields("accgrp").Value & ";"
                        Dim iTag As Integer
                        For iTag = 0 To ReportFilters.Count - 1
                            ListItem.Tag = ListItem.Tag & ReportFilters.Item(iTag) & ";"
                        Next

                        MastList.Items.Add(ListItem)

                    End If


                End If

                ' Sales Return Only rows need at least one return voucher in the group.
                If rs.Fields("srvch").Value <> 0 Then

                    If ReportFilters.Item(7) = "Sales Return Only" Then

                        ' Fills the same three-value layout as the show-all branch, using srqty,
                        ' sramt and srvch.
                        Fields_Value(0) = rs.Fields("accgrp").Value

                        If ReportFilters.Item(4) = "Y" Then


                            Fields_Value(Field_Index) = "Unit"
                            Field_Index = Field_Index + 1

                            If IsDBNull(rs.Fields("srqty").Value) = False Then
                                Fields_Value(Field_Index) = Format_Num(rs.Fields("srqty").Value, 2)

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srqty").Value), 2)
                                Field_Index = Field_Index + 1
                            Else
                                Fields_Value(Field_Index) = Format_Num(0, 2)
                                Field_Index = Field_Index + 1
                            End If
                        End If


                        If IsDBNull(rs.Fields("sramt").Value) = False Then
                            Fields_Value(Field_Index) = Format_Num(rs.Fields("sramt").Value, 2)

                            If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                Throw_Total_Footer(Field_Index) = 0
                            End If

                            Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("sramt").Value), 2)
                            Field_Index = Field_Index + 1
                        Else
                            Fields_Value(Field_Index) = Format_Num(0, 2)
                            Field_Index = Field_Index + 1

                        End If

                        If ReportFilters.Item(6) = "Y" Then

                            If IsDBNull(rs.Fields("srvch").Value) = False Then

                                Fields_Value(Field_Index) = rs.Fields("srvch").Value

                                If Len(Trim(Throw_Total_Footer(Field_Index))) = 0 Then
                                    Throw_Total_Footer(Field_Index) = 0
                                End If

                                Throw_Total_Footer(Field_Index) = Format_Num(CDbl(Throw_Total_Footer(Field_Index)) + CDbl(rs.Fields("srvch").Value), 2)
                                Field_Index = Field_Index + 1

                            Else
                                Fields_Value(Field_Index) = 0
                                Field_Index = Field_Index + 1
                            End If

                        End If

                        ' The tag holds the same group and filter parts as all other rows.
                        ListItem = New ListViewItem(Fields_Value)
                        ListItem.Tag = "OnclickPartyWiseGrpDateRangeSaleAnalysis;" & rs.Fields("accgrp").Value & ";"
                        Dim iTag As Integer
                        For iTag = 0 To ReportFilters.Count - 1
                            ListItem.Tag = ListItem.Tag & ReportFilters.Item(iTag) & ";"
                        Next

                        MastList.Items.Add(ListItem)

                    End If

                End If

            End If

            ' Runs for every record, whether or not a row was added. Skipped groups must still
            ' advance, or the loop would stop on the same record forever.
            rs.MoveNext()

        Loop

        ' Sets the same flags and hides the bar, just like the early exit at the top, whether the
        ' loop ended at EOF or because of reportAbort.
        AppGlobals.gv.tmpentercnt = True
        AppGlobals.gv.reportAbort = True
        PrgressBar.Visible = False
        ' Gives the UI one pass to show the filled list and the hidden progress bar before the
        ' method returns.
        Application.DoEvents()
        Exit Sub

    End Sub
End Class
