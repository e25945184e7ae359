' Builds an item-wise sales analysis for one item group over a date range and shows it in a
' ListView, one row per item and unit, with running footer totals. The method does one of two
' things. If the refresh box is ticked and a build is already flagged as loaded, it stops the
' report. Otherwise it rebuilds the columns from the ReportFilters switches and queries the
' database. It first fetches the items under the chosen group, then runs one aggregate query per
' item against tran2 and gstsummary, and writes each result row into cells and footer slots whose
' positions must match the columns added earlier. On the way out it resets the shared AppGlobals
' flags tmpentercnt and reportAbort and hides the progress bar.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class MixReport
    ''' <summary>
    ''' The method depends on positional entries in ReportFilters. Entry 0 is the group name, 1 the
    ''' MC switch, 2 the MC name, 3 and 4 the start and end dates, 6 the amount columns switch, 7
    ''' the ad hoc row switch, 8 the GST column switch, 9 the voucher count switch and 10 the report
    ''' mode. Throw_Total_Footer is filled slot by slot in step with the list columns. ReportReload
    ''' is passed ByRef, so the caller sees it become True as soon as a build starts.
    ''' </summary>
    Public Sub loadonclickItemWiseGrpDateRangeSaleAnalysis(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' mbox3 is used only to turn master names into codes through MasterName2Code. It is called
        ' once for the item group, with 5 as its second argument. In the MC branch it is also
        ' called once per item for the MC name, with 11 as its second argument.
        Dim mbox3 As GALRAZO.MasterService = AppGlobals.MasterData
        ' pubvalue counts the summary rows of the current item, starting from 1, and drives the
        ' progress bar. It is reset for each item.
        Dim pubvalue As Long
        ' A second request while a build is flagged as loaded becomes a stop request. With the
        ' refresh box ticked and ReportReload already True, nothing is rebuilt and only the abort
        ' flags are raised. Control then falls through End If to exitreport, which sets the same
        ' values again.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            ' This is the same reportAbort flag that the row loop below checks before handling
            ' each summary row.
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending messages, so the hidden progress bar is
            ' repainted before the method carries on to exitreport.
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Marking the report as loaded at the start means that the next call with the refresh
            ' box ticked takes the stop branch above instead of building again.
            ReportReload = True
            'screen title
            LableHading.Text = "Item Wise Grp Sales Analysis"
            ' Both items and columns are cleared because the column set depends on the mode and
            ' the switches. Columns left from an earlier run with different filters would
            ' otherwise stay in the grid and shift every cell written later.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            'reset report properties
            clearReportsSettings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Name and unit always take positions 0 and 1, and each column added after them takes
            ' the next position. The fill code below writes cells and footer totals through a
            ' counter that starts at 2 and follows the same order: quantities, then amounts, then
            ' GST, then voucher counts. Any column added, removed or moved here needs the matching
            ' change in every fill block for that mode.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Unit", 100, HorizontalAlignment.Left)
            ' Item(10) selects one of four modes by exact text. For any other value no value
            ' columns are added. In that case, with ad hoc rows on, each row carries only name and
            ' unit, and with ad hoc rows off no row is added at all, because none of the mode
            ' tests in the fill code match.
            If ReportFilters.Item(10) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)
                ' With Item(6) set to "Y", this mode adds three amount columns and an average
                ' price column. The average is later worked out per row as amount divided by
                ' quantity.
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
                End If
                ' In every mode the GST column comes after the amount columns and before the
                ' voucher count columns. The fill blocks test Item(6), Item(8) and Item(9) in that
                ' same order.
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(9) = "Y" Then
                    ' These two count columns, sale vouchers and then return vouchers, are the
                    ' last columns of this mode. That is why the fill code does not advance its
                    ' counter after writing the return count.
                    MastList.Columns.Add("No. of Vch (Sales)", 90, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of Vch (S Return)", 90, HorizontalAlignment.Right)

                End If
            ElseIf ReportFilters.Item(10) = "Nett Sale" Then
                ' Nett Sale shows only the combined figures, with quantity and amount summed over
                ' both voucher types together, plus an optional sale voucher count.
                MastList.Columns.Add("Nett Sales Qty.", 120, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Nett Sales Amt.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("No. of Vch (Sales)", 130, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters.Item(10) = "Sales Only" Then
                ' Sales Only shows the sale-side figures, which the query takes from the vchtype 9
                ' subqueries.
                MastList.Columns.Add("Sales Qty.", 120, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Sales Amt.", 120, HorizontalAlignment.Right)
                    MastList.Columns.Add("Avg. Price", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("No. of Vch (Sales)", 130, HorizontalAlignment.Right)
                End If
            ElseIf ReportFilters.Item(10) = "Sales Return Only" Then
                ' Sales Return Only shows the return-side figures, which the query takes from the
                ' vchtype 3 subqueries.
                MastList.Columns.Add("Return Qty.", 120, HorizontalAlignment.Right)
                If ReportFilters.Item(6) = "Y" Then
                    MastList.Columns.Add("Return Amt.", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(8) = "Y" Then
                    MastList.Columns.Add("GST Amt.", 120, HorizontalAlignment.Right)
                End If
                If ReportFilters.Item(9) = "Y" Then
                    MastList.Columns.Add("No. of Vch (S Return)", 130, HorizontalAlignment.Right)

                End If
            End If
            ' The MC header is shown only when Item(1) is exactly "Y". The query choice below
            ' tests for "N", so any other value filters by MC but does not show this header.
            If ReportFilters.Item(1) = "Y" Then
                Lbl_Header2.Text = "MC Name : " & ReportFilters.Item(2)
            End If
            ' When the company date type equals xbl_english, the header passes the raw filter
            ' values through xeng. Otherwise the values are parsed with CDate and shown in
            ' dd-MM-yyyy form.
            If AppGlobals.Comp_CompanyDateType = xbl_english Then
                Lbl_Header3.Text = "Date From : " & xeng(ReportFilters.Item(3)) & " To : " & xeng(ReportFilters.Item(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
            End If
            ' The columns added above are shown only in Details view. Grid lines and full-row
            ' selection apply to every row added below.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' ChildNames holds one row's cells in slots 0 to 14 and is reused for every row. Slots
            ' beyond the last column still become sub-items of the ListViewItem, but no column
            ' displays them.
            Dim ChildNames(14) As String
            Dim LItems As System.Windows.Forms.ListViewItem
            Logtxt("onclickItemWiseGrpDateRangeSaleAnalysis", MastList)
            Dim SQLstring As String
            ' Selects the codes of masters with mastertype 6 whose parentgrp is the code of the
            ' group named in Item(0), sorted by name, so items reach the grid in name order. The
            ' code returned by MasterName2Code is pasted into the SQL text as it is.
            SQLstring = "select code from master1 where mastertype=6 and parentgrp = " & mbox3.MasterName2Code(ReportFilters.Item(0), 5, 0) & " order by name "
            Dim selectrs As ADODB.Recordset
            selectrs = New ADODB.Recordset
            ' RunSqlQueryReturn returns a recordset that replaces the one created on the line
            ' above. The loop below walks it one item code at a time.
            selectrs = QueryExecutor.RunSqlQueryReturn(SQLstring, 1)

            ' Each outer row is one item. A separate aggregate query is built and run for each
            ' item, so the number of database round trips grows with the number of items in the
            ' group.
            Do While selectrs.EOF = False
                Dim searchitemrate As Double
                ' searchitemrate holds the average price of the current summary row. Each fill
                ' branch that shows it assigns it from amount and quantity just before use.
                searchitemrate = 0
                Dim sqlstrr As String

                ' Only Item(1) = "N" builds the query without an MC condition. Any other value,
                ' including "Y", takes the else branch, which adds mastercode2 conditions.
                If ReportFilters.Item(1) = "N" Then
                    ' The outer select works over the item's tran2 lines of voucher types 3 and 9
                    ' with trantype 1 inside the date range. netqty is the negated sum of v145 and
                    ' netamt is the plain sum of v11. The name and unit text are looked up in
                    ' master1 by mastercode1 and by v4.
                    sqlstrr = "  select sum(v145 * -1) as netqty ,sum(v11) as netamt ,mastercode1 "
                    sqlstrr = sqlstrr & ",(select name from master1 where code=tran2.mastercode1) as nme"
                    sqlstrr = sqlstrr & ",(select name from master1 where code = tran2.v4  ) as itemunit"
                    ' Each scalar subquery repeats the item code as a literal rather than
                    ' referring to the outer row. It then filters by one voucher type and the same
                    ' dates. Grouping by mastercode1 with a single code gives at most one value.
                    ' If the item has no lines of that kind, the subquery yields NULL, which the
                    ' fill code checks with IsDBNull.
                    sqlstrr = sqlstrr & ",(select  count(vchcode) from tran2 where mastercode1 in (" & selectrs.Fields("code").Value & ")   and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salevchcount"
                    sqlstrr = sqlstrr & ",(select  count(vchcode) from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ")  and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as sreturnvchcount"
                    ' saleqty negates v145 in the same way netqty does. salereturnqty, two lines
                    ' below, sums v145 as stored. For example, a vchtype 9 line stored with v145
                    ' of -5 adds 5 to saleqty.
                    sqlstrr = sqlstrr & ",(select  sum(v145 * -1)        from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as saleqty"
                    sqlstrr = sqlstrr & ",(select  sum(v11)       from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as saleamt"
                    sqlstrr = sqlstrr & ",(select  sum(v145)        from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ")  and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salereturnqty"
                    sqlstrr = sqlstrr & ",(select  sum(v11)       from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ")  and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salereturnamt"
                    ' GST is the IGST, CGST and SGST amounts from gstsummary added together. The
                    ' subquery filters by item code, voucher type and dates only, with no trantype
                    ' condition.
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9)   and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & "  group by itemcode)  as salegst"
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (3)   and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & "  group by itemcode) as salereturngst"
                    ' netgst covers voucher types 9 and 3 together, so it equals the sale GST plus
                    ' the return GST as stored in gstsummary.
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9,3) and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by itemcode) as netgst"
                    sqlstrr = sqlstrr & "  from tran2"
                    ' Only lines that pass this filter produce summary rows. An item with no type
                    ' 3 or type 9 lines in the range returns an empty recordset and gets no grid
                    ' row, even with ad hoc rows switched on.
                    sqlstrr = sqlstrr & " where mastercode1 in (" & selectrs.Fields("code").Value & ")  and vchtype in (3,9) and trantype=1"
                    sqlstrr = sqlstrr & " and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " "
                    ' Grouping by v4 gives one summary row per unit of the item. The subquery
                    ' columns cover the whole item, so when an item has more than one unit, each
                    ' of its rows carries the same voucher counts, sale and return totals, and
                    ' GST.
                    sqlstrr = sqlstrr & " group by mastercode1,v4"
                Else
                    Dim mccode As Long
                    ' mccode is looked up from the MC name once per item, inside the outer loop,
                    ' and is pasted into each mastercode2 condition below.
                    mccode = mbox3.MasterName2Code(ReportFilters.Item(2), 11, 0)
                    sqlstrr = "  select sum(v145 *-1) as netqty ,sum(v11) as netamt ,mastercode1 "
                    sqlstrr = sqlstrr & ",(select name from master1 where code=tran2.mastercode1) as nme"
                    sqlstrr = sqlstrr & ",(select name from master1 where code = tran2.v4  ) as itemunit"
                    ' This branch builds the same query as the branch above. It adds mastercode2
                    ' in (mccode) to the count, quantity and amount subqueries and to the outer
                    ' where clause.
                    sqlstrr = sqlstrr & ",(select  count(vchcode) from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salevchcount"
                    sqlstrr = sqlstrr & ",(select  count(vchcode) from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as sreturnvchcount"
                    sqlstrr = sqlstrr & ",(select  sum(v145*-1)        from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as saleqty"
                    sqlstrr = sqlstrr & ",(select  sum(v11)       from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (9) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as saleamt"
                    sqlstrr = sqlstrr & ",(select  sum(v145)        from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salereturnqty"
                    sqlstrr = sqlstrr & ",(select  sum(v11)       from tran2 where mastercode1 in ( " & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (3) and trantype=1 and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by mastercode1) as salereturnamt"
                    ' These GST subqueries are the same as in the branch without MC. gstsummary is
                    ' filtered by item code, voucher type and dates, with no mastercode2
                    ' condition.
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9) and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & "  group by itemcode)  as salegst"
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (3) and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by itemcode) as salereturngst"
                    sqlstrr = sqlstrr & ",(select  sum(igstamt)+sum(cgstamt)+sum(sgstamt) from gstsummary where itemcode in ( " & selectrs.Fields("code").Value & ")  and vchtype in (9,3) and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " group by itemcode) as netgst"
                    sqlstrr = sqlstrr & "  from tran2"
                    sqlstrr = sqlstrr & " where mastercode1 in (" & selectrs.Fields("code").Value & ") and mastercode2 in (" & mccode & ") and vchtype in (3,9) and trantype=1"
                    sqlstrr = sqlstrr & " and dated >= " & dateconvertor(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & dateconvertor(CDate(ReportFilters.Item(4)), 0, False) & " "

                    sqlstrr = sqlstrr & " group by mastercode1,v4"
                End If

                Dim rssumry As ADODB.Recordset
                rssumry = New ADODB.Recordset
                ' The summary recordset is read forward row by row. Its RecordCount feeds the
                ' progress calculation.
                rssumry = QueryExecutor.RunSqlQueryReturn(sqlstrr, 1)

                ' pubvalue restarts at 1 for each item. The progress bar therefore tracks the
                ' current item's unit rows, not the whole group, and refills once per item.
                pubvalue = 1
                Do While rssumry.EOF = False
                    ' The abort flag is checked before each summary row. Jumping to exitreport
                    ' leaves in the grid the rows already added, and leaves the footer totals as
                    ' they stood at that point.
                    If AppGlobals.reportAbort = True Then
                        GoTo exitreport
                    End If
                    ' Progress is the row's position divided by the row count, times 100. With 4
                    ' rows the bar shows 25, 50, 75 and 100. ProgressBar requires the assigned
                    ' Value to lie between its Minimum and Maximum.
                    PrgressBar.Value = (pubvalue / rssumry.RecordCount) * 100
                    pubvalue = pubvalue + 1
                    ' Blanking slots 0 to 13 keeps cells from the previous row out of this one. A
                    ' row can fill fewer slots than the one before it, and ChildNames is shared
                    ' across rows.
                    ChildNames(0) = ""
                    ChildNames(1) = ""
                    ChildNames(2) = ""
                    ChildNames(3) = ""
                    ChildNames(4) = ""
                    ChildNames(5) = ""
                    ChildNames(6) = ""
                    ChildNames(7) = ""
                    ChildNames(8) = ""
                    ChildNames(9) = ""
                    ChildNames(10) = ""
                    ChildNames(11) = ""
                    ChildNames(12) = ""
                    ChildNames(13) = ""
                    Dim index As Integer
                    ' index is the next cell and footer slot to write, starting just after name
                    ' and unit. Each block below writes slot index and then advances it whether or
                    ' not the value was NULL, apart from the final return count. This keeps
                    ' positions aligned with the columns.
                    index = 2
                    ' When this is "Y", each summary row becomes a grid row and NULL values are
                    ' shown as formatted zero. Otherwise the else branch keeps only rows that have
                    ' a non-zero voucher count.
                    If ReportFilters.Item(7) = "Y" Then 'CONSIDER ADHOC ROW IS Y/N
                        ChildNames(0) = rssumry.Fields("nme").Value ' name
                        ChildNames(1) = rssumry.Fields("itemunit").Value ' unitname

                        ' In this mode the cells run sale quantity, return quantity and net
                        ' quantity, followed by the optional amount, GST and count groups, in the
                        ' same order as the columns.
                        If ReportFilters.Item(10) = "Sales And Sales Return" Then
                            If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleqty").Value, 2)
                                ' A footer slot that is still empty or holds only spaces is set to
                                ' 0 before its first addition, so the addition has a number to
                                ' start from.
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                ' Footer totals are kept as formatted text and added to directly.
                                ' With Option Strict Off, the text is converted to a number for
                                ' the addition, and the sum is formatted again by xformatnumber
                                ' with 2 as its second argument. For example, a slot worth 10 plus
                                ' a saleqty of 2.5 gives 12.5 before formatting.
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleqty").Value, 2)
                                index = index + 1
                            Else
                                ' A NULL subquery means the item has no lines of that kind. The
                                ' cell shows formatted zero and the footer is left unchanged, but
                                ' the counter still advances so that later cells stay in their
                                ' columns.
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If
                            If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnqty").Value, 2)
                                index = index + 1
                            Else
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If

                            ' netqty comes from the outer aggregate and so is per unit row, while
                            ' the sale and return quantities beside it cover the whole item.
                            If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netqty").Value, 2)
                                index = index + 1
                            Else
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If


                            ' The amount group writes the sale, return and net amounts and then
                            ' the average price. That is four slots, matching the four columns
                            ' added for Item(6) in this mode.
                            If ReportFilters.Item(6) = "Y" Then
                                If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                ' The average price uses the net figures of this unit row. A NULL
                                ' amount or quantity counts as 0.
                                Dim qty As Double
                                Dim amt As Double
                                If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                    qty = rssumry.Fields("netqty").Value
                                Else
                                    qty = 0
                                End If
                                If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                    amt = rssumry.Fields("netamt").Value
                                Else
                                    amt = 0
                                End If
                                ' A zero quantity gives an average of 0 instead of dividing by
                                ' zero. Otherwise, for example, a netamt of 1500 over a netqty of
                                ' 12 gives 125.
                                If qty = 0 Then
                                    searchitemrate = 0
                                Else
                                    searchitemrate = amt / qty
                                End If


                                ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                ' The footer of the average column is the plain sum of the row
                                ' averages. Rows averaging 125 and 80 give 205, not an average
                                ' weighted by quantity.
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                index = index + 1
                            End If
                            ' The GST cell in this mode shows netgst, which is sale and return GST
                            ' together.
                            If ReportFilters.Item(8) = "Y" Then
                                If IsDBNull(rssumry.Fields("netgst").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netgst").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netgst").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If
                            End If
                            ' Voucher counts are written as returned, without xformatnumber. A
                            ' NULL count is written as the number 0, which the string array stores
                            ' as the text "0".
                            If ReportFilters.Item(9) = "Y" Then
                                If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                    ChildNames(index) = rssumry.Fields("salevchcount").Value
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = 0
                                    index = index + 1
                                End If

                                ' The return count is the last column of this mode, so the counter
                                ' is not advanced after it.
                                If IsDBNull(rssumry.Fields("sreturnvchcount").Value) = False Then
                                    ChildNames(index) = rssumry.Fields("sreturnvchcount").Value
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("sreturnvchcount").Value, 2)
                                Else
                                    ChildNames(index) = 0
                                End If
                            End If
                        ElseIf ReportFilters.Item(10) = "Nett Sale" Then
                            ' Nett Sale writes the net quantity, then the net amount and average
                            ' price, then netgst, and then only the sale voucher count.
                            If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netqty").Value, 2)
                                index = index + 1
                            Else
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                Dim qty As Double
                                Dim amt As Double
                                If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                    qty = rssumry.Fields("netqty").Value
                                Else
                                    qty = 0
                                End If
                                If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                    amt = rssumry.Fields("netamt").Value
                                Else
                                    amt = 0
                                End If
                                If qty = 0 Then
                                    searchitemrate = 0
                                Else
                                    searchitemrate = amt / qty
                                End If

                                ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                index = index + 1
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                If IsDBNull(rssumry.Fields("netgst").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netgst").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netgst").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                            End If

                            If ReportFilters.Item(9) = "Y" Then
                                If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                    ChildNames(index) = rssumry.Fields("salevchcount").Value
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = 0
                                    index = index + 1
                                End If
                            End If

                        ElseIf ReportFilters.Item(10) = "Sales Only" Then
                            ' Sales Only uses saleqty and saleamt, so its average price is sale
                            ' amount divided by sale quantity, and its GST cell shows salegst.
                            If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleqty").Value, 2)
                                index = index + 1
                            Else
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                Dim qty As Double
                                Dim amt As Double
                                If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                    qty = rssumry.Fields("saleqty").Value
                                Else

                                    qty = 0
                                End If
                                If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                    amt = rssumry.Fields("saleamt").Value
                                Else
                                    amt = 0
                                End If
                                If qty = 0 Then

                                    searchitemrate = 0
                                Else
                                    searchitemrate = amt / qty
                                End If

                                ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                index = index + 1
                            End If

                            If ReportFilters.Item(8) = "Y" Then
                                If IsDBNull(rssumry.Fields("salegst").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salegst").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salegst").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If
                            End If
                            If ReportFilters.Item(9) = "Y" Then
                                If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                    ChildNames(index) = rssumry.Fields("salevchcount").Value
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                    index = index + 1
                                Else
                                    ' In this branch a NULL sale count is shown as formatted zero,
                                    ' while the other modes write a plain 0.
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If
                            End If

                        ElseIf ReportFilters.Item(10) = "Sales Return Only" Then
                            ' Sales Return Only uses salereturnqty, salereturnamt and
                            ' salereturngst. These sum the stored values without negating them.
                            If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnqty").Value, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnqty").Value, 2)
                                index = index + 1
                            Else
                                ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                index = index + 1
                            End If

                            If ReportFilters.Item(6) = "Y" Then
                                If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnamt").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnamt").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                Dim qty As Double
                                Dim amt As Double
                                ' The average here divides the return amount by the return
                                ' quantity, both summed from vchtype 3 lines. A zero quantity
                                ' again gives 0.
                                If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                    qty = rssumry.Fields("salereturnqty").Value
                                Else
                                    qty = 0
                                End If
                                If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                    amt = rssumry.Fields("salereturnamt").Value
                                Else
                                    amt = 0
                                End If
                                If qty = 0 Then
                                    searchitemrate = 0
                                Else
                                    searchitemrate = amt / qty
                                End If

                                ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                    Throw_Total_Footer(index) = 0
                                End If
                                Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                index = index + 1
                            End If
                            If ReportFilters.Item(8) = "Y" Then
                                If IsDBNull(rssumry.Fields("salereturngst").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturngst").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturngst").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If
                            End If

                            If ReportFilters.Item(9) = "Y" Then
                                ' sreturnvchcount fills the last cell written in this mode, so
                                ' index is left unchanged.
                                If IsDBNull(rssumry.Fields("sreturnvchcount").Value) = False Then
                                    ChildNames(index) = rssumry.Fields("sreturnvchcount").Value
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then
                                        Throw_Total_Footer(index) = 0
                                    End If
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("sreturnvchcount").Value, 2)
                                Else
                                    ChildNames(index) = 0
                                End If
                            End If
                        End If

                        ' The ListViewItem takes ChildNames as its text array. Slot 0 becomes the
                        ' item text and the remaining slots become sub-items, so cells line up
                        ' with columns by position.
                        LItems = New System.Windows.Forms.ListViewItem(ChildNames)
                        ' Tag is a semicolon-separated string made of a fixed routine name, the
                        ' item name and then filter values. This method never reads it back.
                        LItems.Tag = "onclickItemTransSaleAnalysis" & ";" & rssumry.Fields("nme").Value & ";"

                        ' Filters 1 through Count minus 2 are appended, which skips the group name
                        ' at 0 and the final entry. With 12 filters, entries 1 to 10 are added,
                        ' each followed by a semicolon.
                        For tagIndex As Integer = 1 To ReportFilters.Count - 2
                            LItems.Tag = LItems.Tag & ReportFilters.Item(tagIndex) & ";"
                        Next

                        MastList.Items.Add(LItems)
                    Else
                        ' Without ad hoc rows, the voucher counts decide whether a row is shown,
                        ' and NULL counts are treated as 0. The counts are declared as Object so
                        ' they hold the database values as returned, which are compared with 0
                        ' through late binding.
                        Dim saleqty, sreturnqty As Object

                        If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                            saleqty = rssumry.Fields("salevchcount").Value
                        Else
                            saleqty = 0
                        End If
                        If IsDBNull(rssumry.Fields("sreturnvchcount").Value) = False Then
                            sreturnqty = rssumry.Fields("sreturnvchcount").Value
                        Else
                            sreturnqty = 0
                        End If

                        ' For the two combined modes, a row is shown when either count is
                        ' non-zero. For example, an item with no sale vouchers but 2 return
                        ' vouchers still appears in Nett Sale. The two single-sided modes are
                        ' handled after this block.
                        If saleqty <> 0 Or sreturnqty <> 0 Then
                            If ReportFilters.Item(10) = "Sales And Sales Return" Then

                                ChildNames(0) = rssumry.Fields("nme").Value ' name
                                ChildNames(1) = rssumry.Fields("itemunit").Value ' unitname

                                If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleqty").Value, 2)
                                    index = index + 1
                                Else
                                    ' Here a NULL sale quantity leaves the cell empty, while the
                                    ' other NULL values in this branch show formatted zero.
                                    ChildNames(index) = ""
                                    index = index + 1
                                End If

                                If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnqty").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    ' As in the ad hoc branch, this row's net quantity and net
                                    ' amount are per unit, while the voucher counts and the sale
                                    ' and return totals cover the whole item.
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netqty").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                If ReportFilters.Item(6) = "Y" Then
                                    If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    Dim qty As Double
                                    Dim amt As Double
                                    If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                        qty = rssumry.Fields("netqty").Value
                                    Else
                                        qty = 0
                                    End If
                                    If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                        amt = rssumry.Fields("netamt").Value
                                    Else
                                        amt = 0
                                    End If

                                    If qty = 0 Then
                                        searchitemrate = 0
                                    Else
                                        searchitemrate = amt / qty
                                    End If
                                    ' The average price and its footer follow the same rule as in
                                    ' the ad hoc branch: net amount over net quantity, 0 when the
                                    ' quantity is 0, and the footer adds up the row averages.
                                    ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                    index = index + 1
                                End If

                                If ReportFilters.Item(8) = "Y" Then
                                    If IsDBNull(rssumry.Fields("netgst").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netgst").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netgst").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If

                                If ReportFilters.Item(9) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                        ChildNames(index) = rssumry.Fields("salevchcount").Value
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    If IsDBNull(rssumry.Fields("sreturnvchcount").Value) = False Then
                                        ChildNames(index) = rssumry.Fields("sreturnvchcount").Value
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("sreturnvchcount").Value, 2)
                                    Else
                                        ' The return count is the last cell of this mode, so the
                                        ' counter is left as it is.
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    End If
                                End If

                            ElseIf ReportFilters.Item(10) = "Nett Sale" Then

                                ' Nett Sale in this branch writes the same cells as in the ad hoc
                                ' branch, but only for rows that passed the voucher count check
                                ' above.
                                ChildNames(0) = rssumry.Fields("nme").Value ' name
                                ChildNames(1) = rssumry.Fields("itemunit").Value ' unitname

                                If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netqty").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If

                                If ReportFilters.Item(6) = "Y" Then
                                    If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    Dim qty As Double
                                    Dim amt As Double
                                    If IsDBNull(rssumry.Fields("netqty").Value) = False Then
                                        qty = rssumry.Fields("netqty").Value
                                    Else
                                        qty = 0
                                    End If
                                    If IsDBNull(rssumry.Fields("netamt").Value) = False Then
                                        amt = rssumry.Fields("netamt").Value
                                    Else
                                        amt = 0
                                    End If

                                    If qty = 0 Then
                                        searchitemrate = 0
                                    Else
                                        searchitemrate = amt / qty
                                    End If

                                    ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                    index = index + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    If IsDBNull(rssumry.Fields("netgst").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("netgst").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("netgst").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If

                                If ReportFilters.Item(9) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                        ChildNames(index) = rssumry.Fields("salevchcount").Value
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If
                            End If
                            ' Only the two combined modes add their row here. For Sales Only and
                            ' Sales Return Only the block above wrote nothing, so index is still 2
                            ' when the code below uses it.
                            If ReportFilters.Item(10) = "Sales And Sales Return" Or ReportFilters.Item(10) = "Nett Sale" Then
                                LItems = New System.Windows.Forms.ListViewItem(ChildNames)
                                LItems.Tag = "onclickItemTransSaleAnalysis" & ";" & rssumry.Fields("nme").Value & ";"

                                For tagIndex As Integer = 1 To ReportFilters.Count - 2
                                    LItems.Tag = LItems.Tag & ReportFilters.Item(tagIndex) & ";"
                                Next

                                MastList.Items.Add(LItems)
                            End If
                        End If
                        ' Sales Only shows a row only when the item has sale vouchers in range,
                        ' and Sales Return Only only when it has return vouchers. For example, an
                        ' item with 3 returns and no sales is left out of Sales Only.
                        If ReportFilters.Item(10) = "Sales Only" Then
                            ' saleqty here holds the sale voucher count read above, not a
                            ' quantity, so rows are filtered on the number of vouchers.
                            If saleqty <> 0 Then
                                ChildNames(0) = rssumry.Fields("nme").Value ' name
                                ChildNames(1) = rssumry.Fields("itemunit").Value ' unitname
                                If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleqty").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If
                                If ReportFilters.Item(6) = "Y" Then
                                    If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("saleamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("saleamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If

                                    Dim qty As Double
                                    Dim amt As Double
                                    If IsDBNull(rssumry.Fields("saleqty").Value) = False Then
                                        qty = rssumry.Fields("saleqty").Value
                                    Else
                                        qty = 0
                                    End If
                                    If IsDBNull(rssumry.Fields("saleamt").Value) = False Then
                                        amt = rssumry.Fields("saleamt").Value
                                    Else
                                        amt = 0
                                    End If
                                    If qty = 0 Then
                                        searchitemrate = 0
                                    Else
                                        searchitemrate = amt / qty
                                    End If

                                    ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                    index = index + 1
                                End If
                                If ReportFilters.Item(8) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salegst").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salegst").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salegst").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If
                                If ReportFilters.Item(9) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salevchcount").Value) = False Then
                                        ChildNames(index) = rssumry.Fields("salevchcount").Value
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salevchcount").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If
                                ' Each single-sided mode builds and adds its own ListViewItem,
                                ' using the same Tag layout as the other branches.
                                LItems = New System.Windows.Forms.ListViewItem(ChildNames)
                                LItems.Tag = "onclickItemTransSaleAnalysis" & ";" & rssumry.Fields("nme").Value & ";"

                                For tagIndex As Integer = 1 To ReportFilters.Count - 2
                                    LItems.Tag = LItems.Tag & ReportFilters.Item(tagIndex) & ";"
                                Next
                                MastList.Items.Add(LItems)
                            End If
                        ElseIf ReportFilters.Item(10) = "Sales Return Only" Then
                            If sreturnqty <> 0 Then
                                ChildNames(0) = rssumry.Fields("nme").Value ' name
                                ChildNames(1) = rssumry.Fields("itemunit").Value ' unitname
                                ' Return quantities are summed from v145 as stored, without the
                                ' negation used on the sale side.
                                If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                    ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnqty").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnqty").Value, 2)
                                    index = index + 1
                                Else
                                    ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                    index = index + 1
                                End If


                                If ReportFilters.Item(6) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturnamt").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturnamt").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                    Dim qty As Double
                                    Dim amt As Double
                                    If IsDBNull(rssumry.Fields("salereturnqty").Value) = False Then
                                        qty = rssumry.Fields("salereturnqty").Value
                                    Else
                                        qty = 0
                                    End If
                                    If IsDBNull(rssumry.Fields("salereturnamt").Value) = False Then
                                        amt = rssumry.Fields("salereturnamt").Value
                                    Else
                                        amt = 0
                                    End If
                                    If qty = 0 Then
                                        searchitemrate = 0
                                    Else
                                        searchitemrate = amt / qty
                                    End If

                                    ChildNames(index) = AppGlobals.xformatnumber(searchitemrate, 2)
                                    If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                    Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + searchitemrate, 2)
                                    index = index + 1
                                End If

                                If ReportFilters.Item(8) = "Y" Then
                                    If IsDBNull(rssumry.Fields("salereturngst").Value) = False Then
                                        ChildNames(index) = AppGlobals.xformatnumber(rssumry.Fields("salereturngst").Value, 2)
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("salereturngst").Value, 2)
                                        index = index + 1
                                    Else
                                        ChildNames(index) = AppGlobals.xformatnumber(0, 2)
                                        index = index + 1
                                    End If
                                End If

                                If ReportFilters.Item(9) = "Y" Then
                                    If IsDBNull(rssumry.Fields("sreturnvchcount").Value) = False Then
                                        ChildNames(index) = rssumry.Fields("sreturnvchcount").Value
                                        If Len(Trim(Throw_Total_Footer(index))) = 0 Then Throw_Total_Footer(index) = 0
                                        Throw_Total_Footer(index) = AppGlobals.xformatnumber(Throw_Total_Footer(index) + rssumry.Fields("sreturnvchcount").Value, 2)
                                    Else
                                        ' A NULL return count is written as a plain 0 here, and
                                        ' the counter is not advanced after this last cell.
                                        ChildNames(index) = 0
                                    End If
                                End If
                                LItems = New System.Windows.Forms.ListViewItem(ChildNames)
                                LItems.Tag = "onclickItemTransSaleAnalysis" & ";" & rssumry.Fields("nme").Value & ";"

                                For tagIndex As Integer = 1 To ReportFilters.Count - 2
                                    LItems.Tag = LItems.Tag & ReportFilters.Item(tagIndex) & ";"

                                Next

                                MastList.Items.Add(LItems)
                            End If
                        End If
                    End If
                    ' Moves to the next unit row of the current item. When the inner loop reaches
                    ' EOF, the outer loop moves on to the next item in the group.
                    rssumry.MoveNext()
                Loop
                selectrs.MoveNext()
            Loop
        End If
' Every path that returns normally reaches this label: the end of a full build, an abort through
' GoTo, and the stop branch. The label raises both flags again and hides the progress bar, so a
' finished build leaves tmpentercnt and reportAbort set to True.
exitreport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
