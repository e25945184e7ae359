' Builds a purchase analysis for one party and one item group in a ListView, with one row per item
' of the group and columns for quantity, amount, average price, tax and voucher counts as
' ReportFilters selects. The method first sets the header labels and adds columns, then reads the
' group's items and runs one aggregate query per item against tran2, tran1 and gstsummary, limited
' to the chosen party, date range and optional material center. Row values go into MasterValueArr
' in the same order the columns were added, and the same index feeds a running total in
' Throw_Total_Footer. The shared CompanyInfo.reportAbort flag can stop the item loop part way.
Partial Public Class PurAnalysRepModule

    '-----------------------------------------------------------------------
    'report: One Party - Group of Items Purchase Analysis
    '-----------------------------------------------------------------------

    Sub loadPurchaseOnePartyGroupofItems(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based position of the current item, used for the progress bar before it is
        ' incremented. With 50 items the first row sets the bar to 1/50*100 = 2 and the last to
        ' 50/50*100 = 100.
        Dim ReportRowIndex As Long
        ' If the refresh box is ticked and ReportReload is already True, the method sets both
        ' shared flags, hides the progress bar and returns without rebuilding anything. The list
        ' keeps whatever rows it had.
        If RefreshReport.Checked And ReportReload = True Then
            CompanyInfo.tmpentercnt = True
            CompanyInfo.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control goes back to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so the caller sees it as True from here on. With RefreshReport
        ' ticked, the next call then takes the early return above until the caller sets
        ' ReportReload back to False.
        ReportReload = True
        LableHading.Text = "One Party - Group of Items Purchase Analysis"
        ' Rows and columns are both cleared because the column set depends on the filters and is
        ' rebuilt from scratch on every call.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' This runs before the header texts below are set, so those assignments are the last
        ' writes to Lbl_Header2, 3 and 5 here. Lbl_Header4 is written only when the
        ' material-center flag is "Y"; otherwise it keeps whatever it had after this call.
        DisplayHeadings(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' ReportFilters slots read by this method: 0 group name, 1 party name, 2 material-center
        ' flag "Y"/"N", 3 center name, 4 and 5 from and to dates, 6 mode text, 7 SQL expression
        ' used as the item name, 8 list-all-items flag, 9 amounts flag, 10 tax flag, 11
        ' voucher-count flag, 13 alt-unit flag, 14 sub-unit flag. Slot 12 is not read here.
        Lbl_Header2.Text = "Account Name  : " & ReportFilters(1)
        Lbl_Header3.Text = "Item Group Name  : " & ReportFilters(0)
        If ReportFilters(2) = "Y" Then
            Lbl_Header4.Text = "Material Center : " & ReportFilters(3)
        End If
        ' Slots 4 and 5 go through CDate, so they must hold text that converts to a date, or CDate
        ' throws before any column is added. Short-form dates are shown as day-month-year.
        If CompanyInfo.Comp_CompanyDateType = LongDateType Then
            Lbl_Header5.Text = "From : " & FormatLongDate(CDate(ReportFilters(4))) & " To : " & FormatLongDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' Columns are added in a fixed order: item, unit, optional alt pair, optional sub pair,
        ' quantities, amounts with average price, tax, voucher counts. The row-building code
        ' writes values in this same order, so a column added or moved here needs the matching
        ' write moved in both row branches further down.
        MastList.Columns.Add("Item Details", 330, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        ' The alt and sub flags each add a quantity column and a unit column, and the row code
        ' fills both from the item master, not from transactions.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Alt Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add(" Alt Unit", 80, HorizontalAlignment.Left)
        End If
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("Sub Qty.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, HorizontalAlignment.Left)
        End If
        ' The mode text is compared exactly against four strings. "Purchase And Purchase Return"
        ' adds three quantity columns (purchase, return, nett), and each other mode adds one. Any
        ' other text adds no quantity column, and the row code then writes no quantity value
        ' either.
        If ReportFilters(6) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(6) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Each amount layout ends with an Avg Price column. "Nett Purchase" adds 2 columns,
        ' "Purchase And Purchase Return" adds 4, and each single-side mode adds 2.
        If ReportFilters(9) = "Y" Then
            If ReportFilters(6) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Comp_GSTType only picks the heading wording, GST or VAT. The values written under these
        ' headings come from the same gstsummary sums in both cases. Both "Nett Purchase" and
        ' "Purchase And Purchase Return" show separate purchase and return tax columns rather than
        ' a nett figure.
        If ReportFilters(10) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                If ReportFilters(6) = "Nett Purchase" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            Else
                If ReportFilters(6) = "Nett Purchase" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, HorizontalAlignment.Right)
                End If
            End If
        End If

        ' Voucher-count columns are narrower (60) than the other numeric columns, and they follow
        ' the same per-mode pattern as the tax columns.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(6) = "Nett Purchase" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(6) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, HorizontalAlignment.Right)
            End If
        End If
        ' The header styling and details view are applied only after every column exists. The
        ' column-order update runs last under the key "PurchaseOnePartyGroupofItems", which
        ' identifies this report's layout.
        Call setListViewHeader(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call updatelistviewcolumnorder("PurchaseOnePartyGroupofItems", MastList)

        ' This array has 17 slots, indexes 0 to 16, and is reused for every item. The widest
        ' layout fits exactly: "Purchase And Purchase Return" with every option on needs 2 + 2 alt
        ' + 2 sub + 3 qty + 4 amount + 2 tax + 2 count = 17 columns.
        Dim MasterValueArr(16) As String

        ' Painting stays suspended while rows are added. Both ways out of the loop, the abort path
        ' and the normal end, call EndUpdate so the list is redrawn.
        MastList.BeginUpdate()
        Dim lvi As ListViewItem
        ' The item list query splices ReportFilters(7) in twice, as the selected Itemname and as
        ' the ORDER BY, so rows come back sorted by that expression. Unit names are resolved by
        ' correlated lookups on master1 by code. Items are limited to those whose parentgrp is in
        ' the code list MasterName2Code returns for the group name.
        Dim strsql As String = "select (" & ReportFilters(7) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit,"
        strsql = strsql & "  v4 as altqty, (select m.name from master1 as m where m.code=master1.v4) as altunit, "
        strsql = strsql & "  v8 as subqty, (select m.name from master1 as m where m.code=master1.v8) as subunit "
        strsql = strsql & "   from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ") order by " & ReportFilters(7) & ""
        Dim rs1 As New ADODB.Recordset
        rs1 = QueryExecutor.RunSqlQueryReturn(strsql, 1)
        ' Reset before the loop so progress counts start from the first item of this run.
        ReportRowIndex = 1
        ' These per-item totals are filled from the aggregate query. Counts are Doubles because
        ' they are later formatted and added like the other numeric columns.
        Dim PurchaseVchCnt As Double, PurchaseReturnVchCnt As Double, Purchaseqty As Double, PurchaseReturnqty As Double, Purchaseamt As Double, PurchaseReturnamt As Double, NettPurchaseAmt As Double
        Dim GSTAmt As Double, ReturnGSTAmt As Double, NettPurchaseqty As Double

        ' There is one pass per item of the group. An item produces a row only as decided by the
        ' list-all flag below, so the list can end up with fewer rows than the group has items.
        While rs1.EOF = False
            ' reportAbort is shared state that can be set while the loop runs, and it is checked
            ' once per item. Rows already added stay in the list and the footer keeps the totals
            ' summed so far. This method sets the flag to True but never to False, so it must be
            ' False on entry or the loop stops at the first item.
            If CompanyInfo.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' ProgressBar.Value takes an integer in its range. The ratio uses the position before
            ' increment, so it runs from 100/RecordCount up to 100.
            PrgressBar.Value = (ReportRowIndex / rs1.RecordCount) * 100
            ReportRowIndex = ReportRowIndex + 1
            ' Every per-item total is zeroed here, because the aggregate query can return no row
            ' or NULL columns. Without the reset, an item with no movement would show the previous
            ' item's figures.
            PurchaseVchCnt = 0
            PurchaseReturnVchCnt = 0
            Purchaseqty = 0
            PurchaseReturnqty = 0
            Purchaseamt = 0
            PurchaseReturnamt = 0
            NettPurchaseAmt = 0
            GSTAmt = 0
            ReturnGSTAmt = 0
            NettPurchaseqty = 0
            ' This is declared with an initializer inside the loop, so it starts at 0 for every
            ' item. It is the column cursor shared by MasterValueArr and Throw_Total_Footer: each
            ' value written at position k is also added into footer entry k.
            Dim initialiseindex As Integer = 0
            Dim strsql1 As String = ""
            ' The query is one outer SELECT DISTINCT mastercode1 over tran2, filtered to this
            ' single item code, so it yields at most one row; each output column is a scalar
            ' subquery. The party condition (tran1.v1) appears only inside the subqueries. An item
            ' that moved only for other parties in the range still returns a row, with NULL sums
            ' and zero counts, while an item with no movement at all returns no row.
            strsql1 = "select DISTINCT mastercode1 "
            ' Voucher count: inner SELECT DISTINCT vchcode over the item's tran2 lines of vchtype
            ' 2 whose voucher header in tran1 matches the party codes and the date range, then
            ' COUNT over that derived table. A voucher with three lines for the same item
            ' therefore counts once.
            strsql1 = strsql1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " ) "
            ' The two branches differ only in whether a mastercode2 condition is added on tran2
            ' before the derived table "m" and the scalar subquery are closed. Slot 2 is expected
            ' to be "Y" or "N"; these are the only two branches that append the closing text.
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as m ) as salevch"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as m ) as salevch"
            End If
            ' Same count for vchtype 10, aliased srtnvch and later shown under the return
            ' voucher-count heading. The derived table is aliased "v" here.
            strsql1 = strsql1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (10)  "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as v ) as srtnvch"
            End If
            ' Quantity for vchtype 2: SUM of v145 over trantype=1 lines of vouchers that pass the
            ' party and date test. The result becomes Purchaseqty after its sign is removed
            ' further down.
            strsql1 = strsql1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2)  "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleqty"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as saleqty"
            End If

            ' The same quantity sum for vchtype 10, which becomes PurchaseReturnqty.
            strsql1 = strsql1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (10)"
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " ) "
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as srtnqty"
            End If

            ' The nett quantity is one SUM over both voucher types together, so the lines add with
            ' the signs stored in v145; it is not computed in code as purchase minus return. For
            ' example, stored -10 and +3 sum to -7 and are shown as 7.
            strsql1 = strsql1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2,10) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as nettsaleqty"
            End If

            ' Amounts sum v3 with the same filters. Unlike quantities, amounts are not made
            ' positive later, so they appear with whatever sign is stored.
            strsql1 = strsql1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as saleamt"
            End If
            strsql1 = strsql1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (10)"
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as srtnamt"
            End If
            ' The nett amount is again a single SUM across both types. The Avg Price column
            ' divides it by the sign-removed nett quantity.
            strsql1 = strsql1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rs1.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2,10) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as nettsaleamt"
            End If


            ' Tax comes from gstsummary, keyed by itemcode instead of mastercode1, as the sum of
            ' its three tax components. It is limited to the same party and dates through tran1,
            ' and by mastercode2 on gstsummary when the center flag is "Y".
            strsql1 = strsql1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rs1.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (2) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as salegstamt"
            End If
            strsql1 = strsql1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & rs1.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (" & MasterData.MasterName2Code(ReportFilters(1), 2, 0) & ") and  vchtype in (10) "
            strsql1 = strsql1 & " and dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & " )"
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(2) = "N" Then
                strsql1 = strsql1 & ") as srtngstamt"
            End If

            ' The outer FROM uses the tran2 date and optional center, but has no party test. It
            ' decides only whether a row comes back at all; the subqueries above supply the
            ' figures.
            strsql1 = strsql1 & " FROM tran2 as t  WHERE t.mastercode1 in (" & rs1.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10)  "
            strsql1 = strsql1 & " and t.dated >= " & FixDate(CDate(ReportFilters(4)), 0, False) & "  and t.dated <= " & FixDate(CDate(ReportFilters(5)), 0, False) & ""
            ' The center condition on the outer query is added only for "Y". For "N" no closing
            ' text is needed here because the outer WHERE has no open parenthesis.
            If ReportFilters(2) = "Y" Then
                strsql1 = strsql1 & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(3), 11, 0) & ")"
            End If
            Dim rs2 As New ADODB.Recordset
            ' The second argument 1 is passed through unchanged. The recordset's columns are read
            ' by the aliases defined in the string above.
            rs2 = QueryExecutor.RunSqlQueryReturn(strsql1, 1)
            ' Given the one-row shape above, this loop body runs once or not at all. If more rows
            ' ever came back, the last row's values would be the ones kept.
            While rs2.EOF = False
                ' SUM over no matching lines yields NULL, so each field is copied only when not
                ' NULL. Otherwise the zero set at the top of the item stays.
                If IsDBNull(rs2.Fields("salevch").Value) = False Then
                    PurchaseVchCnt = rs2.Fields("salevch").Value
                End If
                If IsDBNull(rs2.Fields("srtnvch").Value) = False Then
                    PurchaseReturnVchCnt = rs2.Fields("srtnvch").Value
                End If
                ' Quantities are made positive: a stored sum of -12.5 becomes 12.5, and 8 stays 8.
                ' The three quantity totals are handled this way, so quantity and average-price
                ' columns show magnitudes.
                If IsDBNull(rs2.Fields("saleqty").Value) = False Then
                    If rs2.Fields("saleqty").Value < 0 Then
                        Purchaseqty = rs2.Fields("saleqty").Value * -1
                    Else
                        Purchaseqty = rs2.Fields("saleqty").Value
                    End If
                End If
                If IsDBNull(rs2.Fields("srtnqty").Value) = False Then
                    If rs2.Fields("srtnqty").Value < 0 Then
                        PurchaseReturnqty = rs2.Fields("srtnqty").Value * -1
                    Else
                        PurchaseReturnqty = rs2.Fields("srtnqty").Value
                    End If
                End If
                If IsDBNull(rs2.Fields("nettsaleqty").Value) = False Then
                    If rs2.Fields("nettsaleqty").Value < 0 Then
                        NettPurchaseqty = rs2.Fields("nettsaleqty").Value * -1
                    Else
                        NettPurchaseqty = rs2.Fields("nettsaleqty").Value
                    End If
                End If
                ' Amounts and tax are copied as returned, with no sign change and no rounding
                ' until they are formatted for display.
                If IsDBNull(rs2.Fields("saleamt").Value) = False Then
                    Purchaseamt = rs2.Fields("saleamt").Value
                End If
                If IsDBNull(rs2.Fields("srtnamt").Value) = False Then
                    PurchaseReturnamt = rs2.Fields("srtnamt").Value
                End If
                If IsDBNull(rs2.Fields("nettsaleamt").Value) = False Then
                    NettPurchaseAmt = rs2.Fields("nettsaleamt").Value
                End If
                If IsDBNull(rs2.Fields("salegstamt").Value) = False Then
                    GSTAmt = rs2.Fields("salegstamt").Value
                End If
                If IsDBNull(rs2.Fields("srtngstamt").Value) = False Then
                    ReturnGSTAmt = rs2.Fields("srtngstamt").Value
                End If
                rs2.MoveNext()
            End While
            ' Every slot, 0 through 16, is set to an empty string, so trailing slots past the last
            ' column hold "" rather than Nothing or a value from an earlier item.
            MasterValueArr(0) = ""
            MasterValueArr(1) = ""
            MasterValueArr(2) = ""
            MasterValueArr(3) = ""
            MasterValueArr(4) = ""
            MasterValueArr(5) = ""
            MasterValueArr(6) = ""
            MasterValueArr(7) = ""
            MasterValueArr(8) = ""
            MasterValueArr(9) = ""
            MasterValueArr(10) = ""
            MasterValueArr(11) = ""
            MasterValueArr(12) = ""
            MasterValueArr(13) = ""
            MasterValueArr(14) = ""
            MasterValueArr(15) = ""
            MasterValueArr(16) = ""
            ' With slot 8 set to "Y", every item of the group gets a row, even one with no
            ' movement. Otherwise the else branch adds only items with a nonzero purchase or
            ' return quantity. Both branches write the same columns in the same order as the
            ' headers.
            If ReportFilters(8) = "Y" Then
                ' Name and unit text come straight from the item query. The alt and sub pairs are
                ' written only when their flags added matching columns above.
                MasterValueArr(initialiseindex) = rs1.Fields("Itemname").Value
                initialiseindex = initialiseindex + 1
                MasterValueArr(initialiseindex) = rs1.Fields("unit").Value
                initialiseindex = initialiseindex + 1
                If ReportFilters(13) = "Y" Then
                    MasterValueArr(initialiseindex) = rs1.Fields("altqty").Value
                    initialiseindex = initialiseindex + 1
                    MasterValueArr(initialiseindex) = rs1.Fields("altunit").Value
                    initialiseindex = initialiseindex + 1
                End If
                If ReportFilters(14) = "Y" Then
                    MasterValueArr(initialiseindex) = rs1.Fields("subqty").Value
                    initialiseindex = initialiseindex + 1
                    MasterValueArr(initialiseindex) = rs1.Fields("subunit").Value
                    initialiseindex = initialiseindex + 1
                End If
                ' In this branch the nett quantity cell uses InventorySettings.QtyDecimal places,
                ' while its footer and the other quantity cells here use 2 places.
                If ReportFilters(6) = "Nett Purchase" Then
                    MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseqty, InventorySettings.QtyDecimal)
                    ' Blank or whitespace-only footer entries are seeded with 0 so that CDbl on
                    ' the next line has a number to parse. The footer is kept as formatted text:
                    ' each item parses it back, adds its value and formats again. For example,
                    ' "25.00" plus 4.5 is formatted as 29.5 at 2 places.
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseqty), 2)
                    initialiseindex = initialiseindex + 1
                ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                    MasterValueArr(initialiseindex) = FormatDecimals(Purchaseqty, 2)
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseqty), 2)
                    initialiseindex = initialiseindex + 1
                    MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnqty), 2)
                    initialiseindex = initialiseindex + 1
                    MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseqty, 2)
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseqty), 2)
                    initialiseindex = initialiseindex + 1
                ElseIf ReportFilters(6) = "Purchase Only" Then
                    MasterValueArr(initialiseindex) = FormatDecimals(Purchaseqty, 2)
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseqty), 2)
                    initialiseindex = initialiseindex + 1
                ElseIf ReportFilters(6) = "Purchase Return Only" Then
                    MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnqty, 2)
                    If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                        Throw_Total_Footer(initialiseindex) = 0
                    End If
                    Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnqty), 2)
                    initialiseindex = initialiseindex + 1
                End If

                ' Average price is amount divided by quantity. For example, NettPurchaseAmt 1500
                ' and NettPurchaseqty 12 give 125. The footer for this column adds up the per-item
                ' averages, so items averaging 125 and 80 give a footer of 205, not an overall
                ' average.
                If ReportFilters(9) = "Y" Then
                    If ReportFilters(6) = "Nett Purchase" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                        initialiseindex = initialiseindex + 1
                        If NettPurchaseqty <> 0 Then
                            MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt / NettPurchaseqty, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt / NettPurchaseqty), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        Else
                            MasterValueArr(initialiseindex) = FormatDecimals(0, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        End If
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt), DefaultInfoSettings.CurrencyDecimalPlace)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt), DefaultInfoSettings.CurrencyDecimalPlace)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                        initialiseindex = initialiseindex + 1
                        ' Same average in the combined mode, here formatted to 2 places. It
                        ' follows the purchase, return and nett amount cells, matching the four
                        ' amount headers for this mode.
                        If NettPurchaseqty <> 0 Then
                            MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt / NettPurchaseqty, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt / NettPurchaseqty), 2)
                            initialiseindex = initialiseindex + 1
                        Else
                            MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                            initialiseindex = initialiseindex + 1
                        End If
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt), 2)
                        initialiseindex = initialiseindex + 1
                        ' Purchase-only average uses Purchaseamt over the sign-removed
                        ' Purchaseqty. A zero quantity falls to the else branch and writes 0.
                        If Purchaseqty <> 0 Then
                            MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt / Purchaseqty, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt / Purchaseqty), 2)
                            initialiseindex = initialiseindex + 1
                        Else
                            MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                            initialiseindex = initialiseindex + 1
                        End If
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt), 2)
                        initialiseindex = initialiseindex + 1
                        ' Return-only average uses the return amount and return quantity, with the
                        ' same zero-quantity fallback.
                        If PurchaseReturnqty <> 0 Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt / PurchaseReturnqty, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt / PurchaseReturnqty), 2)
                            initialiseindex = initialiseindex + 1
                        Else
                            MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                            initialiseindex = initialiseindex + 1
                        End If
                    End If
                End If

                ' Tax cells follow the amount cells, as in the header layout. The two-column modes
                ' write purchase tax then return tax from the separate gstsummary sums.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(6) = "Nett Purchase" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), 2)
                        initialiseindex = initialiseindex + 1
                    End If
                End If

                ' Counts are formatted like the other numbers, so 3 vouchers show as 3 with two
                ' decimals. Within these branches the index is left on the last count column after
                ' its write. Nothing later in the item reads it, and it starts at 0 again for the
                ' next item.
                If ReportFilters(11) = "Y" Then
                    If ReportFilters(6) = "Nett Purchase" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                    End If
                End If
                ' BuildListViewItems receives the filled array and the item code from the item
                ' query. Separately, a ListViewItem is built from the same array and added below.
                BuildListViewItems(MastList, MasterValueArr, 0, 1, 1, 1, rs1.Fields("code").Value)

                ' The item gets one subitem per array slot, 17 in all. Slots with no header column
                ' hold "".
                lvi = New ListViewItem(MasterValueArr)
                ' The Tag is a semicolon-separated string starting with "OnClickPurchaseAnalysis",
                ' then party, item name, center flag, center name, from date, to date, mode, tax
                ' flag, alt flag, sub flag and amount flag, each followed by ";". This fixed field
                ' order is what travels with the row.
                lvi.Tag = "OnClickPurchaseAnalysis;" & ReportFilters(1) & ";" & rs1.Fields("Itemname").Value & ";" & _
        ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & _
        ";" & ReportFilters(10) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                MastList.Items.Add(lvi)
            Else
                ' The test uses the separate purchase and return quantities, even in "Nett
                ' Purchase" mode. An item bought 5 and returned 5 is still listed with a nett
                ' quantity of 0. An item with amounts or tax but both quantities zero is skipped
                ' and adds nothing to the footer totals.
                If Purchaseqty <> 0 Or PurchaseReturnqty <> 0 Then
                    ' The layout is the same as in the list-all branch above, so both branches
                    ' have to agree on column order for the headers to line up.
                    MasterValueArr(initialiseindex) = rs1.Fields("Itemname").Value
                    initialiseindex = initialiseindex + 1
                    MasterValueArr(initialiseindex) = rs1.Fields("unit").Value
                    initialiseindex = initialiseindex + 1
                    If ReportFilters(13) = "Y" Then
                        MasterValueArr(initialiseindex) = rs1.Fields("altqty").Value
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = rs1.Fields("altunit").Value
                        initialiseindex = initialiseindex + 1
                    End If
                    If ReportFilters(14) = "Y" Then
                        MasterValueArr(initialiseindex) = rs1.Fields("subqty").Value
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = rs1.Fields("subunit").Value
                        initialiseindex = initialiseindex + 1
                    End If

                    ' In this branch the nett quantity cell uses 2 places, while the list-all
                    ' branch uses InventorySettings.QtyDecimal for the same cell.
                    If ReportFilters(6) = "Nett Purchase" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseqty), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(Purchaseqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseqty), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnqty), 2)
                        initialiseindex = initialiseindex + 1
                        MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseqty), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(Purchaseqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseqty), 2)
                        initialiseindex = initialiseindex + 1
                    ElseIf ReportFilters(6) = "Purchase Return Only" Then
                        MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnqty, 2)
                        If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                            Throw_Total_Footer(initialiseindex) = 0
                        End If
                        Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnqty), 2)
                        initialiseindex = initialiseindex + 1
                    End If

                    ' Amount cells use the same per-mode layout and zero-quantity average fallback
                    ' as in the list-all branch; mainly the decimal places passed differ.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(6) = "Nett Purchase" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt), 2)
                            initialiseindex = initialiseindex + 1
                            If NettPurchaseqty <> 0 Then
                                MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt / NettPurchaseqty, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt / NettPurchaseqty), 2)
                                initialiseindex = initialiseindex + 1
                            Else
                                MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                                initialiseindex = initialiseindex + 1
                            End If
                        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt), 2)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt), 2)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt), 2)
                            initialiseindex = initialiseindex + 1
                            If NettPurchaseqty <> 0 Then
                                MasterValueArr(initialiseindex) = FormatDecimals(NettPurchaseAmt / NettPurchaseqty, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(NettPurchaseAmt / NettPurchaseqty), 2)
                                initialiseindex = initialiseindex + 1
                            Else
                                MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                                initialiseindex = initialiseindex + 1
                            End If
                        ElseIf ReportFilters(6) = "Purchase Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt), 2)
                            initialiseindex = initialiseindex + 1
                            If Purchaseqty <> 0 Then
                                MasterValueArr(initialiseindex) = FormatDecimals(Purchaseamt / Purchaseqty, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(Purchaseamt / Purchaseqty), 2)
                                initialiseindex = initialiseindex + 1
                            Else
                                MasterValueArr(initialiseindex) = FormatDecimals(0, 2)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, 2)
                                initialiseindex = initialiseindex + 1
                            End If
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                            If PurchaseReturnqty <> 0 Then
                                MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnamt / PurchaseReturnqty, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnamt / PurchaseReturnqty), DefaultInfoSettings.CurrencyDecimalPlace)
                                initialiseindex = initialiseindex + 1
                            Else
                                MasterValueArr(initialiseindex) = FormatDecimals(0, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                    Throw_Total_Footer(initialiseindex) = 0
                                End If
                                Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + 0, DefaultInfoSettings.CurrencyDecimalPlace)
                                initialiseindex = initialiseindex + 1
                            End If
                        End If
                    End If

                    ' Tax cells here are formatted with DefaultInfoSettings.CurrencyDecimalPlace
                    ' for both the cell and its footer.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(6) = "Nett Purchase" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        ElseIf ReportFilters(6) = "Purchase Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(GSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(GSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(ReturnGSTAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(ReturnGSTAmt), DefaultInfoSettings.CurrencyDecimalPlace)
                            initialiseindex = initialiseindex + 1
                        End If
                    End If

                    ' Voucher-count cells mirror the list-all branch, including the index being
                    ' left on the final count column.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(6) = "Nett Purchase" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                        ElseIf ReportFilters(6) = "Purchase And Purchase Return" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                            initialiseindex = initialiseindex + 1
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                        ElseIf ReportFilters(6) = "Purchase Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseVchCnt), 2)
                        ElseIf ReportFilters(6) = "Purchase Return Only" Then
                            MasterValueArr(initialiseindex) = FormatDecimals(PurchaseReturnVchCnt, 2)
                            If Len(Trim(Throw_Total_Footer(initialiseindex))) = 0 Then
                                Throw_Total_Footer(initialiseindex) = 0
                            End If
                            Throw_Total_Footer(initialiseindex) = FormatDecimals(CDbl(Throw_Total_Footer(initialiseindex)) + CDbl(PurchaseReturnVchCnt), 2)
                        End If
                    End If
                    ' The row is handed to BuildListViewItems and then added as a ListViewItem
                    ' with the same Tag layout as in the list-all branch.
                    BuildListViewItems(MastList, MasterValueArr, 0, 1, 1, 1, rs1.Fields("code").Value)

                    lvi = New ListViewItem(MasterValueArr)
                    lvi.Tag = "OnClickPurchaseAnalysis;" & ReportFilters(1) & ";" & rs1.Fields("Itemname").Value & ";" & _
            ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & _
            ";" & ReportFilters(10) & ";" & ReportFilters(13) & ";" & ReportFilters(14) & ";" & ReportFilters(9) & ";"
                    MastList.Items.Add(lvi)
                End If
            End If
            ' The cursor advances whether or not the item produced a row, so skipped items still
            ' count toward the progress ratio.
            rs1.MoveNext()
        End While
        ' Painting resumes after the last item. The footer array now holds the totals for every
        ' listed row.
        MastList.EndUpdate()
        ' Both shared flags end up True, the same as on the early-return path. reportAbort is left
        ' True after a completed run, which matters for any code that checks it next.
        CompanyInfo.tmpentercnt = True
        CompanyInfo.reportAbort = True
        ' Hiding the bar and calling DoEvents lets the final list and labels repaint before
        ' control goes back to the caller.
        PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
