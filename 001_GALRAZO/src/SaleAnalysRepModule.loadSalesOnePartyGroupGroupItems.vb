' Builds the sale analysis grid for one party group and one item group. It lays out ListView
' columns from the filter flags, then lists the items of the chosen item group. For each item it
' runs one aggregate query over the transaction tables, restricted to accounts of the chosen party
' group and to the date range. The totals come back as a single row of scalar subqueries and
' become display strings in the same column order as the headers; quantity, amount and tax columns
' also accumulate into Throw_Total_Footer. ReportReload, AppGlobals.reportAbort and
' AppGlobals.tmpentercnt carry state between this method and the calling form. Headers and row
' values are built in parallel branches, so a column change must be made in the header block and
' in both row branches to keep positions aligned.
Imports VB = Microsoft.VisualBasic
Imports ADODB

Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' ReportFilters positions used here: 0 and 1 are shown as the item group and account group
    ''' names, and 2 is a "Y"/"N" flag whose "Y" adds a material center filter named by 3. Positions
    ''' 4 and 5 are the from and to dates, 6 picks the quantity mode, 7 is a SQL expression for the
    ''' item name, and 8 is "Y" to list items with no movement. Positions 9, 10, 11, 13 and 14 are
    ''' "Y" flags for the amount, tax, voucher count, alternate quantity and sub quantity columns.
    ''' </summary>
    Public Sub loadSalesOnePartyGroupGroupItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ProgressIndex counts the item being processed and starts at 1, so the bar reaches 100 on
        ' the last item.
        Dim ProgressIndex As Long
        ' A call made while the refresh box is checked and ReportReload is already True does no
        ' work: it marks the run finished and aborted, hides the bar and returns. Any other call
        ' sets ReportReload to True, so the next call with the box checked is the one that returns
        ' early; the caller must reset ReportReload to get a reload in that state.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process the hidden progress bar before control goes back to
            ' the caller.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        ' The heading is set on every real run, because the same label is shared by the module's
        ' other reports.
        LableHading.Text = "One Party Group - Group of Item Sale Analysis"
        ' Items and columns are both cleared because the column set depends on the filters and can
        ' differ between runs; stale columns would not line up with the new cells.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' clearLabels1 also receives the footer array and runs before any total is added below, so
        ' each run starts its footer sums from whatever state that call leaves.
        clearLabels1(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Account Group Name  : " & ReportFilters(1)
        Lbl_Header3.Text = "Item Group Name  : " & ReportFilters(0)
        ' The material center line appears only for "Y", the same flag that adds the mastercode2
        ' filter to every query below.
        If ReportFilters(2) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
        ' Companies of SpecialDateType get their dates through ConvertDateToYMD, and all others
        ' get day, month and four-digit year separated by dashes. CDate requires filters 4 and 5
        ' to be convertible to dates, or the call throws before any row loads.
        If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
            Lbl_Header5.Text = "From : " & ConvertDateToYMD(CDate(ReportFilters(4))) & " To : " & ConvertDateToYMD(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        '' mastlist
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
        ' Header order must match the order in which the row code fills ItemsArr: item, unit,
        ' optional alt pair, optional sub pair, quantities, amounts with average price, tax, then
        ' voucher counts.
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        ' Each alternate or sub option adds a value column and a unit-name column, and the row
        ' code writes both cells under the same flags.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add(" Alt Unit", 80, HorizontalAlignment.Left)
        End If
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
        End If
        ' ReportFilters(6) must be one of these four exact strings. Any other value adds no
        ' quantity, amount, tax or count columns, and the row code fills none either, so only
        ' item, unit and any alt/sub cells appear.
        If ReportFilters(6) = "Net Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales Only" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If
        ' In every mode that has amounts, the amount columns end with Avg Price; the rows fill it,
        ' but no footer total is kept for it.
        If ReportFilters(9) = "Y" Then
            If ReportFilters(6) = "Net Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Only the header text depends on the date type and on Comp_GSTType. Whichever label is
        ' shown, the row values for these columns always come from the gstsummary sums.
        If ReportFilters(10) = "Y" Then
            If AppGlobals.Comp_CompanyDateType = SpecialDateType Then
                If ReportFilters(6) = "Net Sale" Then
                    MastList.Columns.Add("Vat Amt", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                    MastList.Columns.Add("Vat Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("Vat Amt (sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales Only" Then
                    MastList.Columns.Add("Vat Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales Return Only" Then
                    MastList.Columns.Add("Vat Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                If AppGlobals.Comp_GSTType <> "VAT" Then
                    If ReportFilters(6) = "Net Sale" Then
                        MastList.Columns.Add("GST Amt", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                    End If
                Else
                    If ReportFilters(6) = "Net Sale" Then
                        MastList.Columns.Add("TRN/TIN Amt", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        MastList.Columns.Add("TRN/TIN Amt (Sale)", 100, HorizontalAlignment.Right)
                        MastList.Columns.Add("TRN/TIN Amt (sale Return)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        MastList.Columns.Add("TRN/TIN Amt (Sale)", 100, HorizontalAlignment.Right)
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        MastList.Columns.Add("TRN/TIN Amt (sale Return)", 100, HorizontalAlignment.Right)
                    End If
                End If
            End If
        End If
        ' Voucher count columns are narrower at 60 and, like Avg Price, get no footer total.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(6) = "Net Sale" Then
                MastList.Columns.Add("No. of vch", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            End If
        End If
        ' Column widths and the details view are set only after every column exists, and
        ' loadGridCol then receives this report's key string with the finished column set.
        setListViewColumnWidth(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        '' Load Column
        loadGridCol("SalesOnePartyGroupGroupItems", MastList)

        '' to load items


        Dim ItemsArr(20) As String
        ' ItemsArr has 21 slots, 0 to 20. The widest row, Sales And Sales Return with every option
        ' on, uses 17 of them (item, unit, two alt, two sub, three quantities, four amount, two
        ' tax, two count), which is indices 0 to 16. BeginUpdate suspends repainting until
        ' EndUpdate, and both ways out of the item loop call EndUpdate.
        MastList.BeginUpdate()
        Dim rsItems As New ADODB.Recordset
        Dim Mrow As ListViewItem
        ' Sale totals come from vchtype 9 rows and return totals from vchtype 3 rows, while the
        ' Nett totals sum both types in one subquery.
        Dim SaleVch As Double
        Dim SrtnVch As Double
        Dim SaleQty As Double
        Dim SrtnQty As Double
        Dim SaleAmt As Double
        Dim SrtnAmt As Double
        Dim NettSaleQty As Double
        Dim NettSaleAmt As Double
        Dim SaleGstAmt As Double
        Dim SrtnGSTAmt As Double
        ' ColCount is the next free slot in ItemsArr and also the index into Throw_Total_Footer,
        ' so each value's running total lands at the same position as its column.
        Dim ColCount As Integer
        Dim AltSaleQty As Double
        Dim SubSaleQty As Double
        Dim SQLstr As String = ""
        Dim SQLstr1 As String = ""
        ' ReportFilters(7) is spliced in both as the Itemname expression and as the sort key, so
        ' it must be a valid expression over master1. Unit, altunit and subunit are names looked
        ' up in master1 by the codes held in v1, v4 and v8; a code with no match gives a null
        ' name.
        SQLstr = "select (" & ReportFilters(7) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit,"
        SQLstr = SQLstr & "    v4 as altqty, (select m.name from master1 as m where m.code=master1.v4) as altunit, "
        SQLstr = SQLstr & "  v8 as subqty, (select m.name from master1 as m where m.code=master1.v8) as subunit "
        ' MasterName2Code turns the item group name into the list spliced into the IN clause. Only
        ' master1 rows with mastertype 6 whose parentgrp is in that list are reported, sorted by
        ' the name expression.
        SQLstr = SQLstr & "    from master1 where mastertype=6 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(0), 5, 0) & ") order by " & ReportFilters(7) & ""
        ' rsItems drives the outer loop, and each of its records yields at most one grid row.
        rsItems = AppGlobals.RunSqlQueryReturn(SQLstr, 1)

        REM Added To for Progress.Bar
        ProgressIndex = 1

        Do While Not rsItems.EOF
            ' The abort flag is checked before each item so the form can stop a long run, and
            ' EndUpdate is called before leaving so painting is not left suspended. Nothing in
            ' this method sets reportAbort to False, so the caller must clear it before the run or
            ' the loop stops at the first item.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                Exit Sub
            End If
            ' The bar shows the share of items started: with 4 items it reads 25, 50, 75 and 100.
            ' The loop body never runs on an empty recordset, so a RecordCount of zero is never
            ' used as a divisor here.
            PrgressBar.Value = ProgressIndex / rsItems.RecordCount * 100
            ProgressIndex = ProgressIndex + 1

            ' All totals are reset for each item because the aggregate query returns no row when
            ' the item has no matching line in the range. The read loop is then skipped, and
            ' without this reset the previous item's values would be shown again.
            SaleVch = 0
            SrtnVch = 0
            SaleQty = 0
            SrtnQty = 0
            NettSaleQty = 0
            SaleAmt = 0
            SrtnAmt = 0
            NettSaleAmt = 0
            ' ColCount restarts at 0 so that each row and its footer indices begin at the first
            ' column.
            ColCount = 0
            AltSaleQty = 0
            SubSaleQty = 0
            SaleGstAmt = 0
            SrtnGSTAmt = 0
            '' Sales Qty
            SQLstr1 = ""
            ' One query per item returns all of that item's totals as scalar subqueries on a
            ' single row. The outer SELECT DISTINCT mastercode1 over tran2 is filtered to this one
            ' item code, so all matching lines collapse to one row. Each subquery limits vouchers,
            ' through tran1, to accounts with mastertype 2 whose parentgrp is in the party group
            ' list, and to the date range.
            SQLstr1 = "select DISTINCT mastercode1 "
            ' The voucher counts count a derived table of DISTINCT vchcode, so a voucher with
            ' several lines of this item counts once; a sale voucher holding three such lines adds
            ' 1 to salevch.
            SQLstr1 = SQLstr1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9)"
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " ) "
            ' Every fragment closes its parentheses and appends its alias only in the "Y" or "N"
            ' branch, so ReportFilters(2) must be exactly one of those two values for the SQL to
            ' be complete. With "Y", the mastercode2 test comes after the tran1 subquery closes,
            ' so it filters tran2 lines, not vouchers.
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as m ) as salevch"
            End If

            SQLstr1 = SQLstr1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (3)  "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as v ) as srtnvch"
            End If


            ' Quantities sum v145 over tran2 lines with trantype 1 only; the sale and return
            ' subqueries use the same column and differ only in vchtype 9 or 3.
            SQLstr1 = SQLstr1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9)  "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as saleqty"
            End If
            ' The alt and sub quantity subqueries are added only under the same flags that make
            ' the read loop ask for those fields. If a flag were changed on one side only, the
            ' read would ask ADO for a field the query never produced.
            If ReportFilters(13) = "Y" Then
                SQLstr1 = SQLstr1 & ",(select sum(v146) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9)  "
                SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
                If ReportFilters(2) = "Y" Then
                    SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as altsaleqty"
                ElseIf ReportFilters(2) = "N" Then
                    SQLstr1 = SQLstr1 & ") as altsaleqty"
                End If
            End If
            If ReportFilters(14) = "Y" Then
                SQLstr1 = SQLstr1 & ",(select sum(v147) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9)  "
                SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
                If ReportFilters(2) = "Y" Then
                    SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as subsaleqty"
                ElseIf ReportFilters(2) = "N" Then
                    SQLstr1 = SQLstr1 & ") as subsaleqty"
                End If
            End If
            ' The return quantity repeats the sale quantity subquery with vchtype 3 in both the
            ' tran2 and tran1 tests.
            SQLstr1 = SQLstr1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (3) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as srtnqty"
            End If

            ' nettsaleqty sums v145 over both voucher types in one pass, so its value depends on
            ' the signs the two types store. The magnitude is taken when the row is read.
            SQLstr1 = SQLstr1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9,3) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as nettsaleqty"
            End If


            ' Amounts sum v3 under the same filters as the quantities, in the order sale, return,
            ' then both types together.
            SQLstr1 = SQLstr1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as saleamt"
            End If

            SQLstr1 = SQLstr1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (3) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as srtnamt"
            End If

            SQLstr1 = SQLstr1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsItems.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9,3) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as nettsaleamt"
            End If

            ' Tax comes from gstsummary matched on itemcode, adding the three tax columns on each
            ' row. Under SQL rules, a row where any of the three is null contributes nothing to
            ' the sum.
            SQLstr1 = SQLstr1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rsItems.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (9) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as salegstamt"
            End If

            SQLstr1 = SQLstr1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rsItems.Fields("code").Value & ") " & " and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & AppGlobals.MasterName2Code(ReportFilters(1), 1, 0) & ")) and  vchtype in (3) "
            SQLstr1 = SQLstr1 & " and dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(2) = "N" Then
                SQLstr1 = SQLstr1 & ") as srtngstamt"
            End If


            ' The outer FROM only decides whether a row comes back. It needs at least one trantype
            ' 1 line of this item with vchtype 9 or 3 in the range, plus the material center for
            ' "Y", but it does not check the party group. An item sold only to other groups
            ' therefore returns a row with null sums and zero counts, and its totals stay zero.
            SQLstr1 = SQLstr1 & " FROM tran2 as t  WHERE t.mastercode1 in (" & rsItems.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3)  "
            SQLstr1 = SQLstr1 & " and t.dated >= " & FromDate(CDate(ReportFilters(4)), 0, False) & "  and t.dated <= " & FromDate(CDate(ReportFilters(5)), 0, False) & ""
            If ReportFilters(2) = "Y" Then
                SQLstr1 = SQLstr1 & " and t.mastercode2 in (" & AppGlobals.MasterName2Code(ReportFilters(3), 11, 0) & ")"
            End If

            Dim rsSaleAmt As New ADODB.Recordset
            ' A new recordset is created and run for every item, so the number of queries grows
            ' with the size of the item group.
            rsSaleAmt = AppGlobals.RunSqlQueryReturn(SQLstr1, 1)

            ' At most one row is expected, because the subqueries do not refer to the outer row
            ' and DISTINCT collapses it. The loop still handles no row, leaving every total at
            ' zero.
            Do While Not rsSaleAmt.EOF
                '' Sale Vch
                If IsDBNull(rsSaleAmt.Fields("salevch").Value) = False Then
                    SaleVch = CDbl(rsSaleAmt.Fields("salevch").Value)
                End If
                '' Srtn Vch
                If IsDBNull(rsSaleAmt.Fields("srtnvch").Value) = False Then
                    SrtnVch = CDbl(rsSaleAmt.Fields("srtnvch").Value)
                End If
                '' Sale Qty
                If IsDBNull(rsSaleAmt.Fields("saleqty").Value) = False Then
                    ' Quantities are shown as magnitudes: a summed -10 becomes 10 and 10 stays 10,
                    ' so sale, return and net quantities are never negative here.
                    If rsSaleAmt.Fields("saleqty").Value < 0 Then
                        SaleQty = rsSaleAmt.Fields("saleqty").Value * -1
                    Else
                        SaleQty = CDbl(rsSaleAmt.Fields("saleqty").Value)
                    End If
                End If
                If ReportFilters(13) = "Y" Then
                    If IsDBNull(rsSaleAmt.Fields("altsaleqty").Value) = False Then
                        If rsSaleAmt.Fields("altsaleqty").Value < 0 Then
                            AltSaleQty = rsSaleAmt.Fields("altsaleqty").Value * -1
                        Else
                            AltSaleQty = CDbl(rsSaleAmt.Fields("altsaleqty").Value)
                        End If
                    End If
                End If
                If ReportFilters(14) = "Y" Then
                    If IsDBNull(rsSaleAmt.Fields("subsaleqty").Value) = False Then
                        If rsSaleAmt.Fields("subsaleqty").Value < 0 Then
                            SubSaleQty = rsSaleAmt.Fields("subsaleqty").Value * -1
                        Else
                            SubSaleQty = CDbl(rsSaleAmt.Fields("subsaleqty").Value)
                        End If
                    End If
                End If
                '' Srtn Qty
                If IsDBNull(rsSaleAmt.Fields("srtnqty").Value) = False Then
                    If rsSaleAmt.Fields("srtnqty").Value < 0 Then
                        SrtnQty = rsSaleAmt.Fields("srtnqty").Value * -1
                    Else
                        SrtnQty = CDbl(rsSaleAmt.Fields("srtnqty").Value)
                    End If
                End If
                '' Nett Sale Qty
                If IsDBNull(rsSaleAmt.Fields("nettsaleqty").Value) = False Then
                    If rsSaleAmt.Fields("nettsaleqty").Value < 0 Then
                        NettSaleQty = rsSaleAmt.Fields("nettsaleqty").Value * -1
                    Else
                        NettSaleQty = CDbl(rsSaleAmt.Fields("nettsaleqty").Value)
                    End If
                End If
                '' Sale Amt
                If IsDBNull(rsSaleAmt.Fields("saleamt").Value) = False Then
                    ' Amounts keep the sign they were summed with, unlike quantities.
                    SaleAmt = CDbl(rsSaleAmt.Fields("saleamt").Value)
                End If
                '' Srtn Amt
                If IsDBNull(rsSaleAmt.Fields("srtnamt").Value) = False Then
                    SrtnAmt = CDbl(rsSaleAmt.Fields("srtnamt").Value)
                End If
                '' Nett Sale Amt
                If IsDBNull(rsSaleAmt.Fields("nettsaleamt").Value) = False Then
                    NettSaleAmt = CDbl(rsSaleAmt.Fields("nettsaleamt").Value)
                End If
                '' Sale Gst Amt
                If IsDBNull(rsSaleAmt.Fields("salegstamt").Value) = False Then
                    ' Tax sums are negated: a gstsummary total of -18 is shown as 18, and a total
                    ' of 18 is shown as -18.
                    SaleGstAmt = CDbl(rsSaleAmt.Fields("salegstamt").Value * -1)
                End If

                '' Srtn Gst Amt
                If IsDBNull(rsSaleAmt.Fields("srtngstamt").Value) = False Then
                    SrtnGSTAmt = CDbl(rsSaleAmt.Fields("srtngstamt").Value * -1)
                End If


                rsSaleAmt.MoveNext()
            Loop
            ' Only slots 0 to 17 are blanked, which covers the widest 17-value row; slots 18 to 20
            ' are never written.
            For N As Integer = 0 To 17
                ItemsArr(N) = ""   '' blank entry
            Next


            ' With ReportFilters(8) set to "Y", every item gets a row, even one with all zeros.
            ' Otherwise the second branch keeps only items with a nonzero sale or return quantity.
            ' Both branches build the same sequence of cells and must be kept in step.
            If ReportFilters(8) = "Y" Then
                ItemsArr(ColCount) = rsItems.Fields("Itemname").Value
                ColCount = ColCount + 1
                ItemsArr(ColCount) = rsItems.Fields("unit").Value
                ColCount = ColCount + 1
                If ReportFilters(13) = "Y" Then
                    ItemsArr(ColCount) = FormatDecimal(AltSaleQty, 2)
                    ' A footer slot that is still blank is seeded with 0 before the first add. The
                    ' running total is kept as a formatted string and parsed back with CDbl for
                    ' each item: blank becomes 0, adding 12.5 and then 3 leaves 15.5, formatted to
                    ' 2 places.
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + AltSaleQty, 2)
                    ColCount = ColCount + 1
                    ' Alt and sub unit names can be null from the lookup and become empty strings,
                    ' so a missing unit leaves a blank cell.
                    ItemsArr(ColCount) = If(IsDBNull(rsItems.Fields("altunit").Value), "", CStr(rsItems.Fields("altunit").Value))
                    ColCount = ColCount + 1
                End If
                If ReportFilters(14) = "Y" Then
                    ItemsArr(ColCount) = FormatDecimal(SubSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SubSaleQty, 2)
                    ColCount = ColCount + 1
                    ItemsArr(ColCount) = If(IsDBNull(rsItems.Fields("subunit").Value), "", CStr(rsItems.Fields("subunit").Value))
                    ColCount = ColCount + 1
                End If
                ' The quantity block fills one column for Net Sale, Sales Only or Sales Return
                ' Only and three for Sales And Sales Return, in header order, each with its footer
                ' total.
                If ReportFilters(6) = "Net Sale" Then
                    ItemsArr(ColCount) = FormatDecimal(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + NettSaleQty, 2)
                    ColCount = ColCount + 1

                ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                    ' Sale, return and net quantities are each totalled separately in the footer,
                    ' at the positions of their own columns.
                    ItemsArr(ColCount) = FormatDecimal(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleQty, 2)
                    ColCount = ColCount + 1
                    ItemsArr(ColCount) = FormatDecimal(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnQty, 2)
                    ColCount = ColCount + 1
                    ItemsArr(ColCount) = FormatDecimal(NettSaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + NettSaleQty, 2)
                    ColCount = ColCount + 1

                ElseIf ReportFilters(6) = "Sales Only" Then
                    ItemsArr(ColCount) = FormatDecimal(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleQty, 2)
                    ColCount = ColCount + 1
                ElseIf ReportFilters(6) = "Sales Return Only" Then
                    ItemsArr(ColCount) = FormatDecimal(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                    Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnQty, 2)
                    ColCount = ColCount + 1
                End If

                If ReportFilters(9) = "Y" Then
                    If ReportFilters(6) = "Net Sale" Then
                        ' In Net Sale mode the amount is sale minus return, and the average price
                        ' divides that by the net quantity: 1000 sold, 200 returned and a net
                        ' quantity of 40 give 800 and 20.
                        ItemsArr(ColCount) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleAmt - SrtnAmt), 2)
                        ColCount = ColCount + 1
                        ' A zero quantity shows an average of 0 instead of dividing, which for
                        ' Double would give an infinite or undefined value.
                        If NettSaleQty <> 0 Then
                            ItemsArr(ColCount) = FormatDecimal((SaleAmt - SrtnAmt) / NettSaleQty, 2)

                            ColCount = ColCount + 1
                        Else
                            ItemsArr(ColCount) = FormatDecimal(0, 2)

                            ColCount = ColCount + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        ' Sales And Sales Return shows both amounts, their difference and the
                        ' average over the net quantity, and totals the first three.
                        ItemsArr(ColCount) = FormatDecimal(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleAmt, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnAmt, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleAmt - SrtnAmt), 2)
                        ColCount = ColCount + 1
                        If NettSaleQty <> 0 Then
                            ItemsArr(ColCount) = FormatDecimal((SaleAmt - SrtnAmt) / NettSaleQty, 2)
                            ColCount = ColCount + 1
                        Else
                            ItemsArr(ColCount) = FormatDecimal(0, 2)
                            ColCount = ColCount + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        ' Sales Only averages over the sale quantity alone: 600 over 30 gives 20.
                        ItemsArr(ColCount) = FormatDecimal(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleAmt, 2)
                        ColCount = ColCount + 1
                        If SaleQty <> 0 Then
                            ItemsArr(ColCount) = FormatDecimal(SaleAmt / SaleQty, 2)
                            ColCount = ColCount + 1
                        Else
                            ItemsArr(ColCount) = FormatDecimal(0, 2)
                            ColCount = ColCount + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        ' Sales Return Only averages the return amount over the return quantity,
                        ' with 0 when that quantity is zero.
                        ItemsArr(ColCount) = FormatDecimal(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnAmt, 2)
                        ColCount = ColCount + 1
                        If SrtnQty <> 0 Then
                            ItemsArr(ColCount) = FormatDecimal(SrtnAmt / SrtnQty, 2)
                            ColCount = ColCount + 1
                        Else
                            ItemsArr(ColCount) = FormatDecimal(0, 2)
                            ColCount = ColCount + 1
                        End If
                    End If
                End If
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(6) = "Net Sale" Then
                        ' Net tax is sale tax minus return tax after both were negated: gstsummary
                        ' totals of -18 and -4 become 18 and 4, giving 14.
                        ItemsArr(ColCount) = FormatDecimal(SaleGstAmt - SrtnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleGstAmt - SrtnGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(SrtnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnGSTAmt, 2)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleGstAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SrtnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCount = ColCount + 1
                    End If

                End If
                ' Voucher counts go through FormatDecimal like amounts but are not totalled. In
                ' Net Sale mode the cell is the difference of the two counts: 5 sale vouchers and
                ' 2 return vouchers give 3.
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(6) = "Net Sale" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleVch - SrtnVch, 2)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleVch, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(SrtnVch, 2)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleVch, 2)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SrtnVch, 2)
                        ColCount = ColCount + 1
                    End If
                End If


                ' LoadListViewData receives the filled array and the item code, and the same array
                ' then becomes the new row's cells.
                LoadListViewData(MastList, ItemsArr, 0, 1, 1, 1, CLng(rsItems.Fields("code").Value))
                Mrow = New ListViewItem(ItemsArr)
                ' The Tag packs the party group, this row's item name and the other filters into
                ' one semicolon-separated string that starts with "SalesOneItemGroupofParties".
                ' Counting that marker as field 0, fields 9 and 10 are fixed at "N". Anything that
                ' splits the Tag relies on this order, and an item name containing a semicolon
                ' would shift every later field.
                Mrow.Tag = "SalesOneItemGroupofParties;" & ReportFilters(1) & ";" & rsItems.Fields("Itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                MastList.Items.Add(Mrow)
            Else
                ' The filter tests SaleQty and SrtnQty even in Net Sale mode, so an item whose
                ' sales and returns cancel to a zero net quantity is still listed.
                If SaleQty <> 0 Or SrtnQty <> 0 Then
                    ItemsArr(ColCount) = rsItems.Fields("Itemname").Value
                    ColCount = ColCount + 1
                    ItemsArr(ColCount) = rsItems.Fields("unit").Value
                    ColCount = ColCount + 1
                    ' From here the cells match the unfiltered branch one for one, so that
                    ' headers, cells and footer indices line up in both.
                    If ReportFilters(13) = "Y" Then
                        ItemsArr(ColCount) = FormatDecimal(AltSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + AltSaleQty, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = If(IsDBNull(rsItems.Fields("altunit").Value), "", CStr(rsItems.Fields("altunit").Value))
                        ColCount = ColCount + 1
                    End If
                    If ReportFilters(14) = "Y" Then
                        ItemsArr(ColCount) = FormatDecimal(SubSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SubSaleQty, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = If(IsDBNull(rsItems.Fields("subunit").Value), "", CStr(rsItems.Fields("subunit").Value))
                        ColCount = ColCount + 1
                    End If

                    If ReportFilters(6) = "Net Sale" Then
                        ItemsArr(ColCount) = FormatDecimal(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + NettSaleQty, 2)
                        ColCount = ColCount + 1

                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleQty, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnQty, 2)
                        ColCount = ColCount + 1
                        ItemsArr(ColCount) = FormatDecimal(NettSaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + NettSaleQty, 2)
                        ColCount = ColCount + 1

                    ElseIf ReportFilters(6) = "Sales Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleQty, 2)
                        ColCount = ColCount + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        ItemsArr(ColCount) = FormatDecimal(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                        Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnQty, 2)
                        ColCount = ColCount + 1
                    End If

                    ' The amount cells and average prices follow the same per-mode rules and
                    ' zero-quantity guards as the unfiltered branch.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(6) = "Net Sale" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleAmt - SrtnAmt), 2)
                            ColCount = ColCount + 1
                            If NettSaleQty <> 0 Then
                                ItemsArr(ColCount) = FormatDecimal((SaleAmt - SrtnAmt) / NettSaleQty, 2)
                                ColCount = ColCount + 1
                            Else
                                ItemsArr(ColCount) = FormatDecimal(0, 2)
                                ColCount = ColCount + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleAmt, 2)
                            ColCount = ColCount + 1
                            ItemsArr(ColCount) = FormatDecimal(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnAmt, 2)
                            ColCount = ColCount + 1
                            ItemsArr(ColCount) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleAmt - SrtnAmt), 2)
                            ColCount = ColCount + 1
                            If NettSaleQty <> 0 Then
                                ItemsArr(ColCount) = FormatDecimal((SaleAmt - SrtnAmt) / NettSaleQty, 2)
                                ColCount = ColCount + 1
                            Else
                                ItemsArr(ColCount) = FormatDecimal(0, 2)
                                ColCount = ColCount + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleAmt, 2)
                            ColCount = ColCount + 1
                            If SaleQty <> 0 Then
                                ItemsArr(ColCount) = FormatDecimal(SaleAmt / SaleQty, 2)
                                ColCount = ColCount + 1
                            Else
                                ItemsArr(ColCount) = FormatDecimal(0, 2)
                                ColCount = ColCount + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnAmt, 2)
                            ColCount = ColCount + 1
                            If SrtnQty <> 0 Then
                                ItemsArr(ColCount) = FormatDecimal(SrtnAmt / SrtnQty, 2)
                                ColCount = ColCount + 1
                            Else
                                ItemsArr(ColCount) = FormatDecimal(0, 2)
                                ColCount = ColCount + 1
                            End If
                        End If
                    End If
                    ' Tax cells and their footer totals in this branch are formatted to 2 places.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(6) = "Net Sale" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleGstAmt - SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + CDbl(SaleGstAmt - SrtnGSTAmt), 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleGstAmt, 2)
                            ColCount = ColCount + 1
                            ItemsArr(ColCount) = FormatDecimal(SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnGSTAmt, 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleGstAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SaleGstAmt, 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(ColCount))) = 0 Then Throw_Total_Footer(ColCount) = 0
                            Throw_Total_Footer(ColCount) = FormatDecimal(CDbl(Throw_Total_Footer(ColCount)) + SrtnGSTAmt, 2)
                            ColCount = ColCount + 1
                        End If

                    End If
                    ' Voucher counts again get no footer total, and Net Sale shows the difference
                    ' of the two counts.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(6) = "Net Sale" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleVch - SrtnVch, 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleVch, 2)
                            ColCount = ColCount + 1
                            ItemsArr(ColCount) = FormatDecimal(SrtnVch, 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SaleVch, 2)
                            ColCount = ColCount + 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            ItemsArr(ColCount) = FormatDecimal(SrtnVch, 2)
                            ColCount = ColCount + 1
                        End If
                    End If


                    ' Row creation and the Tag repeat the unfiltered branch, and the two must
                    ' change together.
                    LoadListViewData(MastList, ItemsArr, 0, 1, 1, 1, CLng(rsItems.Fields("code").Value))
                    Mrow = New ListViewItem(ItemsArr)
                    Mrow.Tag = "SalesOneItemGroupofParties;" & ReportFilters(1) & ";" & rsItems.Fields("Itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & "N" & ";" & "N" & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                    MastList.Items.Add(Mrow)

                End If
            End If

            ' MoveNext is reached for every item, whether or not a row was added, so filtered-out
            ' items still advance the progress bar.
            rsItems.MoveNext()

        Loop
        ' Normal completion sets the same flags as the early exit, so the form sees the run as
        ' finished. reportAbort is left True afterwards, which is why a later run needs it cleared
        ' first.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
