' Builds the "One Party - Group of Items Sale Analysis" grid: one party, one item group and a date
' range, with one list row per item of the group. The method first sets the header labels and adds
' grid columns according to the Y/N flags and the mode in ReportFilters. It then reads the group's
' items from master1. For each item it runs one aggregate query over tran2, tran1 and gstsummary
' to get voucher counts, quantities, amounts and tax, and fills the row's cells in the same order
' the columns were added. Running column totals go into Throw_Total_Footer, indexed by the same
' column position. The caller's ReportReload flag and the shared AppGlobals.reportAbort and
' tmpentercnt flags control reload and abort.
Imports ADODB
Imports System.Data.SQLite

Partial Public Class SaleAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by position: 0 item group name, 1 party name, 2 material-center flag
    ''' Y/N, 3 material-center name, 4 and 5 from and to dates, 6 mode text, 7 SQL expression used
    ''' as the item name and sort key, 8 show-all-items flag, 9 amount flag, 10 tax flag, 11
    ''' voucher-count flag, 13 alt-qty flag, 14 sub-qty flag. Mode checks compare exact strings, so
    ''' a mode text other than the four spelled here adds no quantity, amount, tax or count columns
    ''' or cells.
    ''' </summary>
    Sub loadSalesOnePartyGroupItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Counts processed items, starting at 1, and drives the progress bar.
        Dim reportCounter As Long
        '-- for back button press and data reload start
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a load has started, so the next call with the refresh box checked takes
            ' the early-return branch above.
            ReportReload = True
        End If
        '-- for back button press and data reload end
        LableHading.Text = "One Party - Group of Items Sale Analysis"
        ' Items and columns are both cleared because the set of columns depends on the current
        ' filters and can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Resets the header and footer labels and the footer totals array before new totals are
        ' summed into it; without this the totals would carry over from the previous run.
        clearMasterHeadFootLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header lines echo the party and item-group names exactly as they were passed in, not the
        ' codes looked up later.
        Lbl_Header2.Text = "Account Name  : " & ReportFilters(1)
        Lbl_Header3.Text = "Item Group Name  : " & ReportFilters(0)
        ' The material-center line appears only when flag 2 is "Y"; the same flag adds the
        ' mastercode2 condition to every subquery below.
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
        End If
        ' Dates are shown in the company's alternate calendar text when the company uses
        ' AltDateType, otherwise as dd-MM-yyyy, for example 01-04-2024.
        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header5.Text = "From : " & ToAltDateText(CDate(ReportFilters(4))) & " To : " & ToAltDateText(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' Column order here must match the order in which cells are written into vals below. A
        ' column added here without a matching cell, or in a different order, shifts every later
        ' value under the wrong heading and adds it into the wrong footer slot.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        ' Alt and sub quantity columns each add a value column and a unit-name column, so each
        ' flag adds two cells per row.
        If ReportFilters(13) = "Y" Then '/Show Alt Qty (Y/N)
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add(" Alt Unit", 80, HorizontalAlignment.Left)
        End If
        If ReportFilters(14) = "Y" Then '/Show Sub Qty (Y/N)
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
        End If
        ' The mode decides which quantity columns appear. "Sales And Sales Return" gives three
        ' columns (sales, return, net); each other mode gives one.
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

        ' Every amount block ends with an "Avg Price" column, which has no footer total in the
        ' row-filling code.
        If ReportFilters(9) = "Y" Then '/Show Group Amount (Y/N)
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

        ' The tax columns are headed GST or VAT by the company setting, but both headings show the
        ' same igst+cgst+sgst sums from gstsummary.
        If ReportFilters(10) = "Y" Then '/Show GST Amount (Y/N)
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
                    MastList.Columns.Add("VAT Amt", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                    MastList.Columns.Add("VAT Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (sale Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales Only" Then
                    MastList.Columns.Add("VAT Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Sales Return Only" Then
                    MastList.Columns.Add("VAT  Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If

        ' Voucher-count columns are narrower (60) and, like Avg Price, are not added into the
        ' footer totals.
        If ReportFilters(11) = "Y" Then '/Show No. of Vch (Y/N)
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

        ' funcForListViewClear and LoadListViewColWidth are called here, after all columns exist.
        ' LoadListViewColWidth is passed the report key "SalesOnePartyGroupofItems".
        Call funcForListViewClear(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        '---set default column width start
        Dim rs As Recordset
        ' Called after the columns are added, so it applies to the column set of this run.
        Call LoadListViewColWidth("SalesOnePartyGroupofItems", MastList)
        '---set default column width end

        Dim vals(20) As String
        ' BeginUpdate stops repainting while rows are added; every exit path after this calls
        ' EndUpdate so the list paints again.
        MastList.BeginUpdate()
        Dim lvi As ListViewItem
        Dim SqlStr As String

        ' ReportFilters(7) is pasted in as an SQL expression, both as the selected Itemname and as
        ' the ORDER BY, so rows come out sorted by the same text that is shown. The unit name
        ' comes from the master1 row whose code equals the item's v1.
        SqlStr = "select (" & ReportFilters(7) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit,"
        ' altqty and the altunit lookup both read v4, and subqty and subunit both read v8. These
        ' are values from the item master row, not from transactions.
        SqlStr = SqlStr & "  v4 as altqty, (select m.name from master1 as m where m.code=master1.v4) as altunit, "
        SqlStr = SqlStr & "  v8 as subqty, (select m.name from master1 as m where m.code=master1.v8) as subunit "
        ' Items are master1 rows with mastertype 6 whose parentgrp is among the codes
        ' MasterData.MasterName2Code returns for the item-group name.
        SqlStr = SqlStr & "  from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ") order by " & ReportFilters(7) & ""
        rs = New Recordset
        ' The per-item loop uses rs.RecordCount for progress, so this result must report its count
        ' before the rows are read.
        rs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
        ' Per-item accumulators, reset at the top of each item so values never leak from one item
        ' into the next.
        Dim SaleVch As Double, SrtnVch As Double, SaleQty As Double, SrtnQty As Double, NettQty As Double, SaleAmt As Double, SrtnAmt As Double, NettAmt As Double, SaleGSTAmt As Double, SrtnGSTAmt As Double
        Dim c As Integer
        reportCounter = 1
        ' Each item in the group is one iteration with one aggregate query. Rows are skipped later
        ' only when flag 8 is not "Y".
        Do While Not rs.EOF
            ' Checked once per item. When another part of the program sets reportAbort, the rows
            ' added so far stay in the list, painting resumes and the method returns without
            ' setting the footer or the closing flags.
            If AppGlobals.reportAbort = True Then MastList.EndUpdate() : PrgressBar.Visible = False : Exit Sub
            ' Progress is a percentage of items processed. With 4 items the bar goes 25, 50, 75,
            ' 100.
            PrgressBar.Value = (reportCounter / rs.RecordCount) * 100
            reportCounter += 1
            ' Any value whose SQL sum comes back NULL keeps this zero, so an item with no matching
            ' transactions shows 0.00 rather than failing.
            SaleVch = 0 : SrtnVch = 0 : SaleQty = 0 : SrtnQty = 0 : NettQty = 0 : SaleAmt = 0 : SrtnAmt = 0 : NettAmt = 0 : SaleGSTAmt = 0 : SrtnGSTAmt = 0
            c = 0
            ' The single statement built below returns every figure as a correlated scalar
            ' subquery in one row. Every subquery limits rows to this item's code, the party's
            ' tran1 vouchers (v1) and the inclusive date range. The material center is added only
            ' when flag 2 is "Y".
            Dim SqlStr1 As String = ""
            '-- No. of vch (Sales / SR) start
            SqlStr1 = "select DISTINCT mastercode1 "
            ' Voucher count: distinct vchcode values in tran2 for this item with vchtype 9,
            ' wrapped in a derived table (alias m) so COUNT counts each voucher once even when it
            ' has several lines for the item.
            SqlStr1 = SqlStr1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
            SqlStr1 = SqlStr1 & " FROM tran2 "
            ' The party filter works through tran1. Only voucher codes whose tran1 header has v1
            ' in the party's codes and falls in the date range are kept.
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " ) "
            ' The closing parentheses for the derived table and the scalar subquery are written
            ' only inside the "Y" or "N" branch, so this flag is expected to be exactly one of
            ' those two letters.
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as m ) as salevch"
            End If
            ' Same count as above for vchtype 3, the vouchers listed under "Sales Return" in the
            ' columns, aliased v.
            SqlStr1 = SqlStr1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode "
            SqlStr1 = SqlStr1 & " FROM tran2 "
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (3) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " ) "
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as v) as srtnvch"
            End If
            '-- No. of vch (Sales / SR) end
            '--sale qty
            SqlStr1 = SqlStr1 & ",(select sum(v145) FROM tran2 "
            ' Quantities sum v145 over lines with trantype 1. The sign is normalised in VB after
            ' the query, not in SQL.
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchtype=9 " & " and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9)  "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as saleqty"
            End If
            '--Sales Return qty
            SqlStr1 = SqlStr1 & ",(select sum(v145) FROM tran2 "
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (3)"
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " ) "
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as srtnqty"
            End If
            '--Sales with sales return nett qty
            SqlStr1 = SqlStr1 & ",(select sum(v145) FROM tran2 "
            ' Net quantity is one sum over both vchtypes 9 and 3. Lines of the two kinds offset
            ' each other only if they are stored with opposite signs; the VB code then takes the
            ' absolute value.
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9,3) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as nettsaleqty"
            End If
            '--sale amt
            SqlStr1 = SqlStr1 & ",(select sum(v3) FROM tran2 "
            ' Amounts sum v3 with the same filters as the quantities and are used as stored, with
            ' no sign change.
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as saleamt"
            End If
            '--Sales Return Amt
            SqlStr1 = SqlStr1 & ",(select sum(v3) FROM tran2 "
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (3) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as srtnamt"
            End If
            '--Sales with sales return nett amt
            SqlStr1 = SqlStr1 & ",(select sum(v3) FROM tran2 "
            ' The nettsaleamt column is read into NettAmt, while the amount cells below compute
            ' the net figure as SaleAmt minus SrtnAmt.
            SqlStr1 = SqlStr1 & " WHERE mastercode1 in (" & rs.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9,3) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as nettsaleamt"
            End If
            '--sale GSTamt
            SqlStr1 = SqlStr1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary "
            ' Tax sums come from gstsummary keyed by itemcode rather than tran2.mastercode1, still
            ' limited to the party's vouchers in range through tran1.
            SqlStr1 = SqlStr1 & " WHERE itemcode  in (" & rs.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (9) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as salegstamt"
            End If
            '--Sales Return GSTAmt
            SqlStr1 = SqlStr1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary "
            SqlStr1 = SqlStr1 & " WHERE itemcode   in (" & rs.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (3) "
            SqlStr1 = SqlStr1 & " and dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            SqlStr1 = SqlStr1 & " )"
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(2) = "N" Then
                SqlStr1 = SqlStr1 & ") as srtngstamt"
            End If
            ' The outer FROM decides whether any row comes back. It needs at least one tran2 line
            ' for the item in the date range with vchtype 9 or 3, for any party, because the outer
            ' filter has no party condition. An item with no such line returns no row, and its
            ' figures stay zero.
            SqlStr1 = SqlStr1 & " FROM tran2 as t "
            ' The item code comes from rs as stored and is inserted into each IN list unquoted.
            SqlStr1 = SqlStr1 & " WHERE t.mastercode1  in (" & rs.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3)  "
            SqlStr1 = SqlStr1 & " and t.dated >= " & getDateForDB(CDate(ReportFilters(4)), 0, False) & "  and t.dated <= " & getDateForDB(CDate(ReportFilters(5)), 0, False) & " "
            ' The outer query gets the material-center condition too, but it closes no parentheses
            ' and so needs no "N" branch.
            If ReportFilters(2) = "Y" Then
                SqlStr1 = SqlStr1 & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")"
            End If
            Dim Rs1 As New ADODB.Recordset
            ' DISTINCT mastercode1 with a single code yields at most one row. Its scalar
            ' subqueries do not refer to the outer alias t, so every value read below is that
            ' item's total.
            Rs1 = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)
            ' Runs zero or one time. When it runs zero times every figure keeps the zero set at
            ' the start of the item.
            Do While Not Rs1.EOF
                ' Voucher counts are taken as returned and are never negative.
                If IsDBNull(Rs1.Fields("salevch").Value) = False Then SaleVch = Rs1.Fields("salevch").Value
                If IsDBNull(Rs1.Fields("srtnvch").Value) = False Then SrtnVch = Rs1.Fields("srtnvch").Value

                ' Quantities are shown as positive. If v145 summed to -10 for sales, SaleQty
                ' becomes 10; a sum of 3 stays 3.
                If IsDBNull(Rs1.Fields("saleqty").Value) = False Then
                    If Rs1.Fields("saleqty").Value < 0 Then
                        SaleQty = (Rs1.Fields("saleqty").Value * -1)
                    Else
                        SaleQty = Rs1.Fields("saleqty").Value
                    End If
                End If
                If IsDBNull(Rs1.Fields("srtnqty").Value) = False Then
                    If Rs1.Fields("srtnqty").Value < 0 Then
                        SrtnQty = (Rs1.Fields("srtnqty").Value * -1)
                    Else
                        SrtnQty = Rs1.Fields("srtnqty").Value
                    End If
                End If
                ' Net quantity is the absolute value of the combined sum. For example, sales lines
                ' summing to -10 and return lines summing to 3 give -7, shown as 7.
                If IsDBNull(Rs1.Fields("nettsaleqty").Value) = False Then
                    If Rs1.Fields("nettsaleqty").Value < 0 Then
                        NettQty = (Rs1.Fields("nettsaleqty").Value * -1)
                    Else
                        NettQty = Rs1.Fields("nettsaleqty").Value
                    End If
                End If


                ' Amounts keep the sign they were stored with; sale amounts of 1000 and return
                ' amounts of 300 later give a net amount of 700.
                If IsDBNull(Rs1.Fields("saleamt").Value) = False Then SaleAmt = Rs1.Fields("saleamt").Value
                If IsDBNull(Rs1.Fields("srtnamt").Value) = False Then SrtnAmt = Rs1.Fields("srtnamt").Value
                If IsDBNull(Rs1.Fields("nettsaleamt").Value) = False Then NettAmt = Rs1.Fields("nettsaleamt").Value
                ' Tax sums are always negated, not made absolute. A stored -18 shows as 18, and a
                ' stored 18 would show as -18.
                If IsDBNull(Rs1.Fields("salegstamt").Value) = False Then SaleGSTAmt = (Rs1.Fields("salegstamt").Value * -1)
                If IsDBNull(Rs1.Fields("srtngstamt").Value) = False Then SrtnGSTAmt = (Rs1.Fields("srtngstamt").Value * -1)
                Rs1.MoveNext()
            Loop

            ' Only slots 0 to 13 are blanked, but within one run every row fills the same leading
            ' slots, because the flags do not change during the loop.
            vals(0) = "" : vals(1) = "" : vals(2) = "" : vals(3) = "" : vals(4) = "" : vals(5) = "" : vals(6) = "" : vals(7) = "" : vals(8) = "" : vals(9) = "" : vals(10) = "" : vals(11) = "" : vals(12) = "" : vals(13) = ""
            ' Flag 8 "Y" lists every item of the group, including items with no movement. Any
            ' other value lists only items with a non-zero sale or return quantity, in the Else
            ' branch below.
            If ReportFilters(8) = "Y" Then
                ' Item name and unit are copied as read from master1; the footer is not touched
                ' for text columns.
                vals(c) = rs.Fields("Itemname").Value : c = c + 1
                vals(c) = rs.Fields("unit").Value : c = c + 1
                If ReportFilters(13) = "Y" Then '/Show Alt Qty (Y/N)
                    ' Alt quantity is formatted here to two decimals; the Else branch places the
                    ' raw field value instead.
                    vals(c) = FormatDecimal(CDbl(rs.Fields("altqty").Value), 2)
                    ' Footer slots start blank after clearMasterHeadFootLabels, so a blank slot is
                    ' set to 0 before its first addition; otherwise CDbl would fail on the empty
                    ' text.
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    ' Totals are kept as formatted strings and parsed back with CDbl on every
                    ' addition. For example, a slot holding "12.50" plus 2.25 becomes "14.75". The
                    ' footer index is the same c as the cell, so each total lines up under its
                    ' column.
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + CDbl(rs.Fields("altqty").Value), 2)
                    c = c + 1
                    vals(c) = rs.Fields("altunit").Value : c = c + 1
                End If
                If ReportFilters(14) = "Y" Then '/Show Sub Qty (Y/N)
                    vals(c) = rs.Fields("subqty").Value
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + CDbl(rs.Fields("subqty").Value), 2)
                    c = c + 1
                    vals(c) = rs.Fields("subunit").Value : c = c + 1
                End If
                ' Quantity cells follow the same mode order as the quantity columns, and each one
                ' adds into its footer slot before c moves on.
                If ReportFilters(6) = "Net Sale" Then
                    vals(c) = FormatDecimal(NettQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + NettQty, 2)
                    c = c + 1
                ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                    vals(c) = FormatDecimal(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleQty, 2)
                    c = c + 1
                    vals(c) = FormatDecimal(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnQty, 2)
                    c = c + 1
                    vals(c) = FormatDecimal(NettQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + NettQty, 2)
                    c = c + 1
                ElseIf ReportFilters(6) = "Sales Only" Then
                    vals(c) = FormatDecimal(SaleQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleQty, 2)
                    c = c + 1
                ElseIf ReportFilters(6) = "Sales Return Only" Then
                    vals(c) = FormatDecimal(SrtnQty, 2)
                    If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                    Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnQty, 2)
                    c = c + 1
                End If

                ' Each amount block writes the amount and then an Avg Price cell. The price
                ' advances c but adds nothing to the footer, since a sum of average prices means
                ' nothing.
                If ReportFilters(9) = "Y" Then '/Show Group Amount (Y/N)
                    If ReportFilters(6) = "Net Sale" Then
                        ' The net amount is computed here, not taken from the query's nettsaleamt.
                        ' For sales of 1000 and returns of 300 it is 700.00.
                        vals(c) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleAmt - SrtnAmt), 2)
                        c = c + 1
                        ' Average price is the net amount over the net quantity, with a zero
                        ' quantity shown as 0.00 to avoid dividing by zero. For example, 700 over
                        ' a NettQty of 7 gives 100.00.
                        If NettQty <> 0 Then
                            vals(c) = FormatDecimal((SaleAmt - SrtnAmt) / NettQty, 2)
                            c = c + 1
                        Else
                            vals(c) = FormatDecimal(0, 2)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        vals(c) = FormatDecimal(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleAmt, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnAmt, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleAmt - SrtnAmt), 2)
                        c = c + 1
                        If NettQty <> 0 Then
                            vals(c) = FormatDecimal((SaleAmt - SrtnAmt) / NettQty, 2)
                            c = c + 1
                        Else
                            vals(c) = FormatDecimal(0, 2)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        vals(c) = FormatDecimal(SaleAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleAmt, 2)
                        c = c + 1
                        ' In "Sales Only" the average uses sales figures alone, and in "Sales
                        ' Return Only" return figures alone; each has its own zero guard.
                        If SaleQty <> 0 Then
                            vals(c) = FormatDecimal(SaleAmt / SaleQty, 2)
                            c = c + 1
                        Else
                            vals(c) = FormatDecimal(0, 2)
                            c = c + 1
                        End If
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        vals(c) = FormatDecimal(SrtnAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnAmt, 2)
                        c = c + 1
                        If SrtnQty <> 0 Then
                            vals(c) = FormatDecimal(SrtnAmt / SrtnQty, 2)
                            c = c + 1
                        Else
                            vals(c) = FormatDecimal(0, 2)
                            c = c + 1
                        End If
                    End If
                End If

                ' The tax cells use the negated sums read above. In "Net Sale" mode the cell is
                ' sale tax minus return tax; for example 180 minus 30 gives 150.00.
                If ReportFilters(10) = "Y" Then '/Show GST Amount (Y/N)
                    If ReportFilters(6) = "Net Sale" Then
                        ' Every tax cell adds into the footer, like the amount cells and unlike
                        ' Avg Price.
                        vals(c) = FormatDecimal(SaleGSTAmt - SrtnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleGSTAmt - SrtnGSTAmt), 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        vals(c) = FormatDecimal(SaleGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleGSTAmt, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(SrtnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnGSTAmt, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        vals(c) = FormatDecimal(SaleGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleGSTAmt, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        vals(c) = FormatDecimal(SrtnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnGSTAmt, 2)
                        c = c + 1
                    End If
                End If
                ' Voucher counts are formatted with two decimals and have no footer total. In "Net
                ' Sale" mode the cell is sale count minus return count, so 5 and 2 give 3.00, and
                ' more return than sale vouchers gives a negative count.
                If ReportFilters(11) = "Y" Then '/Show No. of Vch (Y/N)
                    If ReportFilters(6) = "Net Sale" Then
                        ' When the GST or amount flags are off, c has not advanced for those
                        ' blocks, so these counts land in the next column in order, matching the
                        ' headers.
                        vals(c) = FormatDecimal(SaleVch - SrtnVch, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        vals(c) = FormatDecimal(SaleVch, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(SrtnVch, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        vals(c) = FormatDecimal(SaleVch, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        vals(c) = FormatDecimal(SrtnVch, 2)
                        c = c + 1
                    End If
                End If

                ' vals has 21 slots but the row can only fill as many subitems as there are
                ' columns, so the extra blank slots are not shown.
                lvi = New ListViewItem(vals)
                ' The Tag is a semicolon-separated record: the marker "OnClickSalesAnalysis", then
                ' party, this item's display name, material-center flag and name, from and to
                ' dates, mode, tax flag, alt flag, sub flag and amount flag, with a trailing
                ' semicolon. Anything that splits it relies on this exact field order.
                lvi.Tag = "OnClickSalesAnalysis;" & ReportFilters(1) & ";" & rs.Fields("Itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(10) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                MastList.Items.Add(lvi)

            Else
                ' Rows with no movement are dropped here. An item with only tax or amount figures
                ' but zero sale and return quantity is still skipped.
                If SaleQty <> 0 Or SrtnQty <> 0 Then
                    vals(c) = rs.Fields("Itemname").Value : c = c + 1
                    vals(c) = rs.Fields("unit").Value : c = c + 1
                    If ReportFilters(13) = "Y" Then '/Show Alt Qty (Y/N)
                        ' Alt and sub quantities in this branch are placed as raw field values
                        ' rather than through FormatDecimal; their footer totals are still
                        ' formatted to two decimals.
                        vals(c) = rs.Fields("altqty").Value
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + CDbl(rs.Fields("altqty").Value), 2)
                        c = c + 1
                        vals(c) = rs.Fields("altunit").Value : c = c + 1
                    End If
                    If ReportFilters(14) = "Y" Then '/Show Sub Qty (Y/N)
                        vals(c) = rs.Fields("subqty").Value
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + CDbl(rs.Fields("subqty").Value), 2)
                        c = c + 1
                        vals(c) = rs.Fields("subunit").Value : c = c + 1
                    End If
                    If ReportFilters(6) = "Net Sale" Then
                        vals(c) = FormatDecimal(NettQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + NettQty, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                        vals(c) = FormatDecimal(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleQty, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnQty, 2)
                        c = c + 1
                        vals(c) = FormatDecimal(NettQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + NettQty, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Only" Then
                        vals(c) = FormatDecimal(SaleQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleQty, 2)
                        c = c + 1
                    ElseIf ReportFilters(6) = "Sales Return Only" Then
                        vals(c) = FormatDecimal(SrtnQty, 2)
                        If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                        Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnQty, 2)
                        c = c + 1
                    End If

                    If ReportFilters(9) = "Y" Then '/Show Group Amount (Y/N)
                        If ReportFilters(6) = "Net Sale" Then
                            vals(c) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleAmt - SrtnAmt), 2)
                            c = c + 1
                            If NettQty <> 0 Then
                                vals(c) = FormatDecimal((SaleAmt - SrtnAmt) / NettQty, 2)
                                c = c + 1
                            Else
                                vals(c) = FormatDecimal(0, 2)
                                c = c + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            vals(c) = FormatDecimal(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleAmt, 2)
                            c = c + 1
                            vals(c) = FormatDecimal(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnAmt, 2)
                            c = c + 1
                            vals(c) = FormatDecimal(SaleAmt - SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleAmt - SrtnAmt), 2)
                            c = c + 1
                            If NettQty <> 0 Then
                                vals(c) = FormatDecimal((SaleAmt - SrtnAmt) / NettQty, 2)
                                c = c + 1
                            Else
                                vals(c) = FormatDecimal(0, 2)
                                c = c + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            vals(c) = FormatDecimal(SaleAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleAmt, 2)
                            c = c + 1
                            If SaleQty <> 0 Then
                                vals(c) = FormatDecimal(SaleAmt / SaleQty, 2)
                                c = c + 1
                            Else
                                vals(c) = FormatDecimal(0, 2)
                                c = c + 1
                            End If
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            vals(c) = FormatDecimal(SrtnAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnAmt, 2)
                            c = c + 1
                            If SrtnQty <> 0 Then
                                vals(c) = FormatDecimal(SrtnAmt / SrtnQty, 2)
                                c = c + 1
                            Else
                                vals(c) = FormatDecimal(0, 2)
                                c = c + 1
                            End If
                        End If
                    End If

                    If ReportFilters(10) = "Y" Then '/Show GST Amount (Y/N)
                        If ReportFilters(6) = "Net Sale" Then
                            vals(c) = FormatDecimal(SaleGSTAmt - SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + (SaleGSTAmt - SrtnGSTAmt), 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            vals(c) = FormatDecimal(SaleGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleGSTAmt, 2)
                            c = c + 1
                            vals(c) = FormatDecimal(SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnGSTAmt, 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            vals(c) = FormatDecimal(SaleGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SaleGSTAmt, 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            vals(c) = FormatDecimal(SrtnGSTAmt, 2)
                            If Len(Trim(Throw_Total_Footer(c))) = 0 Then Throw_Total_Footer(c) = 0
                            Throw_Total_Footer(c) = FormatDecimal(CDbl(Throw_Total_Footer(c)) + SrtnGSTAmt, 2)
                            c = c + 1
                        End If
                    End If
                    If ReportFilters(11) = "Y" Then '/Show No. of Vch (Y/N)
                        If ReportFilters(6) = "Net Sale" Then
                            vals(c) = FormatDecimal(SaleVch - SrtnVch, 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales And Sales Return" Then
                            vals(c) = FormatDecimal(SaleVch, 2)
                            c = c + 1
                            vals(c) = FormatDecimal(SrtnVch, 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales Only" Then
                            vals(c) = FormatDecimal(SaleVch, 2)
                            c = c + 1
                        ElseIf ReportFilters(6) = "Sales Return Only" Then
                            vals(c) = FormatDecimal(SrtnVch, 2)
                            c = c + 1
                        End If
                    End If

                    ' AddBlankSpaceToColumns2 is called only in this branch, with the list, the
                    ' cell array, the numbers 0, 1, 1, 1 and the item code, before the
                    ' ListViewItem is built from vals.
                    Call AddBlankSpaceToColumns2(MastList, vals, 0, 1, 1, 1, rs.Fields("code").Value)
                    lvi = New ListViewItem(vals)
                    ' Same Tag layout as in the all-items branch, so either branch produces
                    ' records a single parser can read.
                    lvi.Tag = "OnClickSalesAnalysis;" & ReportFilters(1) & ";" & rs.Fields("Itemname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(10) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                    MastList.Items.Add(lvi)
                End If
            End If
            ' Advances to the next item whether or not a row was added, so the progress counter
            ' counts every item in the group.
            rs.MoveNext()

        Loop
        ' Painting resumes only after all rows are in, so the list redraws once.
        MastList.EndUpdate()
        ' A normal finish also sets reportAbort and tmpentercnt to True and hides the progress
        ' bar. DoEvents then lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
