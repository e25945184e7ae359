' Builds a purchase analysis list for one account group of parties, with one row per item master
' (mastertype 6) over a date range. It first sets the header labels and a variable set of ListView
' columns from the positional ReportFilters values. It then reads the item list and runs one more
' query per item, whose scalar subqueries return voucher counts, quantities, amounts and tax for
' voucher types 2 and 10. Each item's figures fill a 17-cell array in the same order as the
' columns, running totals are kept per column position in Throw_Total_Footer, and the row is
' added. The loop stops early when AppGlobals.reportAbort is True, and the method sets that flag
' itself when it finishes or skips.
Option Strict Off
Option Explicit On

Imports ADODB
Partial Public Class PurAnalysRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 account group name, 1 material-center flag (Y or N), 2
    ''' material-center name, 3 and 4 the from and to dates, 5 the mode text, 6 an SQL expression
    ''' for the item name, 7 the zero-balance flag, 8 amount columns, 9 tax columns, 10
    ''' voucher-count columns, 12 alt quantity, 13 sub quantity. Index 11 is not read here.
    ''' ReportReload and Throw_Total_Footer are written and the caller sees the changes.
    ''' Throw_Total_Footer needs an entry for every column position written, up to index 16 with all
    ''' options on.
    ''' </summary>
    Sub loadPurchaseOnePartyGroupAllItems(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim ProgressIndex As Long

        ' When the refresh box is checked and an earlier run has already set ReportReload, the
        ' list is left as it is. The flags are set as they are on normal completion, the progress
        ' bar is hidden and DoEvents lets pending UI messages run before returning. This exit
        ' comes before BeginUpdate, so no EndUpdate is owed.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Setting this ByRef flag means the next call with the refresh box checked takes the skip
        ' path above. Only the caller can clear it again for a fresh build.
        ReportReload = True
        LableHading.Text = "One Party Group - All Items Purchase Analysis"
        ' Both items and columns are cleared because the column set below depends on the filters
        ' and can differ from the previous report.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Header labels and the footer array go through ClearHeaderFooter before any header text
        ' is set, so the text below replaces what an earlier report left. The footer totals later
        ' build on whatever Throw_Total_Footer holds after this call.
        Call ClearHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header2.Text = "Account Group  : " & ReportFilters(0)
        ' The material-center header is set only for flag Y. With N, Lbl_Header4 keeps whatever
        ' ClearHeaderFooter left in it.
        If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2)

        ' Both dates come in as text. The company date type picks FormatAltDate, and otherwise
        ' CDate parses the text and prints it as a two-digit day and month with a four-digit year.
        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header3.Text = "From : " & FormatAltDate(ReportFilters(3)) & " To : " & FormatAltDate(ReportFilters(4))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' Columns are added in a fixed sequence: item, unit, optional alt pair, optional sub pair,
        ' quantities, amounts with average price, tax, then voucher counts. The row code below
        ' moves RowIndex through exactly the same sequence. Adding, removing or reordering a
        ' column here needs the same change in both row branches, or the cells shift under the
        ' wrong headers.
        MastList.Columns.Add("Item Details", 330, System.Windows.Forms.HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
        ' Alt quantity and its unit always come as a pair. With both the alt and sub pairs on, the
        ' first quantity column moves from position 2 to position 6.
        If ReportFilters(12) = "Y" Then
            MastList.Columns.Add("Alt Qty.", 100, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add(" Alt Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
        End If


        ' Sub quantity and unit follow the alt pair when both are on. The row code fills them in
        ' that same order.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Sub Qty.", 100, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Sub Unit", 80, System.Windows.Forms.HorizontalAlignment.Left)
        End If

        ' The mode text has to match one of these four strings exactly. Any other value adds no
        ' quantity, amount, tax or voucher-count columns, and the row code skips those cells too.
        ' Only the item, unit and optional alt and sub cells are left.
        If ReportFilters(5) = "Nett Purchase" Then
            MastList.Columns.Add("Nett Purchase Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
            ' Combined mode is the widest layout, with purchase, return and nett quantities. With
            ' every option on, the count is 2 + 2 + 2 + 3 + 4 + 2 + 2 = 17 columns, which fills
            ' listarray exactly.
            MastList.Columns.Add("Purchase Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Purchase Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)

        ElseIf ReportFilters(5) = "Purchase Only" Then
            MastList.Columns.Add("Purchase Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Purchase Return Only" Then
            MastList.Columns.Add("Return Qty", 100, System.Windows.Forms.HorizontalAlignment.Right)

        End If

        ' Each amount layout ends with an Avg Price column. The row code computes it as the mode's
        ' amount divided by the mode's quantity.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(5) = "Nett Purchase" Then
                MastList.Columns.Add("Nett Purchase Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("Purchase Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Purchase Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, System.Windows.Forms.HorizontalAlignment.Right)

            ElseIf ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("Purchase Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("Return Amt", 100, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, System.Windows.Forms.HorizontalAlignment.Right)
            End If
        End If

        ' Only the header text depends on Comp_GSTType. The per-item query reads the same
        ' gstsummary sums whether the labels say GST or VAT. Nett and combined modes both get the
        ' purchase and return tax pair.
        If ReportFilters(9) = "Y" Then
            If AppGlobals.Comp_GSTType <> "VAT" Then
                If ReportFilters(5) = "Nett Purchase" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("GST Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("GST Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If
            Else
                If ReportFilters(5) = "Nett Purchase" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    MastList.Columns.Add("VAT Amt (Purchase Return)", 100, System.Windows.Forms.HorizontalAlignment.Right)
                End If

            End If
        End If


        ' Voucher-count columns are the last ones added. The row code relies on this by not
        ' advancing RowIndex after the final count cell.
        If ReportFilters(10) = "Y" Then
            If ReportFilters(5) = "Nett Purchase" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, System.Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Only" Then
                MastList.Columns.Add("No. of vch (Purchase)", 60, System.Windows.Forms.HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Purchase Return Only" Then
                MastList.Columns.Add("No. of vch (Purchase Return)", 60, System.Windows.Forms.HorizontalAlignment.Right)
            End If
        End If
        ' Styling is applied after the columns exist, then Details view with grid lines and
        ' full-row selection is set.
        SetListViewStyle(MastList)
        MastList.View = System.Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' This is called only after every column for the current filter set has been added, so it
        ' receives the complete column list under this fixed key.
        Call LoadColumnLayout("PurchaseOnePartyGroupAllItems", MastList)
        ' Indices 0 to 16 give 17 cells. Each column added above takes one cell, in the same
        ' order.
        Dim listarray(16) As String
        Dim lvdate As System.Windows.Forms.ListViewItem
        Dim Str As String
        ' BeginUpdate is matched by EndUpdate on both ways out of the loop: the abort exit and
        ' normal completion.
        MastList.BeginUpdate()

        ' ReportFilters(6) is spliced in as raw SQL twice, as the Itemname expression and as the
        ' sort key, so it must be a valid expression over master1 columns. Items are master1 rows
        ' with mastertype 6. The unit name is looked up in master1 by the code held in v1.
        Str = "select (" & ReportFilters(6) & ") as Itemname,code,(select m.name from master1 as m where m.code=master1.v1) as unit,"
        ' Column v4 is returned as altqty and is also used as the code for the altunit lookup. v8
        ' plays the same double role for subqty and subunit on the next line.
        Str = Str & "    v4 as altqty, (select m.name from master1 as m where m.code=master1.v4) as altunit, "
        Str = Str & "  v8 as subqty, (select m.name from master1 as m where m.code=master1.v8) as subunit "
        Str = Str & "   from master1 where mastertype=6 order by " & ReportFilters(6) & ""

        Dim RS As New ADODB.Recordset
        ' RS is read once from the first row to EOF. Its RecordCount is the divisor for the
        ' progress percentage.
        RS = QueryExecutor.RunSqlQueryReturn(Str, 1)

        ' These hold the per-item totals from the second query. TmpSp2 and TmpSp3 are the voucher
        ' counts for types 2 and 10. TmpSp4 to TmpSp6 are the purchase, return and nett
        ' quantities, and TmpSp7 to TmpSp9 the matching amounts. TmpSp10 and TmpSp11 are the
        ' purchase and return tax.
        Dim TmpSp2 As Double
        Dim TmpSp3 As Double
        Dim TmpSp4 As Double
        Dim TmpSp5 As Double
        Dim TmpSp6 As Double
        Dim TmpSp7 As Double
        Dim TmpSp8 As Double
        Dim TmpSp9 As Double
        Dim TmpSp10 As Double
        Dim TmpSp11 As Double
        ' RowIndex is the position of the next cell to fill in both listarray and
        ' Throw_Total_Footer, so a cell and its footer total share one index.
        Dim RowIndex As Integer
        ' Counting from 1 means the first item already shows progress, and the last item reaches
        ' 100.
        ProgressIndex = 1
        While RS.EOF = False

            ' reportAbort is checked once per item, so a caller that wants a full run must set it
            ' False before calling. If it is still True from an earlier run, the loop ends on the
            ' first item and adds nothing. Rows already added stay in the list when the loop
            ' aborts.
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' For example, with 8 items the first pass gives 1 / 8 * 100 = 12.5 and the eighth
            ' gives 100. The Double result is converted to the Integer Value on assignment, which
            ' Option Strict Off allows; 12.5 rounds to 12.
            PrgressBar.Value = (ProgressIndex / RS.RecordCount) * 100
            ProgressIndex = ProgressIndex + 1
            ' All ten totals and RowIndex are reset for each item. When the second query returns
            ' no row or a sum is NULL, the total is not assigned, so without the reset an item
            ' with no transactions would show the previous item's figures.
            TmpSp2 = 0
            TmpSp3 = 0
            TmpSp4 = 0
            TmpSp5 = 0
            TmpSp6 = 0
            TmpSp7 = 0
            TmpSp8 = 0
            TmpSp9 = 0
            TmpSp10 = 0
            TmpSp11 = 0
            RowIndex = 0

            Dim str1 As String
            str1 = ""

            ' One query runs per item. The outer SELECT DISTINCT mastercode1 over tran2 returns a
            ' row only when the item has a trantype 1 line of voucher type 2 or 10 in the date
            ' range, and at the chosen material center when flag Y is set. The figures come from
            ' the scalar subqueries in the select list. Because mastercode1 is matched to a single
            ' item code, at most one row comes back.
            str1 = "select DISTINCT mastercode1 "
            ' The type 2 voucher count takes distinct vchcode values from this item's tran2 lines
            ' whose tran1 header is type 2, falls in the date range and has a party (tran1.v1)
            ' that is a mastertype 2 row under the chosen account group. The DISTINCT set is
            ' wrapped as derived table m, so a voucher with several lines for the item is counted
            ' once.
            str1 = str1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2) "
            ' The date bounds sit inside the tran1 subquery, so the voucher header date decides
            ' inclusion. Both ends are inclusive.
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " ) "
            ' The parenthesis added just before this closes the tran1 subquery, so the
            ' material-center test applies to mastercode2 on the item's tran2 lines. Both branches
            ' close the same parentheses and set the same alias; they differ only by that test.
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"

            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as m ) as salevch"
            End If

            ' The same count is made for type 10 vouchers, wrapped as derived table v and returned
            ' as srtnvch. It feeds the Return voucher-count column.
            str1 = str1 & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in ( select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (10)  "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " ) "

            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as v ) as srtnvch"
            End If

            ' The type 2 quantity is sum(v145) over trantype 1 lines, with the same party-group,
            ' voucher-type and date test on the tran1 header. A SUM over no lines gives NULL, and
            ' the reader below then leaves the reset value of 0.
            str1 = str1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchtype=2  and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2)  "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"

            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as saleqty"
            End If

            ' The type 10 quantity uses the same pattern and is returned as srtnqty. It feeds the
            ' Return Qty column.
            str1 = str1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (10) "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " ) "
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as srtnqty"
            End If

            ' The nett quantity sums v145 over both voucher types in one pass, so it equals the
            ' stored type 2 sum plus the stored type 10 sum. For example, stored sums of -20 and 5
            ' give -15, which is shown as 15 once the absolute value below is applied.
            str1 = str1 & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2,10) "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as nettsaleqty"
            End If

            ' Amounts come from column v3, using the same filters as the matching quantities.
            ' saleamt is type 2, srtnamt is type 10 and nettsaleamt covers both.
            str1 = str1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2)"
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as saleamt"
            End If

            str1 = str1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (10) "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as srtnamt"
            End If

            ' The nett amount covers both voucher types together. Unlike the quantities, it is not
            ' made absolute below, so it keeps its stored sign.
            str1 = str1 & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & RS.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2,10) "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as nettsaleamt"
            End If

            ' Tax for an item is igstamt plus cgstamt plus sgstamt from gstsummary. It is matched
            ' on itemcode and gstsummary's own vchtype, and the voucher must still pass the same
            ' party-group and date test on tran1. When flag Y is set, the material-center test is
            ' appended inside this subquery as well.
            str1 = str1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & RS.Fields("code").Value & ") and vchtype=2 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (2)"
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as salegstamt"
            End If

            ' The type 10 tax uses the same pattern, is returned as srtngstamt and feeds the
            ' return tax column.
            str1 = str1 & ",(select sum(igstamt + cgstamt + sgstamt) FROM gstsummary  WHERE itemcode in (" & RS.Fields("code").Value & ") and vchtype=10 and vchcode in (select vchcode from tran1 where v1 in (select code from master1 where mastertype=2 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ")) and  vchtype in (10) "
            str1 = str1 & " and dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & spdb(CDate(ReportFilters(4)), 0, False)
            str1 = str1 & " )"
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
            ElseIf ReportFilters(1) = "N" Then ' Without Material Center
                str1 = str1 & ") as srtngstamt"
            End If

            ' This outer FROM only decides whether a row comes back. It uses the same item,
            ' trantype, voucher-type and date tests as the subqueries but has no party-group test,
            ' so an item with lines only for other parties still returns a row whose subqueries
            ' give zero counts and NULL sums.
            str1 = str1 & " FROM tran2 as t  WHERE t.mastercode1 in (" & RS.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (2,10)  "
            str1 = str1 & " and t.dated >= " & spdb(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & spdb(CDate(ReportFilters(4)), 0, False)

            ' This keeps row presence in step with the subqueries, which apply the same
            ' material-center test.
            If ReportFilters(1) = "Y" Then
                str1 = str1 & " and t.mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(2), 11, 0) & ")"
            End If

            Dim rs1 As New ADODB.Recordset
            ' A new recordset is built for each item and read to EOF right away.
            rs1 = QueryExecutor.RunSqlQueryReturn(str1, 1)

            ' The loop reads at most one row. When no lines match, it does not run and every total
            ' stays 0, so the item is dropped unless the zero-balance flag is Y.
            While rs1.EOF = False
                ' Voucher counts are taken as returned. COUNT gives 0 rather than NULL when
                ' nothing matches, so these normally assign 0.
                If IsDBNull(rs1.Fields("salevch").Value) = False Then TmpSp2 = rs1.Fields("salevch").Value
                If IsDBNull(rs1.Fields("srtnvch").Value) = False Then TmpSp3 = rs1.Fields("srtnvch").Value
                ' Quantities are stored as absolute values. For example, a saleqty sum of -12.5
                ' gives TmpSp4 = 12.5, and a sum of 8 stays 8. The return and nett quantities
                ' below are handled the same way.
                If IsDBNull(rs1.Fields("saleqty").Value) = False Then
                    If rs1.Fields("saleqty").Value < 0 Then
                        TmpSp4 = rs1.Fields("saleqty").Value * (-1)
                    Else
                        TmpSp4 = rs1.Fields("saleqty").Value
                    End If
                End If
                If IsDBNull(rs1.Fields("srtnqty").Value) = False Then
                    If rs1.Fields("srtnqty").Value < 0 Then
                        TmpSp5 = rs1.Fields("srtnqty").Value * (-1)
                    Else
                        TmpSp5 = rs1.Fields("srtnqty").Value
                    End If
                End If
                If IsDBNull(rs1.Fields("nettsaleqty").Value) = False Then
                    If rs1.Fields("nettsaleqty").Value < 0 Then
                        TmpSp6 = rs1.Fields("nettsaleqty").Value * (-1)
                    Else
                        TmpSp6 = rs1.Fields("nettsaleqty").Value
                    End If
                End If
                ' Amounts and tax keep their sign, so an average price can come out negative. For
                ' example, a nett amount of -300 over a nett quantity of 12 gives -25.00.
                If IsDBNull(rs1.Fields("saleamt").Value) = False Then TmpSp7 = rs1.Fields("saleamt").Value
                If IsDBNull(rs1.Fields("srtnamt").Value) = False Then TmpSp8 = rs1.Fields("srtnamt").Value
                If IsDBNull(rs1.Fields("nettsaleamt").Value) = False Then TmpSp9 = rs1.Fields("nettsaleamt").Value
                If IsDBNull(rs1.Fields("salegstamt").Value) = False Then TmpSp10 = rs1.Fields("salegstamt").Value
                If IsDBNull(rs1.Fields("srtngstamt").Value) = False Then TmpSp11 = rs1.Fields("srtngstamt").Value


                rs1.MoveNext()
            End While

            ' All 17 cells are cleared for each item. Cells past the last column of the current
            ' layout therefore stay blank, and no text from the previous item carries over.
            For i1 As Integer = 0 To 16
                listarray(i1) = ""
            Next
            ' Zero balance checkbox
            If ReportFilters(7) = "Y" Then
                ' With the zero-balance flag Y, every item in RS gets a row, including items with
                ' no transactions. The cell sequence below must match the column sequence built
                ' above.
                listarray(RowIndex) = RS.Fields("Itemname").Value
                RowIndex = RowIndex + 1
                listarray(RowIndex) = RS.Fields("unit").Value
                RowIndex = RowIndex + 1
                If ReportFilters(12) = "Y" Then
                    listarray(RowIndex) = RS.Fields("altqty").Value
                    RowIndex = RowIndex + 1
                    listarray(RowIndex) = RS.Fields("altunit").Value
                    RowIndex = RowIndex + 1
                End If


                If ReportFilters(13) = "Y" Then
                    listarray(RowIndex) = RS.Fields("subqty").Value
                    RowIndex = RowIndex + 1
                    listarray(RowIndex) = RS.Fields("subunit").Value
                    RowIndex = RowIndex + 1
                End If

                ' Each figure cell follows the same steps: write the formatted value, add it to
                ' the footer entry at the same position, and advance RowIndex.
                If ReportFilters(5) = "Nett Purchase" Then
                    listarray(RowIndex) = FormatValue(TmpSp6, 2)
                    ' A blank footer entry is set to 0 first, so the addition below starts from a
                    ' number.
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    ' With Option Strict Off, + between the footer text and a Double converts the
                    ' text to a number and adds. For example, a footer of 10.5 plus TmpSp6 = 2.25
                    ' gives 12.75, which is passed through FormatValue with 2 and stored back as
                    ' text.
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp6, 2)
                    RowIndex = RowIndex + 1

                ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                    ' Combined mode writes purchase, return and nett quantities in that order,
                    ' matching the three columns added for it.
                    listarray(RowIndex) = FormatValue(TmpSp4, 2)
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp4, 2)
                    RowIndex = RowIndex + 1

                    listarray(RowIndex) = FormatValue(TmpSp5, 2)
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp5, 2)
                    RowIndex = RowIndex + 1
                    listarray(RowIndex) = FormatValue(TmpSp6, 2)
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp6, 2)
                    RowIndex = RowIndex + 1

                ElseIf ReportFilters(5) = "Purchase Only" Then
                    listarray(RowIndex) = FormatValue(TmpSp4, 2)
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp4, 2)
                    RowIndex = RowIndex + 1

                ElseIf ReportFilters(5) = "Purchase Return Only" Then
                    listarray(RowIndex) = FormatValue(TmpSp5, 2)
                    If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                        Throw_Total_Footer(RowIndex) = 0
                    End If
                    Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp5, 2)
                    RowIndex = RowIndex + 1

                End If
                ' The amount cells follow the quantity mode: first the mode's amount or amounts,
                ' then the average price.
                If ReportFilters(8) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        listarray(RowIndex) = FormatValue(TmpSp9, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp9, 2)
                        RowIndex = RowIndex + 1
                        ' The average price is the nett amount over the nett quantity. For
                        ' example, TmpSp9 = 1500 and TmpSp6 = 12 give 125.00. The guard avoids
                        ' dividing by zero.
                        If TmpSp6 <> 0 Then
                            listarray(RowIndex) = FormatValue(TmpSp9 / TmpSp6, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            ' The footer for the Avg Price column adds up each row's average. For
                            ' example, rows of 125.00 and 75.00 give a footer of 200.00.
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp9 / TmpSp6), 2)
                            RowIndex = RowIndex + 1
                        Else
                            ' A zero quantity shows 0.00. RowIndex still advances, so the later
                            ' cells keep their column positions.
                            listarray(RowIndex) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                            RowIndex = RowIndex + 1
                        End If


                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        ' Combined mode writes the purchase, return and nett amounts, and then the
                        ' average.
                        listarray(RowIndex) = FormatValue(TmpSp7, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp7, 2)
                        RowIndex = RowIndex + 1

                        listarray(RowIndex) = FormatValue(TmpSp8, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp8, 2)
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = FormatValue(TmpSp9, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp9, 2)
                        RowIndex = RowIndex + 1
                        ' In combined mode the average uses the nett figures, TmpSp9 over TmpSp6,
                        ' just as in Nett Purchase mode.
                        If TmpSp6 <> 0 Then

                            listarray(RowIndex) = FormatValue(TmpSp9 / TmpSp6, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp9 / TmpSp6), 2)
                            RowIndex = RowIndex + 1
                        Else
                            listarray(RowIndex) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                            RowIndex = RowIndex + 1

                        End If

                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        ' Purchase Only takes its average from the type 2 figures. For example,
                        ' TmpSp7 = 900 over TmpSp4 = 30 gives 30.00.
                        listarray(RowIndex) = FormatValue(TmpSp7, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp7, 2)
                        RowIndex = RowIndex + 1
                        If TmpSp4 <> 0 Then
                            listarray(RowIndex) = FormatValue(TmpSp7 / TmpSp4, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp7 / TmpSp4), 2)
                            RowIndex = RowIndex + 1
                        Else
                            listarray(RowIndex) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                            RowIndex = RowIndex + 1
                        End If

                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        ' Purchase Return Only takes its average from the type 10 figures, TmpSp8
                        ' over TmpSp5, with the same zero guard.
                        listarray(RowIndex) = FormatValue(TmpSp8, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp8, 2)
                        RowIndex = RowIndex + 1
                        If TmpSp5 <> 0 Then
                            listarray(RowIndex) = FormatValue(TmpSp8 / TmpSp5, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp8 / TmpSp5), 2)
                            RowIndex = RowIndex + 1
                        Else
                            listarray(RowIndex) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                            RowIndex = RowIndex + 1
                        End If
                    End If
                End If

                ' The tax cells match the tax columns: nett and combined modes write purchase tax
                ' and then return tax, while the single modes write one cell.
                If ReportFilters(9) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        listarray(RowIndex) = FormatValue(TmpSp10, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = FormatValue(TmpSp11, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        listarray(RowIndex) = FormatValue(TmpSp10, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = FormatValue(TmpSp11, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        listarray(RowIndex) = FormatValue(TmpSp10, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        listarray(RowIndex) = FormatValue(TmpSp11, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                        RowIndex = RowIndex + 1

                    End If

                End If

                ' Voucher counts fill the last one or two cells. RowIndex is not advanced after
                ' the final count, because nothing follows it in the row.
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(5) = "Nett Purchase" Then
                        ' Counts go through FormatValue with 2 decimals like the other figures,
                        ' and they are also summed into the footer.
                        listarray(RowIndex) = FormatValue(TmpSp2, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = FormatValue(TmpSp3, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        listarray(RowIndex) = FormatValue(TmpSp2, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = FormatValue(TmpSp3, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        listarray(RowIndex) = FormatValue(TmpSp2, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)

                    ElseIf ReportFilters(5) = "Purchase Return Only" Then
                        listarray(RowIndex) = FormatValue(TmpSp3, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                    End If

                End If
                ' PrintListExtend gets the filled cell array and the item code before the
                ' ListViewItem is built from the same array.
                PrintListExtend(MastList, listarray, 0, 1, 1, 1, RS.Fields("code").Value)
                ' The item is built from all 17 cells. Positions past the layout's column count
                ' hold empty strings.
                lvdate = New System.Windows.Forms.ListViewItem(listarray)
                ' Tag packs the row's context as semicolon-separated text in a fixed order: the
                ' literal PurchaseOneItemGroupofParties, the group, the item name, filters 1 to 6,
                ' two literal N fields, then filters 7, 9, 10, 12 and 13, and finally filter 8.
                ' Every field, including the last, is followed by a semicolon. Any code that
                ' splits this Tag depends on that order.
                lvdate.Tag = "PurchaseOneItemGroupofParties;" & ReportFilters(0) & ";" & RS.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"
                ' With the zero-balance flag Y, each item adds exactly one row here.
                MastList.Items.Add((lvdate))
            Else
                ' With the zero-balance flag not Y, an item gets a row only when its purchase or
                ' return quantity is nonzero. The test uses TmpSp4 and TmpSp5 in every mode, so in
                ' Nett Purchase mode an item with purchase 5 and return 5 is still shown even if
                ' its nett quantity is 0.
                If TmpSp4 <> 0 Or TmpSp5 <> 0 Then
                    ' From here the cell building repeats the branch above line for line. A change
                    ' to the column layout has to be made in both copies.
                    listarray(RowIndex) = RS.Fields("Itemname").Value
                    RowIndex = RowIndex + 1
                    listarray(RowIndex) = RS.Fields("unit").Value
                    RowIndex = RowIndex + 1
                    If ReportFilters(12) = "Y" Then
                        listarray(RowIndex) = RS.Fields("altqty").Value
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = RS.Fields("altunit").Value
                        RowIndex = RowIndex + 1
                    End If


                    If ReportFilters(13) = "Y" Then
                        listarray(RowIndex) = RS.Fields("subqty").Value
                        RowIndex = RowIndex + 1
                        listarray(RowIndex) = RS.Fields("subunit").Value
                        RowIndex = RowIndex + 1
                    End If

                    ' The quantity cells follow the same mode order and footer accumulation as in
                    ' the first branch.
                    If ReportFilters(5) = "Nett Purchase" Then
                        listarray(RowIndex) = FormatValue(TmpSp6, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp6, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                        listarray(RowIndex) = FormatValue(TmpSp4, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp4, 2)
                        RowIndex = RowIndex + 1

                        listarray(RowIndex) = FormatValue(TmpSp5, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp5, 2)
                        RowIndex = RowIndex + 1

                        listarray(RowIndex) = FormatValue(TmpSp6, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp6, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase Only" Then
                        listarray(RowIndex) = FormatValue(TmpSp4, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp4, 2)
                        RowIndex = RowIndex + 1

                    ElseIf ReportFilters(5) = "Purchase Return Only" Then

                        listarray(RowIndex) = FormatValue(TmpSp5, 2)
                        If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                            Throw_Total_Footer(RowIndex) = 0
                        End If
                        Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp5, 2)
                        RowIndex = RowIndex + 1

                    End If
                    ' The amount cells and average price use the same division and zero-quantity
                    ' guard as the first branch.
                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            listarray(RowIndex) = FormatValue(TmpSp9, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp9, 2)
                            RowIndex = RowIndex + 1
                            ' For example, a nett amount of 480 over a nett quantity of 16 gives
                            ' 30.00, and a quantity of 0 gives 0.00.
                            If TmpSp6 <> 0 Then
                                listarray(RowIndex) = FormatValue(TmpSp9 / TmpSp6, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp9 / TmpSp6), 2)
                                RowIndex = RowIndex + 1
                            Else
                                listarray(RowIndex) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                                RowIndex = RowIndex + 1
                            End If


                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            listarray(RowIndex) = FormatValue(TmpSp7, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp7, 2)
                            RowIndex = RowIndex + 1

                            listarray(RowIndex) = FormatValue(TmpSp8, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp8, 2)
                            RowIndex = RowIndex + 1
                            listarray(RowIndex) = FormatValue(TmpSp9, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp9, 2)
                            RowIndex = RowIndex + 1
                            ' In combined mode the average again uses nett amount over nett
                            ' quantity.
                            If TmpSp6 <> 0 Then

                                listarray(RowIndex) = FormatValue(TmpSp9 / TmpSp6, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp9 / TmpSp6), 2)
                                RowIndex = RowIndex + 1
                            Else
                                listarray(RowIndex) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                                RowIndex = RowIndex + 1

                            End If

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp7, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp7, 2)
                            RowIndex = RowIndex + 1
                            ' Purchase Only divides the type 2 amount by the type 2 quantity.
                            If TmpSp4 <> 0 Then
                                listarray(RowIndex) = FormatValue(TmpSp7 / TmpSp4, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp7 / TmpSp4), 2)
                                RowIndex = RowIndex + 1
                            Else
                                listarray(RowIndex) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                                RowIndex = RowIndex + 1
                            End If

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp8, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp8, 2)
                            RowIndex = RowIndex + 1
                            ' Purchase Return Only divides the type 10 amount by the type 10
                            ' quantity.
                            If TmpSp5 <> 0 Then
                                listarray(RowIndex) = FormatValue(TmpSp8 / TmpSp5, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + (TmpSp8 / TmpSp5), 2)
                                RowIndex = RowIndex + 1
                            Else
                                listarray(RowIndex) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                    Throw_Total_Footer(RowIndex) = 0
                                End If
                                Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + 0, 2)
                                RowIndex = RowIndex + 1
                            End If
                        End If
                    End If

                    ' The tax cells are written in the same order as the tax columns, as in the
                    ' first branch.
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            listarray(RowIndex) = FormatValue(TmpSp10, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                            RowIndex = RowIndex + 1
                            listarray(RowIndex) = FormatValue(TmpSp11, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                            RowIndex = RowIndex + 1

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            listarray(RowIndex) = FormatValue(TmpSp10, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                            RowIndex = RowIndex + 1
                            listarray(RowIndex) = FormatValue(TmpSp11, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                            RowIndex = RowIndex + 1

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp10, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp10, 2)
                            RowIndex = RowIndex + 1

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp11, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp11, 2)
                            RowIndex = RowIndex + 1

                        End If

                    End If

                    ' The voucher counts are again last, and RowIndex is not advanced after the
                    ' final one.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Nett Purchase" Then
                            listarray(RowIndex) = FormatValue(TmpSp2, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)
                            RowIndex = RowIndex + 1
                            listarray(RowIndex) = FormatValue(TmpSp3, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                        ElseIf ReportFilters(5) = "Purchase And Purchase Return" Then
                            listarray(RowIndex) = FormatValue(TmpSp2, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)
                            RowIndex = RowIndex + 1
                            listarray(RowIndex) = FormatValue(TmpSp3, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                        ElseIf ReportFilters(5) = "Purchase Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp2, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp2, 2)

                        ElseIf ReportFilters(5) = "Purchase Return Only" Then
                            listarray(RowIndex) = FormatValue(TmpSp3, 2)
                            If Len(Trim(Throw_Total_Footer(RowIndex))) = 0 Then
                                Throw_Total_Footer(RowIndex) = 0
                            End If
                            Throw_Total_Footer(RowIndex) = FormatValue(Throw_Total_Footer(RowIndex) + TmpSp3, 2)

                        End If

                    End If
                    ' The same PrintListExtend call as in the first branch, with the filled array
                    ' and item code.
                    PrintListExtend(MastList, listarray, 0, 1, 1, 1, RS.Fields("code").Value)
                    lvdate = New System.Windows.Forms.ListViewItem(listarray)
                    ' The Tag uses the same field order as the first branch, so rows from either
                    ' branch can be split the same way.
                    lvdate.Tag = "PurchaseOneItemGroupofParties;" & ReportFilters(0) & ";" & RS.Fields("Itemname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & ReportFilters(8) & ";"

                    ' A row is added only for items that passed the nonzero quantity test.
                    MastList.Items.Add((lvdate))
                End If
            End If

            ' RS moves to the next item whether or not a row was added. Without this step the loop
            ' would keep processing the same item.
            RS.MoveNext()
        End While
        ' Ends the batch update started before the loop, so the list repaints with all rows added.
        MastList.EndUpdate()

        ' Both flags end True here, as on the skip path. A later run therefore needs the caller to
        ' reset reportAbort before its loop will process any item.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' After the progress bar is hidden, DoEvents lets the form repaint before control returns
        ' to the caller.
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
