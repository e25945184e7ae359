' Fills a ListView with a per-party breakdown of one item group's sales and returns over a date
' range, driven by a positional ReportFilters list that picks the visible columns, the quantity
' mode and an optional material-center filter. A first query lists every party found in tran1 rows
' of vchtype 9 or 3, ordered by name; for each party a second query gathers voucher counts,
' quantity, amount and GST sums from tran2, and the results are written into a row whose cell
' order must match the columns built earlier. Running column totals are kept as strings in the
' caller's Throw_Total_Footer array, and the average-price total is recomputed once after the
' loop. AppGlobals.reportAbort is polled once per party and is set True on both paths out,
' together with tmpentercnt, so a fresh run needs it cleared first.
Imports ADODB

Partial Public Class MixReport
    ''' <summary>
    ''' Two paths are chosen by RefreshReport and ReportReload. A rebuild sets the ByRef
    ''' ReportReload to True, so a later call made while RefreshReport is still checked only repeats
    ''' the closing flag settings and leaves the list alone. Throw_Total_Footer is read and written
    ''' by column index, so it must have a slot for every column index used; with every option on,
    ''' the report has 13 columns, indices 0 to 12.
    ''' </summary>
    Public Sub loadSalesOneItemGroupAllParties(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Const ADC As String = CompanyDateTypeAD
        Dim DBMaster As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim DataBaseType As String = DatabaseHandles.ActiveModel
        ' Long counter of parties reached so far, starting at 1, used only to drive the progress
        ' bar.
        Dim pub_tmpcnt As Long
        ' With RefreshReport checked on an already loaded report, no rows, columns, labels or
        ' totals are touched; only the abort flags are set, the progress bar is hidden and pending
        ' window messages are processed.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded before any work is done, so a refresh-checked call that
            ' arrives later takes the branch above instead of starting a second rebuild.
            ReportReload = True
            LableHading.Text = "One Item - All Parties Sale Analysis"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Row filling below treats a blank total slot as 0 and adds to anything else, so
            ' whatever this call leaves in Throw_Total_Footer becomes the starting value of each
            ' column total.
            ClearHeadingFooting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' ReportFilters(0) is the item group name; besides the header, every per-party query
            ' resolves it to codes through MasterName2Code with 5 and places the result in an IN
            ' list on parentgrp.
            Lbl_Header2.Text = "Item Group  : " & ReportFilters(0)
            ' ReportFilters(1) decides material-center filtering: "Y" shows ReportFilters(2) in
            ' the header and adds a mastercode2 IN filter, resolved through MasterName2Code with
            ' 11, to every subquery. The subquery builders close their clauses only for "Y" or
            ' "N", so those are the two values this flag is expected to take.
            If ReportFilters(1) = "Y" Then
                Lbl_Header4.Text = "Material Center : " & ReportFilters(2)
            End If
            ' Dates in ReportFilters(3) and (4) are passed through AD2BS when the company date
            ' type equals CompanyDateTypeAD; otherwise they are parsed with CDate and shown as
            ' dd-MM-yyyy. The same two filters bound every dated condition in the queries.
            If AppGlobals.Comp_CompanyDateType = ADC Then
                Lbl_Header3.Text = "Date From : " & AD2BS(ReportFilters(3)) & " To : " & AD2BS(ReportFilters(4))
            Else
                Lbl_Header3.Text = "Date From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
            End If
            ' The columns are added in a fixed order: party, optional GSTIN, quantities, optional
            ' amounts with average price, optional GST, optional voucher counts. Each row's cells
            ' are written later in that same order through a running index, so adding, removing or
            ' reordering a column here needs the same change in both row-filling blocks and in the
            ' average recompute after the loop.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("Party Name & Address", 240, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            End If
            ' ReportFilters(8) = "Y" inserts GSTIN as the second column, which shifts every later
            ' column right by one; the average recompute after the loop accounts for this shift.
            If ReportFilters(8) = "Y" Then
                MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
            End If
            ' ReportFilters(5) is the quantity mode, matched as an exact string against four
            ' values. "Sales And Sales Return" gives three quantity columns and each other mode
            ' gives one; a value matching none of them adds no quantity column.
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
            ' ReportFilters(14) = "Y" adds the amount columns for the chosen mode, always followed
            ' by one Avg Price column. The amount just before Avg Price is the one the post-loop
            ' recompute divides by the quantity total.
            If ReportFilters(14) = "Y" Then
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
            ' ReportFilters(10) = "Y" adds GST columns: one for either single-direction mode, and
            ' both the sale and the return column for "Nett Sale" and "Sales And Sales Return".
            If ReportFilters(10) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("GST Amt (Sale)", 100, HorizontalAlignment.Right)
                    MastList.Columns.Add("GST Amt (sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If
            ' ReportFilters(11) = "Y" adds voucher-count columns with the same one-or-two rule as
            ' GST. These are always the last columns, so nothing is written after them in a row.
            If ReportFilters(11) = "Y" Then
                If ReportFilters(5) = "Sales Only" Then
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                ElseIf ReportFilters(5) = "Sales Return Only" Then
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("No. of vch (sales)", 60, HorizontalAlignment.Right)
                    MastList.Columns.Add("No. of vch (sale Return)", 60, HorizontalAlignment.Right)
                End If
            End If
            ' All columns exist at this point, so the layout handled next by ReportListColumns
            ' under the "SalesOneItemGroupAllParties" key sees the final column set.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            '---------------------------
            ReportListColumns("SalesOneItemGroupAllParties", MastList)
            '---------------------------
            Dim ReportFooter(13) As String
            Dim MastItem As ListViewItem
            Dim MasterQuery As String
            Dim rsMasteName As Recordset
            Dim rs As Recordset
            ' Party list query: the inner derived table groups tran1 rows by v1, so each distinct
            ' v1 value appears once, and name, address and GSTIN come from correlated master1
            ' lookups on matching code. ReportFilters(6) is placed into the SQL as the column read
            ' from master1 for the name, so it decides both the shown name and the sort order.
            MasterQuery = "select v1,pname,adress,gstin from (select v1,(select " & ReportFilters(6) & " from master1 where code=tran1.v1) as pname,"
            ' The address is four master1 fields joined with single spaces. The Acc_Model database
            ' type uses the '&' operator form of string concatenation; any other type uses CONCAT.
            If DataBaseType = "Acc_Model" Then
                MasterQuery = MasterQuery & "(select T2 & ' ' & T3 & ' ' & T4 & ' ' & T5 from master1 where code=tran1.v1) as adress,"
            Else
                MasterQuery = MasterQuery & "(select concat(T2 , ' ' , T3 , ' ' , T4 , ' ' , T5 ) from master1 where code=tran1.v1) as adress,"
            End If
            MasterQuery = MasterQuery & "(select T10 from master1 where code=tran1.v1) as gstin"
            ' No date range or item group is applied here, so parties with no activity for the
            ' group in the period are still listed. They are kept out of the report only by the
            ' blank-row check further down, when ReportFilters(9) is not "Y".
            MasterQuery = MasterQuery & " from tran1 where vchtype in (9,3) group by v1) as v order by pname"

            rsMasteName = New Recordset
            ' Per-party accumulators: npt and nsrt hold the two voucher counts, the rest hold
            ' quantity, amount and GST sums. All are reset at the top of each party so a party
            ' with no data shows zeros.
            Dim npt As Double
            Dim nsrt As Double
            Dim nsaleqty As Double
            Dim nsrtnqty As Double
            Dim nnettsaleqty As Double
            Dim nsaleamt As Double
            Dim nsrtnamt As Double
            Dim nnettsaleamt As Double
            Dim nsalegstamt As Double
            Dim nsrtngstamt As Double
            Dim focusindex As Integer = 0
            Dim blankrow As String
            rsMasteName = DBMaster.RunSqlQueryReturn(MasterQuery, 1)
            ' The counter is 1 before the first party and is increased after the bar is set, so
            ' the first update already shows a share instead of 0.
            pub_tmpcnt = 1
            ' One pass per party in name order; each pass builds and runs its own aggregate query
            ' and adds at most one row.
            Do Until rsMasteName.EOF
                ' This flag is only read here and is set True at the end of every call, so if it
                ' is still True on entry the loop stops before the first party and the report
                ' stays empty apart from its columns.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                ' The bar moves by share of parties processed. With 4 parties, the passes set
                ' 1/4*100 = 25, then 50, 75 and 100; with 3 parties, the first value 33.33 is
                ' stored as 33 because the property is an integer.
                PrgressBar.Value = (pub_tmpcnt / rsMasteName.RecordCount) * 100
                pub_tmpcnt = pub_tmpcnt + 1

                npt = 0.0
                nsrt = 0.0
                nsaleqty = 0.0
                nsrtnqty = 0.0
                nnettsaleqty = 0.0
                nsaleamt = 0.0
                nsrtnamt = 0.0
                nnettsaleamt = 0.0
                nsalegstamt = 0.0
                nsrtngstamt = 0.0
                ' The cell index restarts at 0 for every party, since each row is filled from its
                ' first cell onward.
                focusindex = 0

                '-----------------------------------------------------------------

                Dim strsql As String = ""
                ' The per-party statement selects DISTINCT mastercode1 from tran2 rows of the
                ' group and date range, without restricting them to the party, and adds ten scalar
                ' subqueries that do filter on the party. The subqueries do not refer to the outer
                ' row, so every row returned carries the same ten values; the outer rows only
                ' decide whether anything comes back at all.
                strsql = "select DISTINCT mastercode1 "
                ' The sale voucher count takes DISTINCT vchcode from tran2 lines whose mastercode1
                ' is a master1 code with mastertype 6 under the group's parentgrp, limited to
                ' vouchers of this party in the date range, and counts them in a derived table. A
                ' voucher holding three lines of the group therefore counts once.
                strsql = strsql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ") "
                ' The derived table (alias m) and the scalar subquery (salevch) are closed here,
                ' with the material-center condition inside them when the filter is on.
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as m ) as salevch"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as m ) as salevch"

                End If
                '---------------------------------------------
                strsql = strsql & ",(select count(vchcode) FROM (SELECT DISTINCT vchcode  FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (3)  and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as v ) as srtnvch"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as v ) as srtnvch"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=9  and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9)  and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as saleqty"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as saleqty"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (3) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ") "
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as srtnqty"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as srtnqty"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v145) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9,3) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as nettsaleqty"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as nettsaleqty"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as saleamt"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as saleamt"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (3) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as srtnamt"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as srtnamt"
                End If
                '---------------------------------------------
                strsql = strsql & ",(select sum(v3) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9,3) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as nettsaleamt"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as nettsaleamt"
                End If
                '------------------------------------------
                strsql = strsql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=9 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (9) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as salegstamt"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as salegstamt"
                End If
                '-----------------------------------------------------------------------------------------
                strsql = strsql & ",(select sum(v15+v16+v17) FROM tran2  WHERE mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & ")) and trantype=1 and vchtype=3 and vchcode in (select vchcode from tran1 where v1 in (" & rsMasteName.Fields("v1").Value & ") and  vchtype in (3) and dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False) & ")"
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")) as srtngstamt"
                ElseIf ReportFilters(1) = "N" Then
                    strsql = strsql & ") as srtngstamt"
                End If

                ' The outer FROM repeats the group and date restriction on tran2 itself, using the
                ' alias t. Rows are returned only when the group has at least one trantype 1 line
                ' of vchtype 9 or 3 in the period, for any party.
                strsql = strsql & " FROM tran2 as t  WHERE t.mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 5, 0) & "))"
                strsql = strsql & " and t.trantype=1 and t.vchtype in (9,3)  and t.dated >= " & FromDateForDataBase(CDate(ReportFilters(3)), 0, False) & "  and t.dated <= " & FromDateForDataBase(CDate(ReportFilters(4)), 0, False)

                ' The material-center restriction is applied to the outer rows only when the flag
                ' is "Y"; this clause needs no "N" branch because nothing has to be closed.
                If ReportFilters(1) = "Y" Then
                    strsql = strsql & " and t.mastercode2 in (" & MasterData.MasterName2Code((ReportFilters(2)), 11, 0) & ")"
                End If

                rs = New Recordset

                rs = DBMaster.RunSqlQueryReturn(strsql, 1)
                ' Every row repeats the same scalar values, so after the loop the variables hold
                ' them no matter how many rows came back. With no rows, or with a NULL result from
                ' a SUM or subquery over no matches, the variables keep the 0 set at the top of
                ' the party.
                Do Until rs.EOF
                    If IsDBNull(rs.Fields("salevch").Value) = False Then npt = rs.Fields("salevch").Value
                    If IsDBNull(rs.Fields("srtnvch").Value) = False Then nsrt = rs.Fields("srtnvch").Value
                    ' Quantities are stored as magnitudes: a sum of -10 becomes 10, and the -7 net
                    ' from the example above becomes 7.
                    If IsDBNull(rs.Fields("saleqty").Value) = False Then
                        If rs.Fields("saleqty").Value < 0 Then
                            nsaleqty = rs.Fields("saleqty").Value * -1
                        Else
                            nsaleqty = rs.Fields("saleqty").Value
                        End If
                    End If
                    If IsDBNull(rs.Fields("srtnqty").Value) = False Then
                        If rs.Fields("srtnqty").Value < 0 Then
                            nsrtnqty = rs.Fields("srtnqty").Value * -1
                        Else
                            nsrtnqty = rs.Fields("srtnqty").Value
                        End If
                    End If
                    If IsDBNull(rs.Fields("nettsaleqty").Value) = False Then
                        If rs.Fields("nettsaleqty").Value < 0 Then
                            nnettsaleqty = rs.Fields("nettsaleqty").Value * -1
                        Else
                            nnettsaleqty = rs.Fields("nettsaleqty").Value
                        End If
                    End If
                    ' Amounts and GST keep their sign from the sums; only the quantities above are
                    ' turned positive.
                    If IsDBNull(rs.Fields("saleamt").Value) = False Then nsaleamt = rs.Fields("saleamt").Value
                    If IsDBNull(rs.Fields("srtnamt").Value) = False Then nsrtnamt = rs.Fields("srtnamt").Value
                    If IsDBNull(rs.Fields("nettsaleamt").Value) = False Then nnettsaleamt = rs.Fields("nettsaleamt").Value
                    If IsDBNull(rs.Fields("salegstamt").Value) = False Then nsalegstamt = rs.Fields("salegstamt").Value
                    If IsDBNull(rs.Fields("srtngstamt").Value) = False Then nsrtngstamt = rs.Fields("srtngstamt").Value
                    rs.MoveNext()
                Loop

                ' The row buffer has 14 cells (indices 0 to 13), one more than the 13 columns the
                ' widest option set produces. Every cell is blanked per party, so cells beyond the
                ' active columns stay empty and no value from the previous party carries into this
                ' row.
                ReportFooter(0) = ""
                ReportFooter(1) = ""
                ReportFooter(2) = ""
                ReportFooter(3) = ""
                ReportFooter(4) = ""
                ReportFooter(5) = ""
                ReportFooter(6) = ""
                ReportFooter(7) = ""
                ReportFooter(8) = ""
                ReportFooter(9) = ""
                ReportFooter(10) = ""
                ReportFooter(11) = ""
                ReportFooter(12) = ""
                ReportFooter(13) = ""
                ' When ReportFilters(9) is "Y", every listed party gets a row, even with all
                ' values zero; otherwise the Else branch adds a row only when the quantity for the
                ' chosen mode is non-zero.
                If ReportFilters(9) = "Y" Then
                    ' The first cell is the party name, or the name and address joined by ";" when
                    ' the address option is on.
                    If ReportFilters(7) = "Y" Then
                        ReportFooter(focusindex) = rsMasteName.Fields("pname").Value & ";" & rsMasteName.Fields("adress").Value
                        focusindex = focusindex + 1
                    Else
                        ReportFooter(focusindex) = rsMasteName.Fields("pname").Value
                        focusindex = focusindex + 1
                    End If
                    ' Convert.ToString turns a DBNull GSTIN into an empty cell instead of failing.
                    If ReportFilters(8) = "Y" Then
                        ReportFooter(focusindex) = Convert.ToString(rsMasteName.Fields("gstin").Value)
                        focusindex = focusindex + 1
                    End If
                    ' Each value cell follows the same steps: write the formatted value at
                    ' focusindex, set a blank total slot to 0, then add the value to the string
                    ' total and format the sum again. With VB's implicit conversion, a total of
                    ' "10.00" plus 2.5 gives 12.5, which is then stored through FormatDecimal.
                    If ReportFilters(5) = "Nett Sale" Then
                        ReportFooter(focusindex) = FormatDecimal(nnettsaleqty, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleqty), 2)
                        focusindex = focusindex + 1
                    ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                        ReportFooter(focusindex) = FormatDecimal(nsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleqty), 2)
                        focusindex = focusindex + 1
                        ReportFooter(focusindex) = FormatDecimal(nsrtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnqty), 2)
                        focusindex = focusindex + 1
                        ReportFooter(focusindex) = FormatDecimal(nnettsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleqty), 2)
                        focusindex = focusindex + 1
                    ElseIf ReportFilters(5) = "Sales Only" Then
                        ReportFooter(focusindex) = FormatDecimal(nsaleqty, 2)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleqty), 2)
                        focusindex = focusindex + 1
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        ReportFooter(focusindex) = FormatDecimal(nsrtnqty, 2)
                        If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                        Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnqty), 2)
                        focusindex = focusindex + 1
                    End If
                    ' Amount cells come in the same order as the amount columns, ending with Avg
                    ' Price. During the loop, the Avg Price total is a plain sum of per-party
                    ' averages; the block after the loop replaces it.
                    If ReportFilters(14) = "Y" Then
                        If ReportFilters(5) = "Nett Sale" Then
                            ReportFooter(focusindex) = FormatDecimal(nnettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt), 2)
                            focusindex = focusindex + 1
                            ' The average price is the amount divided by the matching quantity,
                            ' e.g. 500 / 20 = 25. A zero quantity gives 0.00 instead of a division
                            ' by zero, and 0 is still added to the total so that the slot is no
                            ' longer blank.
                            If nnettsaleqty <> 0 Then
                                ReportFooter(focusindex) = FormatDecimal(nnettsaleamt / nnettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt / nnettsaleqty), 2)
                                focusindex = focusindex + 1
                            Else
                                ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                focusindex = focusindex + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ReportFooter(focusindex) = FormatDecimal(nsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nsrtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nnettsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt), 2)
                            focusindex = focusindex + 1
                            If nnettsaleqty <> 0 Then
                                ReportFooter(focusindex) = FormatDecimal(nnettsaleamt / nnettsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt / nnettsaleqty), 2)
                                focusindex = focusindex + 1
                            Else
                                ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                focusindex = focusindex + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsaleamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt), 2)
                            focusindex = focusindex + 1
                            If nsaleqty <> 0 Then
                                ReportFooter(focusindex) = FormatDecimal(nsaleamt / nsaleqty, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt / nsaleqty), 2)
                                focusindex = focusindex + 1
                            Else
                                ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                focusindex = focusindex + 1
                            End If
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsrtnamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt), 2)
                            focusindex = focusindex + 1
                            If nsrtnqty <> 0 Then
                                ReportFooter(focusindex) = FormatDecimal(nsrtnamt / nsrtnqty, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt / nsrtnqty), 2)
                                focusindex = focusindex + 1
                            Else
                                ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                focusindex = focusindex + 1
                            End If
                        End If
                    End If
                    ' GST cells: a single-direction mode writes only its own GST sum; the other
                    ' modes write the sale GST and then the return GST, matching the two-column
                    ' header.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsalegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsalegstamt), 2)
                            focusindex = focusindex + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsrtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtngstamt), 2)
                            focusindex = focusindex + 1
                        Else
                            ReportFooter(focusindex) = FormatDecimal(nsalegstamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsalegstamt), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nsrtngstamt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtngstamt), 2)
                            focusindex = focusindex + 1
                        End If
                    End If
                    ' Voucher counts are the last group. After the single count for a
                    ' one-direction mode, focusindex is left where it is because no later cell is
                    ' written.
                    If ReportFilters(11) = "Y" Then
                        If ReportFilters(5) = "Sales Only" Then
                            ReportFooter(focusindex) = FormatDecimal(npt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(npt), 2)
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsrt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrt), 2)
                        Else
                            ReportFooter(focusindex) = FormatDecimal(npt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(npt), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nsrt, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrt), 2)
                        End If
                    End If

                    ' The 14 strings become one row: the first is the item text and the rest its
                    ' subitems, so blank trailing strings beyond the columns are not shown.
                    MastItem = New ListViewItem(ReportFooter)
                    ' The Tag is a ";"-separated string starting with "SalesOnePartyGroupofItems",
                    ' then the group, the party name and the filters in a fixed order, with a
                    ' literal "N" before filters 12 and 13. Its fields are positional, so
                    ' inserting or reordering one shifts every later position. The same string is
                    ' built in the Else branch below.
                    MastItem.Tag = "SalesOnePartyGroupofItems;" & ReportFilters(0) & ";" & rsMasteName.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(14) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                    MastList.Items.Add(MastItem)

                Else

                    ' The blank-row test looks only at quantities. "Sales Only" checks the sale
                    ' quantity, "Sales Return Only" checks the return quantity, and the other
                    ' modes accept either. For example, in "Nett Sale" mode a party with sale
                    ' quantity 0 and return quantity 3 is listed, while a party with an amount but
                    ' both quantities 0 is not.
                    If ReportFilters(5) = "Sales Only" Then
                        ' blankrow is a String, so the Boolean is stored as "True" or "False", and
                        ' the comparison with True below converts it back.
                        blankrow = nsaleqty <> 0
                    ElseIf ReportFilters(5) = "Sales Return Only" Then
                        blankrow = nsrtnqty <> 0
                    Else
                        blankrow = (nsaleqty <> 0) Or (nsrtnqty <> 0)
                    End If
                    ' From here on, the cells are filled exactly as in the show-all branch above;
                    ' both copies must stay in step with each other and with the column list.
                    If blankrow = True Then
                        If ReportFilters(7) = "Y" Then
                            ReportFooter(focusindex) = rsMasteName.Fields("pname").Value & ";" & rsMasteName.Fields("adress").Value
                            focusindex = focusindex + 1
                        Else
                            ReportFooter(focusindex) = rsMasteName.Fields("pname").Value
                            focusindex = focusindex + 1
                        End If
                        If ReportFilters(8) = "Y" Then
                            ReportFooter(focusindex) = Convert.ToString(rsMasteName.Fields("gstin").Value)
                            focusindex = focusindex + 1
                        End If
                        ' Quantity cells for the chosen mode add to the same total slots as in the
                        ' other branch, so the column totals cover only the parties actually
                        ' listed.
                        If ReportFilters(5) = "Nett Sale" Then
                            ReportFooter(focusindex) = FormatDecimal(nnettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleqty), 2)
                            focusindex = focusindex + 1
                        ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                            ReportFooter(focusindex) = FormatDecimal(nsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleqty), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nsrtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnqty), 2)
                            focusindex = focusindex + 1
                            ReportFooter(focusindex) = FormatDecimal(nnettsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleqty), 2)
                            focusindex = focusindex + 1
                        ElseIf ReportFilters(5) = "Sales Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsaleqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleqty), 2)
                            focusindex = focusindex + 1
                        ElseIf ReportFilters(5) = "Sales Return Only" Then
                            ReportFooter(focusindex) = FormatDecimal(nsrtnqty, 2)
                            If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                            Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnqty), 2)
                            focusindex = focusindex + 1
                        End If
                        ' The amount and average-price cells use the same zero-quantity guard as
                        ' above, each average keyed to the quantity of its own mode.
                        If ReportFilters(14) = "Y" Then
                            If ReportFilters(5) = "Nett Sale" Then
                                ReportFooter(focusindex) = FormatDecimal(nnettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt), 2)
                                focusindex = focusindex + 1
                                If nnettsaleqty <> 0 Then
                                    ReportFooter(focusindex) = FormatDecimal(nnettsaleamt / nnettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt / nnettsaleqty), 2)
                                    focusindex = focusindex + 1
                                Else
                                    ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                    focusindex = focusindex + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales And Sales Return" Then
                                ReportFooter(focusindex) = FormatDecimal(nsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt), 2)
                                focusindex = focusindex + 1
                                ReportFooter(focusindex) = FormatDecimal(nsrtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt), 2)
                                focusindex = focusindex + 1
                                ReportFooter(focusindex) = FormatDecimal(nnettsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt), 2)
                                focusindex = focusindex + 1
                                If nnettsaleqty <> 0 Then
                                    ReportFooter(focusindex) = FormatDecimal(nnettsaleamt / nnettsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nnettsaleamt / nnettsaleqty), 2)
                                    focusindex = focusindex + 1
                                Else
                                    ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                    focusindex = focusindex + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Only" Then
                                ReportFooter(focusindex) = FormatDecimal(nsaleamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt), 2)
                                focusindex = focusindex + 1
                                If nsaleqty <> 0 Then
                                    ReportFooter(focusindex) = FormatDecimal(nsaleamt / nsaleqty, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsaleamt / nsaleqty), 2)
                                    focusindex = focusindex + 1
                                Else
                                    ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                    focusindex = focusindex + 1
                                End If
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                ReportFooter(focusindex) = FormatDecimal(nsrtnamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt), 2)
                                focusindex = focusindex + 1
                                If nsrtnqty <> 0 Then
                                    ReportFooter(focusindex) = FormatDecimal(nsrtnamt / nsrtnqty, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtnamt / nsrtnqty), 2)
                                    focusindex = focusindex + 1
                                Else
                                    ReportFooter(focusindex) = FormatDecimal(0.0, 2)
                                    If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                    Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(0.0), 2)
                                    focusindex = focusindex + 1
                                End If
                            End If
                        End If
                        ' GST cells use the same mode split as the GST headers.
                        If ReportFilters(10) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                ReportFooter(focusindex) = FormatDecimal(nsalegstamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsalegstamt), 2)
                                focusindex = focusindex + 1
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                ReportFooter(focusindex) = FormatDecimal(nsrtngstamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtngstamt), 2)
                                focusindex = focusindex + 1
                            Else
                                ReportFooter(focusindex) = FormatDecimal(nsalegstamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsalegstamt), 2)
                                focusindex = focusindex + 1
                                ReportFooter(focusindex) = FormatDecimal(nsrtngstamt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrtngstamt), 2)
                                focusindex = focusindex + 1
                            End If
                        End If
                        ' The voucher counts again close the row, as in the show-all branch.
                        If ReportFilters(11) = "Y" Then
                            If ReportFilters(5) = "Sales Only" Then
                                ReportFooter(focusindex) = FormatDecimal(npt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(npt), 2)
                            ElseIf ReportFilters(5) = "Sales Return Only" Then
                                ReportFooter(focusindex) = FormatDecimal(nsrt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrt), 2)
                            Else
                                ReportFooter(focusindex) = FormatDecimal(npt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(npt), 2)
                                focusindex = focusindex + 1
                                ReportFooter(focusindex) = FormatDecimal(nsrt, 2)
                                If Len(Trim(Throw_Total_Footer(focusindex))) = 0 Then Throw_Total_Footer(focusindex) = 0
                                Throw_Total_Footer(focusindex) = FormatDecimal(Throw_Total_Footer(focusindex) + CDbl(nsrt), 2)
                            End If
                        End If

                        ' The row and its Tag are added only for parties that passed the quantity
                        ' test.
                        MastItem = New ListViewItem(ReportFooter)
                        MastItem.Tag = "SalesOnePartyGroupofItems;" & ReportFilters(0) & ";" & rsMasteName.Fields("pname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(9) & ";" & ReportFilters(14) & ";" & ReportFilters(10) & ";" & ReportFilters(11) & ";" & "N" & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";"
                        MastList.Items.Add(MastItem)

                    End If
                End If
                ' The next party is taken only after the current row, if any, has been added. An
                ' abort leaves the rows and partial totals gathered so far, and the average
                ' recompute below still runs on them.
                rsMasteName.MoveNext()
            Loop

            ' After all rows, the Avg Price total is rebuilt as total amount divided by total
            ' quantity, because the loop only added up per-party averages.
            If ReportFilters(14) = "Y" Then
                ' Column 0 is always the party, so the first quantity column is 1, or 2 when GSTIN
                ' is shown.
                Dim qtycol As Integer = 1, avgcol As Integer = 0
                If ReportFilters(8) = "Y" Then qtycol = 2
                ' For "Sales And Sales Return", qtycol moves 2 columns to the net quantity, and
                ' Avg Price sits 4 columns past it, after sales, return and net amount. Without
                ' GSTIN: net quantity in 3, net amount in 6, average in 7. For the single-quantity
                ' modes, the order is quantity, amount, average; for example, qtycol 1 gives
                ' avgcol 3. An unmatched mode leaves avgcol at 0 and skips the step.
                If ReportFilters(5) = "Sales And Sales Return" Then
                    qtycol = qtycol + 2 : avgcol = qtycol + 4
                ElseIf ReportFilters(5) = "Nett Sale" Or ReportFilters(5) = "Sales Only" Or ReportFilters(5) = "Sales Return Only" Then
                    avgcol = qtycol + 2
                End If
                ' A blank Avg Price total means no row was written, so there is nothing to
                ' recompute. The amount used is always the column just before the average.
                If avgcol > 0 AndAlso Len(Trim(Throw_Total_Footer(avgcol))) > 0 Then
                    ' A zero total quantity gives 0.00 instead of a division by zero.
                    If CDbl(Throw_Total_Footer(qtycol)) = 0 Then
                        Throw_Total_Footer(avgcol) = FormatDecimal(0, 2)
                    Else
                        ' Example for "Sales Only" without GSTIN: total amount 500 in column 2 and
                        ' total quantity 20 in column 1 give an average of 25.00 in column 3,
                        ' whatever the per-party averages added up to.
                        Throw_Total_Footer(avgcol) = FormatDecimal(CDbl(Throw_Total_Footer(avgcol - 1)) / CDbl(Throw_Total_Footer(qtycol)), 2)
                    End If
                End If
            End If
        End If
        ' Both paths end here: the abort and entry flags are set True, the progress bar is hidden,
        ' and pending window messages are processed so the finished list is drawn.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
