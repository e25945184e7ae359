' Builds the item-group-wise sales report for a date range into a ListView. It writes the header
' labels, adds the columns chosen by the report filters, then runs one aggregate SQL query per
' item group and appends at most one row per group. ReportFilters is a positional array whose
' slots select the material-centre filter, the dates, the amount source, the group-name expression
' and which column blocks appear. The same slot tests drive both the column layout and the row
' filling, so the two must stay in step. Grand totals are added into Throw_Total_Footer by column
' index. AppGlobals.reportAbort lets a later call stop the group loop between groups.
Imports GALRAZO.CommonModule
Imports GALRAZO.VarGeneral

Partial Public Class SaleAnalysRepModule

#Region "Sales Item Group Wise Standard Date Range"
    ''' <summary>
    ''' All parameters are ByRef, and ReportReload is written back: it becomes True whenever a build
    ''' starts, so the next call with RefreshReport checked takes the stop branch. ReportFilters
    ''' must hold entries 0 to 11, because every one of them is read when each row's Tag is built.
    ''' </summary>
    Public Sub loadSalesItemGroupWiseStandardDateRange1(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based number of the group being processed; it is used only for the progress bar
        ' percentage.
        Dim rno As Long
        ' With RefreshReport checked and a report already loaded, the call builds nothing. It only
        ' raises the abort flag that the group loop checks, so a build in progress stops at its
        ' next group.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marking the report as loaded before building means the next call with RefreshReport
            ' checked stops instead of rebuilding.
            ReportReload = True
            LableHading.Text = "Item Group Wise Sales (Date Range)"
            ' Both rows and columns are cleared because the column set depends on this run's
            ' filters.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Called before any header text is set, so the text written next is not replaced. The
            ' grand totals below add onto whatever Throw_Total_Footer holds after this call.
            loadBlankLastGenFooterControl(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Slot 0 = "Y" turns on the material-centre filter, with slot 1 holding its name. The
            ' same pair adds a mastercode2 condition to the outer query and to each amount and
            ' quantity subquery below.
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(1)
            End If
            ' Slots 2 and 3 are the From and To dates. The company's date type chooses between
            ' convADDateToString and a plain day-month-year format.
            If AppGlobals.Comp_CompanyDateType = ADDateType Then
                Lbl_Header3.Text = "From : " & convADDateToString(ReportFilters(2)) & " To : " & convADDateToString(ReportFilters(3))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            ' Columns are added in a fixed block order: name, units, quantities, amounts (slot 6),
            ' GST (slot 8), voucher counts (slot 10). Both row branches write arr in this same
            ' order with the same slot tests, so adding or moving a column here needs the matching
            ' change in both of them.
            MastList.Columns.Add("Item Group Name", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)
            ' Slot 9 names the mode. Only these four strings add columns, and any other value adds
            ' no quantity, amount, GST or count column here or in the row code.
            If ReportFilters(9) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(9) = "Sales Only" Then
                MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(9) = "Sales Return Only" Then
                MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            End If

            ' Every amount block ends with an Avg Price column. Nett Sale and Sales And Sales
            ' Return put the nett amount just before it.
            If ReportFilters(6) = "Y" Then
                If ReportFilters(9) = "Nett Sale" Then
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Only" Then
                    MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
                End If

            End If


            ' Nett Sale shows both GST columns, since its nett figures combine both voucher types.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(9) = "Nett Sale" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                End If

            End If

            ' Count columns are narrower (60) than the other numeric columns.
            If ReportFilters(10) = "Y" Then

                If ReportFilters(9) = "Nett Sale" Then
                    MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                    MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (Sale)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (Sale Return)", 60, HorizontalAlignment.Right)
                End If

            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Called only once every column exists, keyed by this report's name.
            setRptColumnsWidth("SalesItemGroupWiseStandardDateRange", MastList)

            ' Sixteen slots (0 to 15). The widest layout, Sales And Sales Return with every block
            ' on, uses 13 (2 + 3 + 4 + 2 + 2), so the index i stays inside the array.
            Dim arr(15) As String
            Dim lvi As ListViewItem

            ' Slot 5 is inserted as raw SQL and becomes the Groupname column, so it must be a
            ' valid expression over master1. The mastertype=5 rows are the groups iterated below,
            ' ordered by Name.
            Dim GroupSqlStr As String = "select code,(" & ReportFilters(5) & ") as Groupname from master1 where mastertype=5 order by Name"
            Dim MasterId As New ADODB.Recordset
            ' Each row of this recordset yields at most one report row. Its code is spliced into
            ' every parentgrp condition of the per-group query.
            MasterId = QueryExecutor.RunSqlQueryReturn(GroupSqlStr, 1)
            ' Per-group accumulators. The V names hold type 9 voucher totals and the R names hold
            ' type 3, as the reading loop assigns them. VNett is the combined quantity and RNett
            ' the amount difference, both derived after reading.
            Dim RNett As Double, VNett As Double
            Dim Vqty As Double, Rqty As Double, Vamt As Double, Ramt As Double
            Dim vcount As Double, rcount As Double
            Dim vgst As Double, rgst As Double
            Dim i As Integer
            rno = 1
            ' One pass per group; a group is finished before the abort flag is checked again.
            Do Until MasterId.EOF = True
                ' reportAbort is raised by the stop branch and at the end of every completed
                ' build, and it is never cleared in this method. The caller must therefore set it
                ' False before a build, or the first group exits at once. Exiting here keeps the
                ' rows added so far and leaves the progress bar visible.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If

                ' rno is one-based, so with 4 groups the bar reads 25, 50, 75 and 100.
                PrgressBar.Value = (rno / MasterId.RecordCount) * 100
                rno = rno + 1

                ' The inner query lists each voucher of type 9 or 3 once (distinct vchcode,
                ' vchtype) if it has a tran2 line for an item whose parentgrp is this group. For
                ' each voucher, the correlated subqueries sum v145 as quantity, v151 as amount and
                ' v3 as the second amount over that voucher's trantype=1 lines of the group's
                ' items. Summing per voucher first keeps a voucher with several matching lines
                ' from being counted or summed more than once.
                Dim Sqlstr As String = " select vchtype,count(vchcode) as vcount,sum(saleqty) as Sqty, sum(saleamt) as Aamt ,sum(saleamt1) as taxable, sum(salegst) as salegst1 from ( select distinct vchcode,vchtype,  " & " (select sum(v145) FROM tran2 as m " & _
                                      " WHERE m.mastercode1 in (select code from master1 where parentgrp in( " & MasterId.Fields("code").Value & ")) and m.trantype=1 and m.vchcode=tran2.vchcode" & _
                                      " and m.dated >= " & funcddmmyyyy(CDate(ReportFilters(2)), 0, False)
                ' Each of these subqueries repeats the outer date and material-centre conditions,
                ' so a line outside them never enters its sum.
                Sqlstr += "  and m.dated <= " & funcddmmyyyy(CDate(ReportFilters(3)), 0, False)
                If ReportFilters(0) = "Y" Then
                    ' MasterName2Code turns the material-centre name from slot 1 into the value
                    ' placed in the IN list.
                    Sqlstr += " and m.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") "
                End If
                Sqlstr += ") as saleqty, "
                ' This v151 sum feeds the Aamt total, which is used when slot 4 is not "Y".
                Sqlstr += "  (select sum(v151) FROM tran2 as m " & _
                                      " WHERE m.mastercode1 in (select code from master1 where parentgrp in( " & MasterId.Fields("code").Value & ")) and m.trantype=1 and m.vchcode=tran2.vchcode " & _
                                      " and m.dated >= " & funcddmmyyyy(CDate(ReportFilters(2)), 0, False)
                Sqlstr += "  and m.dated <= " & funcddmmyyyy(CDate(ReportFilters(3)), 0, False)
                If ReportFilters(0) = "Y" Then
                    Sqlstr += " and m.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") "
                End If
                Sqlstr += ") as saleamt, "

                ' This v3 sum feeds the taxable total, which is used when slot 4 is "Y".
                Sqlstr += "  (select sum(v3) FROM tran2 as m " & _
                                      " WHERE m.mastercode1 in (select code from master1 where parentgrp in( " & MasterId.Fields("code").Value & ")) and m.trantype=1 and m.vchcode=tran2.vchcode " & _
                                      " and m.dated >= " & funcddmmyyyy(CDate(ReportFilters(2)), 0, False)
                Sqlstr += "  and m.dated <= " & funcddmmyyyy(CDate(ReportFilters(3)), 0, False)
                If ReportFilters(0) = "Y" Then
                    Sqlstr += " and m.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") "
                End If
                Sqlstr += ") as saleamt1, "

                ' GST is the sum of the IGST, CGST and SGST amounts in GSTSummary for the voucher's
                ' items of the group, so each voucher stays one row of the distinct list.
                Sqlstr += "    (select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and g.itemcode in (select code from master1 where parentgrp in( " & MasterId.Fields("code").Value & "))) as salegst"

                ' The outer filter decides which vouchers appear at all: vchtype 9 or 3, at least
                ' one line for the group's items, dated in range and, with slot 0 on, at the
                ' selected material centre.
                Sqlstr += " from tran2 where mastercode1 in (select code from master1 where parentgrp in( " & MasterId.Fields("code").Value & ")) and  vchtype in (9,3) "
                Sqlstr += " and dated >= " & funcddmmyyyy(CDate(ReportFilters(2)), 0, False)
                Sqlstr += "  and dated <= " & funcddmmyyyy(CDate(ReportFilters(3)), 0, False)

                If ReportFilters(0) = "Y" Then
                    Sqlstr += " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") "
                End If

                ' Grouping by vchtype gives at most two rows, one per voucher type. Each holds the
                ' voucher count and the sums of the per-voucher values.
                Sqlstr += " ) as v group by vchtype"

                Dim masterdb As New ADODB.Recordset
                ' A fresh recordset per group; only its rows of type 9 and 3 are read.
                masterdb = QueryExecutor.RunSqlQueryReturn(Sqlstr, 1)

                ' Reset per group, so a voucher type with no row, or a NULL sum, reads as 0
                ' instead of carrying the previous group's figure.
                vcount = 0
                rcount = 0
                Vqty = 0
                Rqty = 0
                Vamt = 0
                Ramt = 0
                VNett = 0
                RNett = 0
                vgst = 0
                rgst = 0

                ' Slot 4 = "Y" takes the amount from the taxable (v3) sum, otherwise from Aamt
                ' (v151). Quantity, count and GST are read the same way in both branches.
                Do Until masterdb.EOF = True
                    If ReportFilters(4) = "Y" Then
                        ' Type 9 rows fill the sale totals. Each field is copied only when not
                        ' NULL, because a SQL sum over no matching lines is NULL.
                        If masterdb.Fields("vchtype").Value = 9 Then
                            If IsDBNull(masterdb.Fields("vcount").Value) = False Then vcount = masterdb.Fields("vcount").Value
                            If IsDBNull(masterdb.Fields("Sqty").Value) = False Then Vqty = masterdb.Fields("Sqty").Value
                            If IsDBNull(masterdb.Fields("taxable").Value) = False Then Vamt = masterdb.Fields("taxable").Value
                            If IsDBNull(masterdb.Fields("salegst1").Value) = False Then vgst = masterdb.Fields("salegst1").Value
                        End If
                        ' Type 3 rows fill the return totals the same way.
                        If masterdb.Fields("vchtype").Value = 3 Then
                            If IsDBNull(masterdb.Fields("vcount").Value) = False Then rcount = masterdb.Fields("vcount").Value
                            If IsDBNull(masterdb.Fields("Sqty").Value) = False Then Rqty = masterdb.Fields("Sqty").Value
                            If IsDBNull(masterdb.Fields("taxable").Value) = False Then Ramt = masterdb.Fields("taxable").Value
                            If IsDBNull(masterdb.Fields("salegst1").Value) = False Then rgst = masterdb.Fields("salegst1").Value
                        End If

                    Else
                        If masterdb.Fields("vchtype").Value = 9 Then
                            If IsDBNull(masterdb.Fields("vcount").Value) = False Then vcount = masterdb.Fields("vcount").Value
                            If IsDBNull(masterdb.Fields("Sqty").Value) = False Then Vqty = masterdb.Fields("Sqty").Value
                            If IsDBNull(masterdb.Fields("Aamt").Value) = False Then Vamt = masterdb.Fields("Aamt").Value
                            If IsDBNull(masterdb.Fields("salegst1").Value) = False Then vgst = masterdb.Fields("salegst1").Value
                        End If
                        If masterdb.Fields("vchtype").Value = 3 Then
                            If IsDBNull(masterdb.Fields("vcount").Value) = False Then rcount = masterdb.Fields("vcount").Value
                            If IsDBNull(masterdb.Fields("Sqty").Value) = False Then Rqty = masterdb.Fields("Sqty").Value
                            If IsDBNull(masterdb.Fields("Aamt").Value) = False Then Ramt = masterdb.Fields("Aamt").Value
                            If IsDBNull(masterdb.Fields("salegst1").Value) = False Then rgst = masterdb.Fields("salegst1").Value
                        End If

                    End If

                    masterdb.MoveNext()
                Loop

                ' The same array is reused for every group, so slots 0 to 13 are blanked before
                ' the new row is written. The index i then walks the columns in the order they
                ' were added.
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                arr(6) = ""
                arr(7) = ""
                arr(8) = ""
                arr(9) = ""
                arr(10) = ""
                arr(11) = ""
                arr(12) = ""
                arr(13) = ""
                i = 0

                ' VNett adds the two quantities while RNett subtracts the amounts. The display
                ' negates sale quantities but not return quantities or amounts. Example: Vqty -10,
                ' Rqty 2, Vamt 1000, Ramt 200 gives VNett -8 shown as 8, RNett 800, and an average
                ' price of 800 / 8 = 100.
                VNett = Vqty + Rqty
                RNett = Vamt - Ramt

                ' Slot 7 = "Y" lists every group, even one with no movement. Otherwise the Else
                ' branch adds a row only when either quantity is nonzero. Both branches fill arr
                ' identically.
                If ReportFilters(7) = "Y" Then
                    ' The group name and the literal Units fill slots 0 and 1, matching the first
                    ' two headers.
                    arr(i) = MasterId.Fields("Groupname").Value
                    i = i + 1
                    arr(i) = "Units"
                    i = i + 1
                    If ReportFilters(9) = "Nett Sale" Then
                        arr(i) = FormatDecimal(VNett * -1, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (VNett * -1), 2)
                        '---------------
                        i = i + 1
                    ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                        ' Sale quantity is negated, return quantity is not, and the nett column
                        ' shows -VNett. With the example values the row reads 10, 2 and 8.
                        arr(i) = FormatDecimal(Vqty * -1, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (Vqty * -1), 2)
                        '---------------
                        i = i + 1
                        arr(i) = FormatDecimal(Rqty, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Rqty, 2)
                        '---------------
                        i = i + 1
                        arr(i) = FormatDecimal(VNett * -1, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (VNett * -1), 2)
                        '---------------
                        i = i + 1
                    ElseIf ReportFilters(9) = "Sales Only" Then
                        ' Sales Only shows just the negated sale quantity.
                        arr(i) = FormatDecimal(Vqty * -1, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (Vqty * -1), 2)
                        '---------------
                        i = i + 1
                    ElseIf ReportFilters(9) = "Sales Return Only" Then
                        ' Return quantity is shown with its stored sign.
                        arr(i) = FormatDecimal(Rqty, 2)
                        '----Grand Total
                        If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                            Throw_Total_Footer(i) = 0
                        End If
                        Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Rqty, 2)
                        '---------------
                        i = i + 1
                    End If
                    ' In the amount block the amount columns feed the footer totals, but the Avg
                    ' Price column does not.
                    If ReportFilters(6) = "Y" Then
                        If ReportFilters(9) = "Nett Sale" Then
                            arr(i) = FormatDecimal(RNett, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + RNett, 2)
                            '---------------
                            i = i + 1
                            ' The average is the nett amount over the shown nett quantity. A zero
                            ' VNett writes 0 instead of dividing.
                            If VNett <> 0 Then
                                arr(i) = FormatDecimal(RNett / (VNett * -1), 2)
                                i = i + 1
                            Else
                                arr(i) = FormatDecimal(0, 2)
                                i = i + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            ' Sale and return amounts are shown without sign change, followed by
                            ' their difference RNett. The average is computed as in Nett Sale
                            ' mode.
                            arr(i) = FormatDecimal(Vamt, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Vamt, 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(Ramt, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Ramt, 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(RNett, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + RNett, 2)
                            '---------------
                            i = i + 1
                            If VNett <> 0 Then
                                arr(i) = FormatDecimal(RNett / (VNett * -1), 2)
                                i = i + 1
                            Else
                                arr(i) = FormatDecimal(0, 2)
                                i = i + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            arr(i) = FormatDecimal(Vamt, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Vamt, 2)
                            '---------------
                            i = i + 1
                            ' The Sales Only average divides by the negated sale quantity, e.g.
                            ' Vamt 1000 over Vqty -10 gives 100. A zero quantity gives 0.
                            If Vqty <> 0 Then
                                arr(i) = FormatDecimal(Vamt / (Vqty * -1), 2)
                                i = i + 1
                            Else
                                arr(i) = FormatDecimal(0, 2)
                                i = i + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            arr(i) = FormatDecimal(Ramt, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Ramt, 2)
                            '--------------
                            i = i + 1
                            ' The returns average divides by Rqty without negation; a zero
                            ' quantity gives 0.
                            If Rqty <> 0 Then
                                arr(i) = FormatDecimal(Ramt / Rqty, 2)
                                i = i + 1
                            Else
                                arr(i) = FormatDecimal(0, 2)
                                i = i + 1
                            End If
                        End If
                    End If

                    ' In the GST block, sale GST is negated for display and return GST is not.
                    ' Both feed the footer totals.
                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(9) = "Nett Sale" Then
                            arr(i) = FormatDecimal(vgst * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(rgst, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            arr(i) = FormatDecimal(vgst * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(rgst, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            arr(i) = FormatDecimal(vgst * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            arr(i) = FormatDecimal(rgst, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                            '---------------
                            i = i + 1
                        End If


                    End If
                    ' Voucher counts are formatted with two decimals like the other numbers and
                    ' are not added to the footer totals.
                    If ReportFilters(10) = "Y" Then

                        If ReportFilters(9) = "Nett Sale" Then
                            arr(i) = FormatDecimal(vcount, 2)
                            i = i + 1
                            arr(i) = FormatDecimal(rcount, 2)
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            arr(i) = FormatDecimal(vcount, 2)
                            i = i + 1
                            arr(i) = FormatDecimal(rcount, 2)
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            arr(i) = FormatDecimal(vcount, 2)
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            arr(i) = FormatDecimal(rcount, 2)
                            i = i + 1
                        End If

                    End If

                    ' ListViewItem takes arr's first slot as the item text and the remaining slots
                    ' as subitems.
                    lvi = New ListViewItem(arr)
                    ' The Tag is a ';'-separated record: the key
                    ' SalesItemGroupWiseStandardDateRange2, filter slots 0 to 11 in order, then
                    ' the group name, with a trailing ';'. Any reader of it depends on this order.
                    lvi.Tag = "SalesItemGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & MasterId.Fields("Groupname").Value & ";"
                    MastList.Items.Add(lvi)

                Else
                    ' Movement is judged on quantity only. A group with amounts or GST but both
                    ' quantities 0 gets no row and adds nothing to the footer totals.
                    If Vqty <> 0 Or Rqty <> 0 Then
                        ' From here the row is built exactly as in the slot 7 branch. A change to
                        ' one branch needs the same change in the other to keep columns and totals
                        ' aligned.
                        arr(i) = MasterId.Fields("Groupname").Value
                        i = i + 1
                        arr(i) = "Units"
                        i = i + 1
                        If ReportFilters(9) = "Nett Sale" Then
                            arr(i) = FormatDecimal(VNett * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (VNett * -1), 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            arr(i) = FormatDecimal(Vqty * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (Vqty * -1), 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(Rqty, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Rqty, 2)
                            '---------------
                            i = i + 1
                            arr(i) = FormatDecimal(VNett * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (VNett * -1), 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            arr(i) = FormatDecimal(Vqty * -1, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (Vqty * -1), 2)
                            '---------------
                            i = i + 1
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            arr(i) = FormatDecimal(Rqty, 2)
                            '----Grand Total
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                Throw_Total_Footer(i) = 0
                            End If
                            Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Rqty, 2)
                            '---------------
                            i = i + 1
                        End If

                        ' Same amount block as above: amounts are totalled, and the average price
                        ' is the amount over the shown quantity, or 0 when that quantity is 0.
                        If ReportFilters(6) = "Y" Then
                            If ReportFilters(9) = "Nett Sale" Then
                                arr(i) = FormatDecimal(RNett, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + RNett, 2)
                                '---------------
                                i = i + 1
                                If VNett <> 0 Then
                                    arr(i) = FormatDecimal(RNett / (VNett * -1), 2)
                                    i = i + 1
                                Else
                                    arr(i) = FormatDecimal(0, 2)
                                    i = i + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                arr(i) = FormatDecimal(Vamt, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Vamt, 2)
                                '---------------
                                i = i + 1
                                arr(i) = FormatDecimal(Ramt, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Ramt, 2)
                                '---------------
                                i = i + 1
                                arr(i) = FormatDecimal(RNett, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + RNett, 2)
                                '---------------
                                i = i + 1
                                If VNett <> 0 Then
                                    arr(i) = FormatDecimal(RNett / (VNett * -1), 2)
                                    i = i + 1
                                Else
                                    arr(i) = FormatDecimal(0, 2)
                                    i = i + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                arr(i) = FormatDecimal(Vamt, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Vamt, 2)
                                '---------------
                                i = i + 1
                                If Vqty <> 0 Then
                                    arr(i) = FormatDecimal(Vamt / (Vqty * -1), 2)
                                    i = i + 1
                                Else
                                    arr(i) = FormatDecimal(0, 2)
                                    i = i + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                arr(i) = FormatDecimal(Ramt, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + Ramt, 2)
                                '---------------
                                i = i + 1
                                If Rqty <> 0 Then
                                    arr(i) = FormatDecimal(Ramt / Rqty, 2)
                                    i = i + 1
                                Else
                                    arr(i) = FormatDecimal(0, 2)
                                    i = i + 1
                                End If
                            End If

                        End If
                        ' GST columns follow the amounts: sale GST negated, return GST as stored,
                        ' both totalled.
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(9) = "Nett Sale" Then
                                arr(i) = FormatDecimal(vgst * -1, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                                '---------------
                                i = i + 1
                                arr(i) = FormatDecimal(rgst, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                                '---------------
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                arr(i) = FormatDecimal(vgst * -1, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                                '---------------
                                i = i + 1
                                arr(i) = FormatDecimal(rgst, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                                '---------------
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                arr(i) = FormatDecimal(vgst * -1, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + (vgst * -1), 2)
                                '---------------
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                arr(i) = FormatDecimal(rgst, 2)
                                '----Grand Total
                                If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                                    Throw_Total_Footer(i) = 0
                                End If
                                Throw_Total_Footer(i) = FormatDecimal(Throw_Total_Footer(i) + rgst, 2)
                                '---------------
                                i = i + 1
                            End If


                        End If
                        ' Counts come last and are not totalled.
                        If ReportFilters(10) = "Y" Then

                            If ReportFilters(9) = "Nett Sale" Then
                                arr(i) = FormatDecimal(vcount, 2)
                                i = i + 1
                                arr(i) = FormatDecimal(rcount, 2)
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                arr(i) = FormatDecimal(vcount, 2)
                                i = i + 1
                                arr(i) = FormatDecimal(rcount, 2)
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                arr(i) = FormatDecimal(vcount, 2)
                                i = i + 1
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                arr(i) = FormatDecimal(rcount, 2)
                                i = i + 1
                            End If

                        End If

                        lvi = New ListViewItem(arr)
                        ' Same Tag layout as in the slot 7 branch.
                        lvi.Tag = "SalesItemGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & MasterId.Fields("Groupname").Value & ";"
                        MastList.Items.Add(lvi)
                    End If
                End If

                ' Moves to the next group. Skipped groups add no row, so the list can hold fewer
                ' rows than there are groups.
                MasterId.MoveNext()
            Loop
            ' A completed pass also raises the abort flag, so the caller must clear it before the
            ' next build. The progress bar is then hidden, and DoEvents lets the form repaint.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()


        End If
    End Sub
#End Region

End Class
