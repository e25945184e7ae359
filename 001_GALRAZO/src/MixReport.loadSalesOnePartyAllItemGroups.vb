' Builds a one-party sales analysis in a ListView, with one row per item group, for a date range
' and an optional material center. A single Sub does all the work. It sets the header labels and
' columns from the filter list and reads the groups from master1. For each group it walks the
' items under that group and runs one aggregate SQL query per item against tran1/tran2, adding up
' voucher counts, quantities, amounts and GST. Each group's totals become a row whose cell
' positions match the columns added earlier and the running footer array. When the refresh box is
' ticked and a load is already flagged, the call only raises the abort flags and hides the
' progress bar.
Imports ADODB

Partial Public Class MixReport


    ''' <summary>
    ''' Reads ReportFilters by fixed index: 0 party name, 1 material-center flag ("Y"/"N"), 2
    ''' material center name, 3 and 4 from/to dates, 5 report mode, 6 SQL expression for the group
    ''' name, 7 show-all-groups flag, 8 amounts flag, 9 GST flag, 10 voucher-count flag. Entries 11
    ''' to 13 are only copied into each row's Tag, so the list needs at least 14 entries.
    ''' Throw_Total_Footer is indexed by the same column positions as the rows, is added to in
    ''' place, and must reach index 12. ReportReload is written back to the caller.
    ''' </summary>
    Public Sub loadSalesOnePartyAllItemGroups(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar,
                                   ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList,
                                   ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label,
                                   ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label,
                                   ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label,
                                   ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label,
                                   ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String,
                                   ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType below to choose between FormatYmdDate and
        ' a fixed dd-MM-yyyy layout for the date header.
        Const ymd As String = CompanyDateTypeAD
        ' Local aliases for the shared query runner and master lookup. Every SQL string below goes
        ' through gbls, and mG turns the party and material-center names into codes for the IN
        ' lists.
        Dim gbls As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim mG As GALRAZO.MasterService = AppGlobals.MasterData
        Dim rorcnt As Long
        ' Second call while a load is flagged: when the refresh box is ticked and ReportReload is
        ' already True, nothing is rebuilt. The flags are raised, the progress bar is hidden, and
        ' the tail at the end of the Sub runs again.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' reportAbort is the flag the group loop below checks before each group.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted.
            Application.DoEvents()
        Else
        ' Marks a load as started, so a later call with the refresh box ticked takes the stop
        ' branch above instead of rebuilding.
        ReportReload = True
        'Load Master List View 
        LableHading.Text = "One Party - All Item Group Sale Analysis"
        ' Rows and columns are both cleared because the column set depends on the mode and flags
        ' and may differ from the previous run. Refresh repaints the empty list before the slow
        ' queries begin.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Runs before any header text is assigned, so the labels set below override whatever
        ' reportHead leaves in them. It also receives the footer array.
        Call reportHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header2.Text = "Account Name  : " & ReportFilters(0)
        ' Header4 is only written when the material-center filter is on. With "N" it keeps the
        ' text reportHead left.
        If ReportFilters(1) = "Y" Then Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
        ' Both dates must convert with CDate. The header shows them either through FormatYmdDate
        ' or as day-month-year, depending on the company date setting.
        If AppGlobals.Comp_CompanyDateType = ymd Then
            Lbl_Header3.Text = "Date From : " & FormatYmdDate(CDate(ReportFilters(3))) & " To : " & FormatYmdDate(CDate(ReportFilters(4)))
        Else
            Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        ' Columns 0 and 1 are always Group and Unit, matching MastItms(0) and MastItms(1). A
        ' WinForms ListView draws its first column left-aligned regardless of the Right setting.
        MastList.Columns.Add("Group", 240, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 80, HorizontalAlignment.Left)
        ' Quantity columns for the chosen mode start at position 2. A mode string matching none of
        ' the four branches adds no quantity column here, and no amount, GST or count column
        ' below, so its rows hold only group and unit.
        If ReportFilters(5) = "Nett Sale" Then
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Sales Only" Then
            MastList.Columns.Add("Sales Qty", 100, HorizontalAlignment.Right)
        ElseIf ReportFilters(5) = "Sales Return Only" Then
            MastList.Columns.Add("Return Qty", 100, HorizontalAlignment.Right)
        End If

        ' Amount columns follow the quantity columns, each mode ending with Avg Price. In Sales
        ' And Sales Return the quantities take positions 2 to 4, the amounts 5 to 7 and Avg Price
        ' 8. In the other three modes quantity is 2, amount 3 and Avg Price 4. The footer fix-up
        ' after the loop relies on these positions.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("Sales Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("Return Amt", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Avg Price", 100, HorizontalAlignment.Right)
            End If
        End If

        ' GST columns come after amounts. Nett Sale and Sales And Sales Return both show the sale
        ' GST and the return GST separately; no nett GST column is produced.
        If ReportFilters(9) = "Y" Then
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
            End If
        End If

        ' Voucher-count columns are last, so the row code below can leave the final position
        ' without advancing itmLen.
        If ReportFilters(10) = "Y" Then
            If ReportFilters(5) = "Nett Sale" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Only" Then
                MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
            ElseIf ReportFilters(5) = "Sales Return Only" Then
                MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
            End If
        End If
        ' Details view is needed for the columns to show; gridlines and full-row selection only
        ' affect display.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after all columns exist, with the key SalesOnePartyAllItemGroups, so loadLay
        ' receives MastList with the final column set for this mode.
        loadLay("SalesOnePartyAllItemGroups", MastList)

        Dim Lvi As ListViewItem, MastItms() As String
        ' Fourteen slots, indices 0 to 13. The widest case, Sales And Sales Return with amounts,
        ' GST and counts all on, fills 13 of them: 2 fixed + 3 quantity + 4 amount + 2 GST + 2
        ' count, ending at index 12.
        ReDim MastItms(13)
        ' Groups are master1 rows with mastertype 5. ReportFilters(6) is pasted into the SQL
        ' twice, as the selected expression and as the sort key, so it must be a valid expression
        ' over master1. The rows come back in that order and the list keeps it.
        Dim qry As String = "select (" & ReportFilters(6) & ") as Groupname,code from master1 where mastertype=5 order by " & ReportFilters(6) & ""
        Dim rsgrplist As New Recordset
        rsgrplist = gbls.RunSqlQueryReturn(qry, 1)
        ' Per-group accumulators, voucher counts included, are held as Double and later go through
        ' FormatValue(..., 2) like the other figures.
        Dim salevch As Double, srtnvch As Double, sale As Double
        Dim srtn As Double, nettsale As Double, saleamt As Double
        Dim srtnamt As Double, nettsaleamt As Double, salegstamt As Double
        Dim srtngstamt As Double, itmLen As Integer
        ' Counts groups from 1 for the progress bar.
        rorcnt = 1
        While rsgrplist.EOF = False
            ' Checked once per group, before its queries run. Exiting leaves the rows added so far
            ' in the list and still runs the footer fix-up after the loop.
            If AppGlobals.reportAbort = True Then Exit While
            ' Percentage of groups started, relying on RecordCount being known for this recordset.
            ' With 3 groups the value goes 33.33, 66.67, 100, stored as 33, 67 and 100 once
            ' converted to the bar's integer Value. It reaches 100 exactly on the last group and
            ' never exceeds it.
            PrgressBar.Value = rorcnt / rsgrplist.RecordCount * 100
            rorcnt = rorcnt + 1
            ' All accumulators are reset per group because they sum over the items of the current
            ' group only; itmLen restarts at column 0 for the new row.
            salevch = 0 : srtnvch = 0 : sale = 0 : srtn = 0
            nettsale = 0 : saleamt = 0 : srtnamt = 0
            nettsaleamt = 0 : salegstamt = 0 : srtngstamt = 0
            itmLen = 0

            ' Items are master1 rows with mastertype 6 whose parentgrp is this group's code. A
            ' group with no items runs no inner query and keeps all totals at zero, so it only
            ' appears when ReportFilters(7) is "Y".
            Dim qry1 As String = "select code from master1 where mastertype=6 and parentgrp in (" & rsgrplist.Fields("code").Value & ")"
            Dim rsitmgrplist As New Recordset
            rsitmgrplist = gbls.RunSqlQueryReturn(qry1, 1)
            ' One aggregate query per item; its results are added into the group totals.
            While rsitmgrplist.EOF = False
                ' The select list is a set of scalar subqueries that do not refer to the outer
                ' row, so any returned row carries the same values. The outer FROM below only
                ' decides whether a row comes back at all.
                Dim mySql As String = "select DISTINCT mastercode1 "
                ' Sale voucher count: distinct vchcode values among this item's tran2 lines of
                ' vchtype 9 whose voucher in tran1 belongs to the party, has vchtype 9 and falls
                ' in the date range. The inner DISTINCT is wrapped in a derived table, which most
                ' SQL engines require to carry an alias, hence "as m" here and "as v" below.
                mySql = mySql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ") "
                ' The material-center test lands on tran2.mastercode2 inside the inner WHERE,
                ' before the brackets are closed; with "N" only the brackets are closed. Every
                ' subquery below repeats this pair of branches.
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as m ) as salevch"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as m ) as salevch"
                End If
                ' Return voucher count: the same shape with vchtype 3 on both tran2 and tran1.
                mySql = mySql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (3)  and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as v ) as srtnvch"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as v ) as srtnvch"
                End If
                ' Quantities are sums of v145 over lines with trantype 1; this one takes sale
                ' vouchers only. Unlike the counts, these sums also filter on trantype.
                mySql = mySql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9)  and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleqty"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as saleqty"
                End If
                mySql = mySql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (3) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnqty"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as srtnqty"
                End If
                ' Nett quantity leaves tran2.vchtype open and admits vouchers of type 9 or 3 in
                ' tran1. It is therefore a single sum over both kinds of line, with whatever signs
                ' v145 carries.
                mySql = mySql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9,3) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleqty"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as nettsaleqty"
                End If
                ' Amounts repeat the quantity pattern with v3 in place of v145: sale, return, then
                ' a nett sum over both voucher types.
                mySql = mySql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as saleamt"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as saleamt"
                End If
                mySql = mySql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (3) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtnamt"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as srtnamt"
                End If
                mySql = mySql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9,3) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as nettsaleamt"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as nettsaleamt"
                End If
                ' GST is the sum of v15, v16 and v17 per line. This subquery covers sale vouchers
                ' and the next one return vouchers; no nett GST is queried.
                mySql = mySql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (9) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as salegstamt"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as salegstamt"
                End If

                mySql = mySql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & mG.MasterName2Code(ReportFilters(0), 2, 0) & ") and  vchtype in (3) and dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")) as srtngstamt"
                ElseIf ReportFilters(1) = "N" Then
                    mySql = mySql & ") as srtngstamt"
                End If

                ' The outer FROM picks this item's trantype-1 lines of type 9 or 3 dated in range.
                ' It tests t.dated on tran2 rather than the voucher date in tran1, and it has no
                ' party test. DISTINCT mastercode1 over a single code yields at most one row. If
                ' the item has such lines only for other parties, the row still returns, with NULL
                ' sums and zero counts.
                mySql = mySql & " FROM tran2 as t  WHERE t.mastercode1 in (" & rsitmgrplist.Fields("code").Value & ") and t.trantype=1 and t.vchtype in (9,3)  and t.dated >= " & DateForSql(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & DateForSql(CDate(ReportFilters(4)), 0, False) & ""

                ' Same material-center restriction for the outer row, applied only on "Y".
                If ReportFilters(1) = "Y" Then
                    mySql = mySql & " and t.mastercode2 in (" & mG.MasterName2Code(ReportFilters(2), 11, 0) & ")"
                End If
                'Create cursor and query the Data
                Dim rs As New Recordset
                rs = gbls.RunSqlQueryReturn(mySql, 1)

                ' Runs at most once, since the outer query returns at most one row for a single
                ' item code.
                While rs.EOF = False
                    ' Subqueries with no matching lines give NULL for the sums, so each field is
                    ' tested with IsDBNull before adding. A count over nothing is 0 and adds
                    ' nothing.
                    If IsDBNull(rs("salevch").Value) = False Then salevch = salevch + rs("salevch").Value
                    If IsDBNull(rs("srtnvch").Value) = False Then srtnvch = srtnvch + rs("srtnvch").Value

                    If IsDBNull(rs("saleqty").Value) = False Then
                        ' Quantities are added as absolute values, so sale and return quantities
                        ' stay positive whichever sign v145 is stored with. For a saleqty of -12
                        ' the group total grows by 12.
                        If rs("saleqty").Value < 0 Then
                            sale = sale + (rs("saleqty").Value * -1)
                        Else
                            sale = sale + rs("saleqty").Value
                        End If
                    End If

                    If IsDBNull(rs("srtnqty").Value) = False Then
                        If rs("srtnqty").Value < 0 Then
                            srtn = srtn + (rs("srtnqty").Value * -1)
                        Else
                            srtn = srtn + (rs("srtnqty").Value)
                        End If
                    End If

                    ' The sign of the nett quantity is dropped per item before it is added to the
                    ' group, so items at -7 and +2 give a group nett quantity of 9.
                    If IsDBNull(rs("nettsaleqty").Value) = False Then
                        If rs("nettsaleqty").Value < 0 Then
                            nettsale = (nettsale) + (rs("nettsaleqty").Value * -1)
                        Else
                            nettsale = nettsale + rs("nettsaleqty").Value
                        End If
                    End If
                    'amt part
                    If IsDBNull(rs("saleamt").Value) = False Then saleamt = saleamt + rs("saleamt").Value

                    If IsDBNull(rs("srtnamt").Value) = False Then srtnamt = srtnamt + rs("srtnamt").Value

                    ' Amounts and GST, unlike quantities, are added with their signs, so the
                    ' average price derived later takes the sign of the amount.
                    If IsDBNull(rs("nettsaleamt").Value) = False Then nettsaleamt = nettsaleamt + rs("nettsaleamt").Value

                    If IsDBNull(rs("salegstamt").Value) = False Then salegstamt = salegstamt + rs("salegstamt").Value

                    If IsDBNull(rs("srtngstamt").Value) = False Then srtngstamt = srtngstamt + rs("srtngstamt").Value

                    rs.MoveNext()
                End While
                ' Each item's recordset is closed before the next item; only the group and item
                ' lists stay open.
                rs.Close()
                rsitmgrplist.MoveNext()
            End While
            ' All items of the group are summed; the row is built next.
            rsitmgrplist.Close()
            ' MastItms is reused across groups, so every slot is blanked. Cells not filled for the
            ' current mode stay empty strings.
            MastItms(0) = "" : MastItms(1) = "" : MastItms(2) = ""
            MastItms(3) = "" : MastItms(4) = "" : MastItms(5) = ""
            MastItms(6) = "" : MastItms(7) = ""
            MastItms(8) = "" : MastItms(9) = "" : MastItms(10) = ""
            MastItms(11) = "" : MastItms(12) = "" : MastItms(13) = ""
            'Code Part

            If ReportFilters(7) = "Y" Then
                ' Show-all mode: a row is added for every group, including groups whose totals are
                ' all zero.
                MastItms(itmLen) = rsgrplist.Fields("Groupname").Value
                itmLen = itmLen + 1
                ' The unit cell is always the literal text Unit; no unit is looked up.
                MastItms(itmLen) = "Unit"
                itmLen = itmLen + 1
                If ReportFilters(5) = "Nett Sale" Then
                    MastItms(itmLen) = FormatValue(nettsale, 2)
                    ' A blank footer cell is seeded with 0 so the next line can add to it. The
                    ' footer holds text, and each addition converts the stored string back to a
                    ' number, so FormatValue's output has to stay convertible. For example, footer
                    ' "10.50" plus a nettsale of 4 stores FormatValue(14.5, 2).
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsale, 2)
                    itmLen = itmLen + 1
                ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                    ' Sales And Sales Return fills sale, return and nett quantities at positions
                    ' 2, 3 and 4. The nett position later serves as the divisor of the footer
                    ' average.
                    MastItms(itmLen) = FormatValue(sale, 2)
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + sale, 2)
                    itmLen = itmLen + 1

                    MastItms(itmLen) = FormatValue(srtn, 2)
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtn, 2)
                    itmLen = itmLen + 1

                    MastItms(itmLen) = FormatValue(nettsale, 2)
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsale, 2)
                    itmLen = itmLen + 1
                ElseIf ReportFilters(5) = "Sales Only" Then
                    MastItms(itmLen) = FormatValue(sale, 2)
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + sale, 2)
                    itmLen = itmLen + 1
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastItms(itmLen) = FormatValue(srtn, 2)
                    If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                    Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtn, 2)
                    itmLen = itmLen + 1
                End If

                If ReportFilters(8) = "Y" Then
                    If ReportFilters(5) = "Nett Sale" Then
                        MastItms(itmLen) = FormatValue(nettsaleamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsaleamt, 2)
                        itmLen = itmLen + 1

                        ' Average price is amount over quantity, falling back to 0 when the
                        ' quantity is zero to avoid dividing by zero. For nettsaleamt 1500 and
                        ' nettsale 60 the cell gets FormatValue(25, 2).
                        If nettsale <> 0 Then
                            MastItms(itmLen) = FormatValue(nettsaleamt / nettsale, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            ' The footer's average is set again after the loop, as total amount over
                            ' total quantity.
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (nettsaleamt / nettsale), 2)
                            itmLen = itmLen + 1
                        Else
                            ' A zero average still occupies its column and adds 0 to the footer,
                            ' keeping later columns at their positions.
                            MastItms(itmLen) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                            itmLen = itmLen + 1
                        End If
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        ' Sale, return and nett amounts go to positions 5, 6 and 7, followed by
                        ' the nett average at 8.
                        MastItms(itmLen) = FormatValue(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + saleamt, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnamt, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(nettsaleamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsaleamt, 2)
                        itmLen = itmLen + 1

                        If nettsale <> 0 Then
                            MastItms(itmLen) = FormatValue(nettsaleamt / nettsale, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (nettsaleamt / nettsale), 2)
                            itmLen = itmLen + 1
                        Else
                            MastItms(itmLen) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                            itmLen = itmLen + 1
                        End If
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        MastItms(itmLen) = FormatValue(saleamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + saleamt, 2)
                        itmLen = itmLen + 1

                        ' Sales Only divides sale amount by sale quantity rather than the nett
                        ' figures.
                        If sale <> 0 Then
                            MastItms(itmLen) = FormatValue(saleamt / sale, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (saleamt / sale), 2)
                            itmLen = itmLen + 1
                        Else
                            MastItms(itmLen) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                            itmLen = itmLen + 1
                        End If
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        MastItms(itmLen) = FormatValue(srtnamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnamt, 2)
                        itmLen = itmLen + 1

                        ' Sales Return Only averages return amount over return quantity.
                        If srtn <> 0 Then
                            MastItms(itmLen) = FormatValue(srtnamt / srtn, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (srtnamt / srtn), 2)
                            itmLen = itmLen + 1
                        Else
                            MastItms(itmLen) = FormatValue(0, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                            itmLen = itmLen + 1
                        End If
                    End If
                End If
                'gstamt
                If ReportFilters(9) = "Y" Then
                    If ReportFilters(5) = "Nett Sale" Then
                        ' Nett Sale shows both GST totals, matching the two GST columns added for
                        ' that mode.
                        MastItms(itmLen) = FormatValue(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                        itmLen = itmLen + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        MastItms(itmLen) = FormatValue(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                        itmLen = itmLen + 1
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        MastItms(itmLen) = FormatValue(salegstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                        itmLen = itmLen + 1

                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        MastItms(itmLen) = FormatValue(srtngstamt, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                        itmLen = itmLen + 1
                    End If
                End If
                'NoVch(Sl, Sr)
                If ReportFilters(10) = "Y" Then
                    If ReportFilters(5) = "Nett Sale" Then
                        ' itmLen is advanced after the sale count. It is not advanced after the
                        ' last count, since no column follows.
                        MastItms(itmLen) = FormatValue(salevch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)
                        itmLen = itmLen + 1

                        ' itmLen stays on the last count column; the next group resets it before
                        ' any further use.
                        MastItms(itmLen) = FormatValue(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)

                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        MastItms(itmLen) = FormatValue(salevch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        MastItms(itmLen) = FormatValue(salevch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)

                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        MastItms(itmLen) = FormatValue(srtnvch, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)
                    End If
                End If

                ' The item is built from the current contents of MastItms. Trailing blank slots
                ' become subitems with no column and are not shown.
                Lvi = New ListViewItem(MastItms)
                ' Tag layout: the literal SalesOnePartyGroupofItems, the group name, then
                ' ReportFilters(0) to (13) in order, each followed by a semicolon. Splitting on
                ' ';' gives 16 fields plus a trailing empty one.
                Lvi.Tag = "SalesOnePartyGroupofItems;" & rsgrplist.Fields("Groupname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                MastList.Items.Add(Lvi)
                'New Code part End
            Else
                ' Without show-all, a group appears only if its sale or return quantity is
                ' non-zero. The test uses these two even in Nett Sale mode, so a group whose sale
                ' and return quantities are both 0 is hidden whatever its amounts.
                If sale <> 0 Or srtn <> 0 Then
                    MastItms(itmLen) = rsgrplist.Fields("Groupname").Value
                    itmLen = itmLen + 1
                    MastItms(itmLen) = "Unit"
                    itmLen = itmLen + 1
                    ' Cell filling mirrors the show-all branch position for position, so columns
                    ' and footer indices agree in both branches.
                    If ReportFilters(5) = "Nett Sale" Then
                        MastItms(itmLen) = FormatValue(nettsale, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsale, 2)
                        itmLen = itmLen + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        MastItms(itmLen) = FormatValue(sale, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + sale, 2)
                        itmLen = itmLen + 1

                        MastItms(itmLen) = FormatValue(srtn, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtn, 2)
                        itmLen = itmLen + 1
                        MastItms(itmLen) = FormatValue(nettsale, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsale, 2)
                        itmLen = itmLen + 1
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        MastItms(itmLen) = FormatValue(sale, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + sale, 2)
                        itmLen = itmLen + 1
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        MastItms(itmLen) = FormatValue(srtn, 2)
                        If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                        Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtn, 2)
                        itmLen = itmLen + 1
                    End If

                    If ReportFilters(8) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            MastItms(itmLen) = FormatValue(nettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsaleamt, 2)
                            itmLen = itmLen + 1

                            If nettsale <> 0 Then
                                MastItms(itmLen) = FormatValue(nettsaleamt / nettsale, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (nettsaleamt / nettsale), 2)
                                itmLen = itmLen + 1
                            Else
                                MastItms(itmLen) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                                itmLen = itmLen + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            MastItms(itmLen) = FormatValue(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + saleamt, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnamt, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(nettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + nettsaleamt, 2)
                            itmLen = itmLen + 1

                            If nettsale <> 0 Then
                                MastItms(itmLen) = FormatValue(nettsaleamt / nettsale, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (nettsaleamt / nettsale), 2)
                                itmLen = itmLen + 1
                            Else
                                MastItms(itmLen) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                                itmLen = itmLen + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            MastItms(itmLen) = FormatValue(saleamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + saleamt, 2)
                            itmLen = itmLen + 1

                            If sale <> 0 Then
                                MastItms(itmLen) = FormatValue(saleamt / sale, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (saleamt / sale), 2)
                                itmLen = itmLen + 1
                            Else
                                MastItms(itmLen) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                                itmLen = itmLen + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            MastItms(itmLen) = FormatValue(srtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnamt, 2)
                            itmLen = itmLen + 1

                            If srtn <> 0 Then
                                MastItms(itmLen) = FormatValue(srtnamt / srtn, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + (srtnamt / srtn), 2)
                                itmLen = itmLen + 1
                            Else
                                MastItms(itmLen) = FormatValue(0, 2)
                                If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                                Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + 0, 2)
                                itmLen = itmLen + 1
                            End If
                        End If
                    End If

                    'gst amt
                    If ReportFilters(9) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            MastItms(itmLen) = FormatValue(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                            itmLen = itmLen + 1

                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            MastItms(itmLen) = FormatValue(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                            itmLen = itmLen + 1

                        ElseIf ReportFilters(5) = "Sales Only" Then
                            MastItms(itmLen) = FormatValue(salegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salegstamt, 2)
                            itmLen = itmLen + 1

                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            MastItms(itmLen) = FormatValue(srtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtngstamt, 2)
                            itmLen = itmLen + 1
                        End If
                    End If

                    'NoVch(Sl, Sr)
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            MastItms(itmLen) = FormatValue(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            MastItms(itmLen) = FormatValue(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)
                            itmLen = itmLen + 1

                            MastItms(itmLen) = FormatValue(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            MastItms(itmLen) = FormatValue(salevch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + salevch, 2)
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            MastItms(itmLen) = FormatValue(srtnvch, 2)
                            If Len(Trim(Throw_Total_Footer(itmLen))) = 0 Then Throw_Total_Footer(itmLen) = 0
                            Throw_Total_Footer(itmLen) = FormatValue(Throw_Total_Footer(itmLen) + srtnvch, 2)
                        End If
                    End If
                    ' Rows, and with them footer contributions, come only from groups that passed
                    ' the quantity test.
                    Lvi = New ListViewItem(MastItms)
                    Lvi.Tag = "SalesOnePartyGroupofItems;" & rsgrplist.Fields("Groupname").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(9) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                    MastList.Items.Add(Lvi)
                End If
            End If
            rsgrplist.MoveNext()
        End While
        ' Footer Avg Price fix-up, for when amounts are shown. With two groups averaging 10 on 30
        ' units and 20 on 10 units, the loop leaves 30 in the cell. This block writes (300+200)/40
        ' = 12.5 instead.
        If ReportFilters(8) = "Y" Then
            ' Defaults fit the single-quantity modes, with quantity at 2. An avgcol of 0 means no
            ' fix-up, which is what an unmatched mode string gets.
            Dim avgcol As Integer = 0, qtycol As Integer = 2
            If ReportFilters(5) = "Sales And Sales Return" Then
                ' Sales And Sales Return puts Avg Price at 8 and nett quantity at 4, with the nett
                ' amount at 7, just left of the average.
                avgcol = 8 : qtycol = 4
            ElseIf ReportFilters(5) = "Nett Sale" Or ReportFilters(5) = "Sales Only" Or ReportFilters(5) = "Sales Return Only" Then
                ' The other three modes put the amount at 3 and the average at 4, with quantity at
                ' the default 2.
                avgcol = 4
            End If
            ' Skips the fix-up when the footer cell is blank, as it stays if no row wrote to it.
            If avgcol > 0 AndAlso Len(Trim(Throw_Total_Footer(avgcol))) > 0 Then
                ' A zero total quantity gives an average of 0 instead of dividing by zero.
                If CDbl(Throw_Total_Footer(qtycol)) = 0 Then
                    Throw_Total_Footer(avgcol) = FormatValue(0, 2)
                Else
                    ' Uses avgcol - 1 as the amount column, which the column layout ensures: 7
                    ' over 4 in the two-sided mode, 3 over 2 otherwise. A footer amount of 1500
                    ' over a quantity of 60 gives 25.
                    Throw_Total_Footer(avgcol) = FormatValue(CDbl(Throw_Total_Footer(avgcol - 1)) / CDbl(Throw_Total_Footer(qtycol)), 2)
                End If
            End If
        End If
        End If
        ' Runs on both paths: after a finished or aborted build, and after the stop branch.
        ' reportAbort is left True and this Sub never clears it. The caller has to reset it before
        ' the next build, or the group loop exits on its first pass and only headers and columns
        ' appear.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
        ' Nothing in this Sub sets the progress bar's Visible back to True.
        PrgressBar.Visible = False
        ' Lets the list and labels repaint once the work is done.
        Application.DoEvents()
    End Sub

End Class
