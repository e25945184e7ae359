' Builds an item-group-wise sales report for a date range into a ListView, one row per item group.
' A checkbox and a ByRef flag first decide whether to rebuild at all. On a rebuild it clears the
' list, writes the header labels and adds columns chosen by the filter array. It then reads the
' item groups under the selected parent groups and, for each group, runs an aggregate query over
' voucher lines of types 9 and 3. The per-group sums become row cells and are added to running
' column totals in Throw_Total_Footer, which uses the same column position as the cell. Both exits
' raise the abort and enter flags and hide the progress bar.
Imports ADODB

Partial Public Class MixReport

    ''' <summary>
    ''' ReportFilters is read by position: 0 "Y" shows the material center from 1 in the header, 2
    ''' and 3 are the date bounds, 4 picks the amount source, 6 adds amount columns, 7 "Y" lists
    ''' every group and leaves out GST, 8 adds GST, 9 is the mode string, 10 adds voucher counts and
    ''' 12 holds the parent groups. Filters 5 and 11 are only copied into row tags. Every rebuild
    ''' sets ReportReload to True, so a later call with refresh ticked takes the short path and
    ''' leaves the list as it is.
    ''' </summary>
    Sub loadSalesItemGroupWiseStandardDateRange2(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim CommonCode As MixReport = Me
        Dim ReportRowCounter As Long
        ' When refresh is ticked and a report has already been loaded, the call runs no query and
        ' changes no rows. It only sets the abort and enter flags, hides the progress bar and lets
        ' the UI process pending messages.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marking the report as loaded here is what sends a second call with refresh ticked
            ' into the short branch above.
            ReportReload = True

            LableHading.Text = "Item Group Wise Sales (Date Range)"
            ' Columns are cleared along with the items because the column set depends on the
            ' filters and is rebuilt below for this run.
            MastList.Items.Clear()
            MastList.Columns.Clear() : MastList.Refresh()

            ' initFooter receives the header and footer labels and the totals array before any
            ' group adds to the totals below.
            initFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' The material center line appears only when filter 0 is "Y". Otherwise Lbl_Header4
            ' keeps whatever initFooter left in it.
            If ReportFilters(0) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(1)
            ' The company's date type chooses the text form of the range. getDateStr is used for
            ' SpecialDateType, and a plain dd-MM-yyyy format of the CDate value is used for any
            ' other type.
            If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                Lbl_Header5.Text = "Date From : " & getDateStr(ReportFilters(2)) & " To : " & getDateStr(ReportFilters(3))
            Else
                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If

            ' Columns are added in a fixed order: name, units, quantities, amounts, GST and
            ' voucher counts. The row code below fills TmpArr in that same order. Adding, removing
            ' or moving a column here needs the same change in both row branches, or the cells and
            ' footer totals shift under the wrong headings.
            MastList.Columns.Add("Item Group Name", 240, HorizontalAlignment.Left)
            MastList.Columns.Add("Units", 100, HorizontalAlignment.Left)
            ' Filter 9 must equal one of the four mode strings exactly. Any other value adds no
            ' quantity columns here, and the row code writes no quantity cells for it either.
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
            ' Each amount mode ends with an Avg Price column. The row code computes that value but
            ' does not add it to the footer totals.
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
            ' GST columns need filter 8 "Y" and filter 7 "N". With filter 7 "Y" none are added,
            ' which matches the all-groups branch below, where every GST cell is inside a filter 7
            ' "N" check.
            If ReportFilters(8) = "Y" Then
                If ReportFilters(9) = "Nett Sale" Then
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Only" Then
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(9) = "Sales Return Only" Then
                    If ReportFilters(7) = "N" Then MastList.Columns.Add("GST Amt (Sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If

            ' Voucher-count columns are narrower (60) than the others. Their cells are filled but
            ' never added to the footer totals.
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
            MastList.GridLines = True : MastList.FullRowSelect = True

            ' The key passed here is the same string that starts the row Tag in the all-groups
            ' branch.
            setLastCmdValue("SalesItemGroupWiseStandardDateRange2", MastList)

            ' TmpArr has 16 slots. The widest row is Sales And Sales Return with every option on:
            ' 2 + 3 quantities + 4 amounts + 2 GST + 2 counts = 13 cells, which is indexes 0 to
            ' 12.
            Dim TmpArr(15) As String, RepMastr As String = ""
            Dim mItem As ListViewItem
            Dim Nrec As Recordset
            ' Names starting "Most"/"most" collect voucher type 9 figures and names starting
            ' "Mo"/"more"/"Morec" collect type 3 figures. MostSt and MorecSt are voucher counts;
            ' the others are quantities, amounts and GST.
            Dim MostSt, MorecSt As Double, MostSaleQt, MoSaleQt As Double, mostSaleTaxable, MostSaleGst As Double, moreSaleTaxable, moreSaleGst As Double
            Dim MostAmt As Double, MostNtQt As Double, Ist As Integer
            Dim Nrec1 As Recordset
            ' Outer query: the item groups whose parentgrp is in the list built from filter 12,
            ' with -1 placed after that list inside the IN. Sorting by name sets the order of the
            ' report rows.
            Dim StrSql As String = "select code,name from master1 where parentgrp in (" & GetSqlValue(ReportFilters(12)) & "-1) order by name"
            Nrec = New Recordset : Nrec = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
            ' The counter starts at 1 and is increased after the progress update. With 4 groups
            ' the bar shows 25, 50, 75 and 100. When there are no groups the loop never runs, so
            ' RecordCount is never used as a divisor.
            ReportRowCounter = 1
            While Nrec.EOF <> True
                ' The abort flag is checked once per group, and the rows already added stay in the
                ' list. This method sets reportAbort to True at both exits, so a later run lists
                ' groups only if the flag is cleared before it starts.
                If AppGlobals.reportAbort = True Then
                    Exit While
                End If
                PrgressBar.Value = (ReportRowCounter / Nrec.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1
                ' Derived table v holds distinct voucher, voucher type and item combinations for
                ' items whose master1 entry has mastercode1 equal to the current group code. The
                ' outer select groups v by voucher type and item. count(vchcode) is then the
                ' number of vouchers of that type that contain the item, and each sum adds the
                ' per-voucher figures.
                Dim sql As String = " select vchtype,count(vchcode) as vcount,sum(saleqty) as Sqty, sum(saleamt) as Aamt,sum(saleamt1) as taxable,mastercode1, sum(salegst) as salegst1 from ( select distinct vchcode,vchtype," & _
                                    "  mastercode1, "
                ' Each per-voucher figure is a correlated sub-select over tran2 rows of the same
                ' voucher with trantype 1, an item of this group and a date inside the range.
                ' saleqty sums v145, saleamt sums v151 and saleamt1 sums v3. The range bounds come
                ' from getDateUsingSrNoType on filters 2 and 3 and are repeated in four places
                ' (here, the next two lines and the FROM clause), so a change to the date handling
                ' must be made in all four.
                sql = sql & " (select sum(v145) FROM tran2 as m  WHERE m.mastercode1 in (select code from master1 WHERE mastercode1 in (" & Nrec.Fields("code").Value & ") and m.trantype=1 and m.vchcode=tran2.vchcode" & " and m.dated >= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(2)), 0, False) & "  and m.dated <= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(3)), 0, False) & ")) as saleqty, "
                sql = sql & "  (select sum(v151) FROM tran2 as m  WHERE m.mastercode1 in (select code from master1 WHERE mastercode1 in (" & Nrec.Fields("code").Value & ") and m.trantype=1 and m.vchcode=tran2.vchcode " & " and m.dated >= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(2)), 0, False) & "  and m.dated <= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(3)), 0, False) & ")) as saleamt, "
                sql = sql & "  (select sum(v3) FROM tran2 as m  WHERE m.mastercode1 in (select code from master1 WHERE mastercode1 in (" & Nrec.Fields("code").Value & ") and m.trantype=1 and m.vchcode=tran2.vchcode " & " and m.dated >= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(2)), 0, False) & "  and m.dated <= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(3)), 0, False) & ")) as saleamt1, "
                ' GST is the sum of igstamt, cgstamt and sgstamt from GSTSummary rows with the
                ' same voucher and serial number as the tran2 row. If none match, the SQL sums are
                ' NULL and so is salegst, and the DBNull checks below skip it.
                sql = sql & "    (select sum(igstamt)+sum(cgstamt)+sum(sgstamt) from GSTSummary as g where g.vchcode=tran2.vchcode and g.srno=tran2.srno) as salegst"
                ' Only voucher types 9 and 3 are selected. The accumulation loop sends type 9 to
                ' the sale totals and type 3 to the return totals.
                sql = sql & " from tran2 where mastercode1 in (select code from master1 WHERE mastercode1 in (" & Nrec.Fields("code").Value & ") and  vchtype in (9,3) " & " and dated >= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(2)), 0, False) & "  and dated <= " & CommonCode.getDateUsingSrNoType(CDate(ReportFilters(3)), 0, False)
                sql = sql & " )) as v group by vchtype,mastercode1 order by mastercode1"
                Nrec1 = New Recordset : Nrec1 = QueryExecutor.RunSqlQueryReturn(sql, 1)
                ' The accumulators are reset for each group so that one group's figures never
                ' carry into the next.
                MostSt = 0 : MorecSt = 0
                MostSaleQt = 0 : MoSaleQt = 0 : mostSaleTaxable = 0 : moreSaleTaxable = 0
                MostNtQt = 0 : MostAmt = 0 : MostSaleGst = 0 : moreSaleGst = 0 : RepMastr = ""
                ' A group can return several rows, one per voucher type and item, and they are all
                ' added into the same group totals.
                While Nrec1.EOF <> True
                    ' The two halves differ only in the amount field. Filter 4 "Y" uses taxable
                    ' (the sum of v3 through saleamt1), and anything else uses Aamt (the sum of
                    ' v151). Quantity, count and GST are read the same way in both.
                    If ReportFilters(4) = "Y" Then
                        If Nrec1.Fields("vchtype").Value = 9 Then
                            If IsDBNull(Nrec1.Fields("vcount").Value) = False Then MostSt += Nrec1.Fields("vcount").Value
                            If IsDBNull(Nrec1.Fields("Sqty").Value) = False Then MostSaleQt += Nrec1.Fields("Sqty").Value
                            If IsDBNull(Nrec1.Fields("taxable").Value) = False Then mostSaleTaxable += Nrec1.Fields("taxable").Value
                            If IsDBNull(Nrec1.Fields("salegst1").Value) = False Then MostSaleGst += Nrec1.Fields("salegst1").Value
                        End If
                        If Nrec1.Fields("vchtype").Value = 3 Then
                            If IsDBNull(Nrec1.Fields("vcount").Value) = False Then MorecSt += Nrec1.Fields("vcount").Value
                            If IsDBNull(Nrec1.Fields("Sqty").Value) = False Then MoSaleQt += Nrec1.Fields("Sqty").Value
                            If IsDBNull(Nrec1.Fields("taxable").Value) = False Then moreSaleTaxable += Nrec1.Fields("taxable").Value
                            If IsDBNull(Nrec1.Fields("salegst1").Value) = False Then moreSaleGst += Nrec1.Fields("salegst1").Value
                        End If
                    Else
                        If Nrec1.Fields("vchtype").Value = 9 Then
                            If IsDBNull(Nrec1.Fields("vcount").Value) = False Then MostSt += Nrec1.Fields("vcount").Value
                            If IsDBNull(Nrec1.Fields("Sqty").Value) = False Then MostSaleQt += Nrec1.Fields("Sqty").Value
                            If IsDBNull(Nrec1.Fields("Aamt").Value) = False Then mostSaleTaxable += Nrec1.Fields("Aamt").Value
                            If IsDBNull(Nrec1.Fields("salegst1").Value) = False Then MostSaleGst += Nrec1.Fields("salegst1").Value
                        End If
                        If Nrec1.Fields("vchtype").Value = 3 Then
                            If IsDBNull(Nrec1.Fields("vcount").Value) = False Then MorecSt += Nrec1.Fields("vcount").Value
                            If IsDBNull(Nrec1.Fields("Sqty").Value) = False Then MoSaleQt += Nrec1.Fields("Sqty").Value
                            If IsDBNull(Nrec1.Fields("Aamt").Value) = False Then moreSaleTaxable += Nrec1.Fields("Aamt").Value
                            If IsDBNull(Nrec1.Fields("salegst1").Value) = False Then moreSaleGst += Nrec1.Fields("salegst1").Value
                        End If
                    End If
                    Nrec1.MoveNext()
                End While
                ' Slots 0 to 13 are emptied for each group, so a cell this group does not write
                ' never shows the previous group's value.
                TmpArr(0) = "" : TmpArr(1) = "" : TmpArr(2) = "" : TmpArr(3) = "" : TmpArr(4) = "" : TmpArr(5) = ""
                TmpArr(6) = "" : TmpArr(7) = "" : TmpArr(8) = "" : TmpArr(9) = "" : TmpArr(10) = "" : TmpArr(11) = "" : TmpArr(12) = "" : TmpArr(13) = ""
                Ist = 0

                ' Nett quantity is the plain sum of both types. For example, -10 from type 9 and 2
                ' from type 3 give -8, which the cells show negated as 8.
                MostNtQt = MostSaleQt + MoSaleQt
                ' Nett amount subtracts returns from sales. For example, 1000 - 200 gives 800.
                MostAmt = mostSaleTaxable - moreSaleTaxable

                ' With filter 7 "Y" every group gets a row, even when all its figures are zero.
                ' The Else branch lists only groups that have quantity.
                If ReportFilters(7) = "Y" Then
                    TmpArr(Ist) = Nrec.Fields("name").Value : Ist = Ist + 1
                    TmpArr(Ist) = "Units" : Ist = Ist + 1
                    ' In every mode the sale and nett quantities are shown multiplied by -1, while
                    ' the return quantity is shown unchanged. From the example above, sale shows
                    ' 10, return shows 2 and nett shows 8.
                    If ReportFilters(9) = "Nett Sale" Then
                        TmpArr(Ist) = FormatDec(MostNtQt * -1, 2)
                        ' Footer totals are strings held at the same index as the cell. A blank
                        ' slot is set to 0 first so CDbl can convert it, and the sum is
                        ' reformatted to 2 decimals after each group. For example, "" becomes 0,
                        ' then 10 is added, then the slot holds the FormatDec result for 10.
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostNtQt * -1), 2)
                        Ist = Ist + 1
                    ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                        TmpArr(Ist) = FormatDec(MostSaleQt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleQt * -1), 2)
                        Ist = Ist + 1
                        TmpArr(Ist) = FormatDec(MoSaleQt, 2)
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MoSaleQt), 2)
                        Ist = Ist + 1
                        TmpArr(Ist) = FormatDec(MostNtQt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostNtQt * -1), 2)
                        Ist = Ist + 1
                    ElseIf ReportFilters(9) = "Sales Only" Then
                        TmpArr(Ist) = FormatDec(MostSaleQt * -1, 2)
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleQt * -1), 2)
                        Ist = Ist + 1
                    ElseIf ReportFilters(9) = "Sales Return Only" Then
                        TmpArr(Ist) = FormatDec(MoSaleQt, 2)
                        If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                        Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MoSaleQt), 2)
                        Ist = Ist + 1
                    End If
                    ' Amount cells are added to the footer totals, but Avg Price fills its cell
                    ' and moves Ist on without any total.
                    If ReportFilters(6) = "Y" Then
                        If ReportFilters(9) = "Nett Sale" Then
                            TmpArr(Ist) = FormatDec(MostAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostAmt), 2)
                            Ist = Ist + 1
                            ' Avg Price is the nett amount over the negated nett quantity: 800 /
                            ' (-8 * -1) = 100. A zero quantity shows 0.00 instead of dividing.
                            If MostNtQt <> 0 Then : TmpArr(Ist) = FormatDec(MostAmt / (MostNtQt * -1), 2) : Ist = Ist + 1
                            Else : TmpArr(Ist) = FormatDec(0, 2) : Ist = Ist + 1 : End If
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            TmpArr(Ist) = FormatDec(mostSaleTaxable, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(mostSaleTaxable), 2)
                            Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(moreSaleTaxable, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleTaxable), 2)
                            Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(MostAmt, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostAmt), 2)
                            Ist = Ist + 1
                            If MostNtQt <> 0 Then : TmpArr(Ist) = FormatDec(MostAmt / (MostNtQt * -1), 2) : Ist = Ist + 1
                            Else : TmpArr(Ist) = FormatDec(0, 2) : Ist = Ist + 1 : End If
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            TmpArr(Ist) = FormatDec(mostSaleTaxable, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(mostSaleTaxable), 2)
                            Ist = Ist + 1
                            ' Sales Only divides the sale amount by the negated sale quantity. For
                            ' example, 1000 / (-10 * -1) = 100.
                            If MostSaleQt <> 0 Then : TmpArr(Ist) = FormatDec(mostSaleTaxable / (MostSaleQt * -1), 2) : Ist = Ist + 1
                            Else : TmpArr(Ist) = FormatDec(0, 2) : Ist = Ist + 1 : End If
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            TmpArr(Ist) = FormatDec(moreSaleTaxable, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleTaxable), 2)
                            Ist = Ist + 1
                            ' Sales Return Only divides the return amount by the return quantity
                            ' as it stands, with no negation. For example, 200 / 2 = 100.
                            If MoSaleQt <> 0 Then : TmpArr(Ist) = FormatDec(moreSaleTaxable / MoSaleQt, 2) : Ist = Ist + 1
                            Else : TmpArr(Ist) = FormatDec(0, 2) : Ist = Ist + 1 : End If
                        End If
                    End If
                    ' In this branch filter 7 is "Y", so the GST cells below stay empty. That
                    ' matches the header, which adds GST columns only when filter 7 is "N".
                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(9) = "Nett Sales" Then
                            If ReportFilters(7) = "N" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            If ReportFilters(7) = "N" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            If ReportFilters(7) = "N" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                            End If
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            If ReportFilters(7) = "N" Then
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            End If
                        End If
                    End If
                    ' Voucher counts are formatted to 2 decimals and are not added to the footer.
                    ' Ist is not increased after the last count because no cell follows it.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(9) = "Nett Sale" Then
                            TmpArr(Ist) = FormatDec(MostSt, 2) : Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(MorecSt, 2)
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            TmpArr(Ist) = FormatDec(MostSt, 2) : Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(MorecSt, 2)
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            TmpArr(Ist) = FormatDec(MostSt, 2)
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            TmpArr(Ist) = FormatDec(MorecSt, 2)
                        End If
                    End If
                    ' The Tag joins the report key, filters 0 to 11 and the group name with
                    ' semicolons, each field followed by a semicolon. The position of each field
                    ' is fixed by this concatenation.
                    mItem = New ListViewItem(TmpArr)
                    mItem.Tag = "SalesItemGroupWiseStandardDateRange2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) _
                                & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & Nrec.Fields("name").Value & ";"
                    MastList.Items.Add(mItem)
                Else
                    ' A group is listed only when its sale or return quantity is non-zero. A group
                    ' with amounts but zero quantity is left out. A group with sale -5 and return
                    ' 5 is still listed, although its nett quantity is 0.
                    If MostSaleQt <> 0 Or MoSaleQt <> 0 Then
                        TmpArr(Ist) = Nrec.Fields("name").Value : Ist = Ist + 1
                        TmpArr(Ist) = "Units" : Ist = Ist + 1
                        If ReportFilters(9) = "Nett Sale" Then
                            TmpArr(Ist) = FormatDec(MostNtQt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostNtQt * -1), 2)
                            Ist = Ist + 1
                        ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                            TmpArr(Ist) = FormatDec(MostSaleQt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleQt * -1), 2)
                            Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(MoSaleQt, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MoSaleQt), 2)
                            Ist = Ist + 1
                            TmpArr(Ist) = FormatDec(MostNtQt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostNtQt * -1), 2)
                            Ist = Ist + 1
                        ElseIf ReportFilters(9) = "Sales Only" Then
                            TmpArr(Ist) = FormatDec(MostSaleQt * -1, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleQt * -1), 2)
                            Ist = Ist + 1
                        ElseIf ReportFilters(9) = "Sales Return Only" Then
                            TmpArr(Ist) = FormatDec(MoSaleQt, 2)
                            If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                            Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MoSaleQt), 2)
                            Ist = Ist + 1
                        End If
                        ' The amount and Avg Price rules here match the all-groups branch: nett
                        ' amount over the negated nett quantity, and 0.00 when the divisor is
                        ' zero.
                        If ReportFilters(6) = "Y" Then
                            If ReportFilters(9) = "Nett Sale" Then
                                TmpArr(Ist) = FormatDec(MostAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostAmt), 2)
                                Ist = Ist + 1
                                If MostNtQt <> 0 Then
                                    TmpArr(Ist) = FormatDec(MostAmt / (MostNtQt * -1), 2)
                                    Ist = Ist + 1
                                Else
                                    TmpArr(Ist) = FormatDec(0, 2)
                                    Ist = Ist + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                TmpArr(Ist) = FormatDec(mostSaleTaxable, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(mostSaleTaxable), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(moreSaleTaxable, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleTaxable), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(MostAmt, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostAmt), 2)
                                Ist = Ist + 1
                                If MostNtQt <> 0 Then
                                    TmpArr(Ist) = FormatDec(MostAmt / (MostNtQt * -1), 2)
                                    Ist = Ist + 1
                                Else
                                    TmpArr(Ist) = FormatDec(0, 2)
                                    Ist = Ist + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                TmpArr(Ist) = FormatDec(mostSaleTaxable, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(mostSaleTaxable), 2)
                                Ist = Ist + 1
                                ' The Sales Only average uses the negated sale quantity, as in the
                                ' other branch.
                                If MostSaleQt <> 0 Then
                                    TmpArr(Ist) = FormatDec(mostSaleTaxable / (MostSaleQt * -1), 2)
                                    Ist = Ist + 1
                                Else
                                    TmpArr(Ist) = FormatDec(0, 2)
                                    Ist = Ist + 1
                                End If
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                TmpArr(Ist) = FormatDec(moreSaleTaxable, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleTaxable), 2)
                                Ist = Ist + 1
                                ' The Sales Return Only average divides by the return quantity
                                ' without negation, as in the other branch.
                                If MoSaleQt <> 0 Then
                                    TmpArr(Ist) = FormatDec(moreSaleTaxable / MoSaleQt, 2)
                                    Ist = Ist + 1
                                Else
                                    TmpArr(Ist) = FormatDec(0, 2)
                                    Ist = Ist + 1
                                End If
                            End If
                        End If

                        ' Unlike the all-groups branch, GST cells here are written whenever filter
                        ' 8 is "Y", without checking filter 7 again. The header adds these columns
                        ' only when filter 7 is "N".
                        If ReportFilters(8) = "Y" Then
                            If ReportFilters(9) = "Nett Sale" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                TmpArr(Ist) = FormatDec(MostSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(MostSaleGst), 2)
                                Ist = Ist + 1
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                TmpArr(Ist) = FormatDec(moreSaleGst, 2)
                                If Len(Trim(Throw_Total_Footer(Ist))) = 0 Then Throw_Total_Footer(Ist) = 0
                                Throw_Total_Footer(Ist) = FormatDec(CDbl(Throw_Total_Footer(Ist)) + CDbl(moreSaleGst), 2)
                                Ist = Ist + 1
                            End If
                        End If
                        ' Counts are written without footer totals, as in the other branch.
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(9) = "Nett Sale" Then
                                TmpArr(Ist) = FormatDec(MostSt, 2) : Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(MorecSt, 2)
                            ElseIf ReportFilters(9) = "Sales And Sales Return" Then
                                TmpArr(Ist) = FormatDec(MostSt, 2) : Ist = Ist + 1
                                TmpArr(Ist) = FormatDec(MorecSt, 2)
                            ElseIf ReportFilters(9) = "Sales Only" Then
                                TmpArr(Ist) = FormatDec(MostSt, 2)
                            ElseIf ReportFilters(9) = "Sales Return Only" Then
                                TmpArr(Ist) = FormatDec(MorecSt, 2)
                            End If
                        End If
                        mItem = New ListViewItem(TmpArr)
                        ' This Tag uses a different layout from the all-groups branch. It starts
                        ' with DateVchItemTrans and the group name, then fixed values "ALL",
                        ' "ONE", "Date-Wise" and "Main", the material center name from filter 1,
                        ' the dates from filters 2 and 3, and filters 5, 6, 8, 4 and 9. Empty
                        ' fields keep their positions in the layout.
                        mItem.Tag = "DateVchItemTrans;" & Nrec.Fields("name").Value & ";" & "ALL" & ";" & "" & ";" & "" & ";" & "ONE" & ";" & "" & ";" & ReportFilters(1) & ";" & "Date-Wise" & ";" & "" & ";" & ReportFilters(2) & ";" & "" & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "Main" & ";" & ReportFilters(6) & ";" & ReportFilters(8) & ";" & ReportFilters(4) & ";" & ReportFilters(9) & ";"
                        MastList.Items.Add(mItem)
                    End If
                End If
                ' The outer record moves only after the group's row has been decided, so an early
                ' Exit While leaves the current group unlisted.
                Nrec.MoveNext()
            End While
        End If
        ' Both the short path and a full build end here. The abort and enter flags are set, the
        ' progress bar is hidden, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
