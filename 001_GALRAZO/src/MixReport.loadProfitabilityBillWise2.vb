' Builds a bill-wise profitability listing in a ListView: one row per item, MC and voucher for
' vouchers of type 9 inside a date range, with quantity, sales amount, cost amount and profit. The
' ReportFilters list drives everything: index 0 is the MC mode (ALL, GROUP, ONE, SELECTED), 1 the
' group name, 2 the MC name, 3 the series name, 4 the master1 column shown as the item name, 5 and
' 6 the from and to dates, and 7 a Y/other flag. The SQL text is assembled from these filters, run
' once, and each returned row is formatted into the list while Throw_Total_Footer accumulates
' running column totals. ReportReload, AppGlobals.reportAbort and AppGlobals.tmpentercnt carry
' state between calls and between this loop and the caller.
Imports ADODB
Imports System.Drawing.Printing

Partial Public Class MixReport


    Sub loadProfitabilityBillWise2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                  ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, _
                                  ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                  ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, _
                                  ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, _
                                  ByRef ReportReload As Boolean)
        ' Row counter for the progress bar. It starts at 1 so the first row already shows a
        ' nonzero share of the bar.
        Dim count1 As Long

        Dim I As Integer, j As Integer
        Dim Throw_Values() As String
        Dim Row As ListViewItem
        Dim k As Integer
        Dim CCode As Long
        Dim CName As String
        ' Slots 0 to 40 hold one row's cell texts. Only the first nine are filled, one for each
        ' column added below.
        Throw_Values = New String(40) {}
        CCode = -1

        ' With the refresh box checked, a second call while ReportReload is already True skips the
        ' rebuild entirely. It only raises the abort flags, hides the progress bar and falls
        ' through to the shared tail at the end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so setting it here makes the caller's flag True. Any later
            ' call with the refresh box checked then takes the skip branch above.
            ReportReload = True

            LableHading.Text = "Bill - Wise Profitability"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ad(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The nine columns fix the cell order used in the loop: 0 date, 1 type, 2 voucher
            ' number, 3 item name, 4 quantity, 5 unit, 6 sales, 7 cost, 8 profit. Footer totals
            ' use the same indexes.
            MastList.Columns.Add("Date", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No.", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Qty.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Sales Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Cost Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Profit/Loss", 150, HorizontalAlignment.Right)

            ' Dates are shown through dsql when the company date type is DateTypeLocal. Otherwise
            ' they are shown as day-month-year; the row dates below follow the same rule.
            If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                Lbl_Header2.Text = "Date From : " & dsql(ReportFilters.Item(5)) & " To : " & dsql(ReportFilters.Item(6))
            Else
                Lbl_Header2.Text = "Date From : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(6)), "dd-MM-yyyy")
            End If

            If ReportFilters.Item(0) = "ALL" Then
                Lbl_Header4.Text = "All MCs"
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                Lbl_Header4.Text = "MC Group Name : " & ReportFilters.Item(1)
            Else
                Lbl_Header4.Text = "MC Name : " & ReportFilters.Item(2)
            End If

            Dim StrSql As String
            StrSql = ""
            ' The inner select yields one row per voucher line key. mcname looks up the MC name
            ' (mastertype 11), and Iname reads whichever master1 column ReportFilters(4) names.
            ' ReportFilters(4) is spliced in as raw SQL, so it must be a valid column expression.
            StrSql = "select * from(select mastercode1,dated,vchno,vchcode,vchtype,seriescode,mastercode2,(select name from master1 as m where m.code=tran2.mastercode2 and m.mastertype=11) as mcname,(select " & ReportFilters.Item(4)
            ' unit is the name of the master1 record whose code appears in v4 on trantype 1 rows
            ' for the same item.
            StrSql = StrSql & " from master1 as m where m.code=tran2.mastercode1)as Iname,(select name from master1 as m where m.code in(select v4 from tran2 as t where t.trantype=1 and t.mastercode1=tran2.mastercode1)) as unit,"
            ' Both branches of this flag append the same SELECT text. The flag only takes effect
            ' in the loop, where it picks the qty column over sqty.
            If ReportFilters.Item(7) = "Y" Then
                If ReportFilters.Item(0) = "ONE" Then
                    ' In ONE mode the MC name is turned into a code by MasterName2Code with type
                    ' 11, and that code is embedded in every subquery. qty sums v145 over all
                    ' voucher types for this item, MC and voucher. sqty sums v145 for type 9 only.
                    ' oqty sums v1 from masteropnitem for the item and MC, with no voucher or date
                    ' limit.
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & "  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and ip.vchcode=tran2.vchcode) as sqty, (select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as oqty"
                    ' samt sums v151 over type 9 rows of the same voucher. pamt sums v151 over
                    ' type 2 rows for the item and MC. oamt sums v4 from the opening item table.
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & "  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as oamt"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    ' In GROUP mode the MC must belong to a parent group in the set built by
                    ' funcMasterGroupSet. Its text is followed directly by -1 inside the
                    ' parentheses, so it must be empty or end with a comma for the IN list to
                    ' parse.
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where  ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))   and ip.vchcode=tran2.vchcode) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1)) ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))   and ip.vchcode=tran2.vchcode) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1)) ) as oamt"
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    ' In SELECTED mode AppGlobals.TempSelectedMC is spliced into each IN list. It
                    ' must already hold a non-empty comma-separated list of MC codes when this
                    ' runs.
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ") ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ") ) as oamt"
                Else
                    ' In ALL mode each subquery matches the outer row's own mastercode2, so every
                    ' figure stays tied to the MC of that voucher line.
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2 ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2 ) as oamt"
                End If
                ' Only type 9 vouchers with trantype 1 become report rows. The other voucher types
                ' appear only inside the qty and pamt subqueries.
                StrSql = StrSql & " from tran2 where vchtype in(9) and trantype=1 "
                ' Both bounds are inclusive, and both dates pass through CDateFPS before being
                ' embedded as literals.
                StrSql = StrSql & " and dated>=" & CDateFPS(CDate(ReportFilters.Item(5)), 0, False) & " and dated<=" & CDateFPS(CDate(ReportFilters.Item(6)), 0, False) & " "
            Else
                If ReportFilters.Item(0) = "ONE" Then
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & "  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " and ip.vchcode=tran2.vchcode) as sqty, (select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & "  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=" & MasterData.MasterName2Code(ReportFilters.Item(2), 11, 0) & " ) as oamt"
                ElseIf ReportFilters.Item(0) = "GROUP" Then
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where  ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))   and ip.vchcode=tran2.vchcode) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1)) ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))   and ip.vchcode=tran2.vchcode) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1)) ) as oamt"
                ElseIf ReportFilters.Item(0) = "SELECTED" Then
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ") ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ")   and ip.vchcode=tran2.vchcode) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2 in (" & AppGlobals.TempSelectedMC & ") ) as oamt"
                Else
                    StrSql = StrSql & " (select sum(v145) from tran2 as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as qty,(select sum(v145) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as sqty,(select sum(v1) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2 ) as oqty"
                    StrSql = StrSql & " ,(select sum(v151) from tran2 as ip where ip.vchtype in(9) and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as samt,(select sum(v151) from tran2 as ip where ip.vchtype=2 and ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2  and ip.vchcode=tran2.vchcode ) as pamt,(select sum(v4) from masteropnitem as ip where ip.mastercode1=tran2.mastercode1 and ip.mastercode2=tran2.mastercode2 ) as oamt"
                End If
                StrSql = StrSql & " from tran2 where vchtype in(9) and trantype=1 "
                StrSql = StrSql & " and dated>=" & CDateFPS(CDate(ReportFilters.Item(5)), 0, False) & " and dated<=" & CDateFPS(CDate(ReportFilters.Item(6)), 0, False) & " "
            End If

            'Adding Series
            If ReportFilters.Item(3) = "--All Series--" Then
                StrSql = StrSql & ""
            Else
                ' The series name is resolved to a code with MasterSeriesName2Code and type 9. The
                ' sentinel "--All Series--" adds no series condition at all.
                StrSql = StrSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(3), 9) & "  "
            End If

            If ReportFilters.Item(0) = "ALL" Then
                StrSql = StrSql & ""
            ElseIf ReportFilters.Item(0) = "GROUP" Then
                ' The subquery filters above only shape the summed columns. These conditions
                ' restrict which outer voucher rows appear, using the same MC mode.
                StrSql = StrSql & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & funcMasterGroupSet(ReportFilters.Item(1)) & "-1))"
            ElseIf ReportFilters.Item(0) = "ONE" Then
                ' In ONE mode the outer filter matches the MC by name or alias, doubling single
                ' quotes so a name containing an apostrophe still forms a valid literal.
                StrSql = StrSql & " and mastercode2 in (select code from master1 where " & _
                                  " mastertype=11  and (name='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(2)), "'", "''") & "') )"
            ElseIf ReportFilters.Item(0) = "SELECTED" Then
                StrSql = StrSql & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
            End If
            ' Grouping on item, MC, voucher number, date, voucher code, type and series collapses
            ' duplicate lines of the same bill into one row. The outer ordering sorts by item name
            ' first, so rows of one item stay together and then run by date and voucher number.
            StrSql = StrSql & " group by mastercode1,mastercode2,vchno,dated,vchcode,vchtype,seriescode ) as v order by Iname,dated,vchno,vchcode,vchtype,mastercode1,mastercode2,seriescode"
            Dim RS As ADODB.Recordset
            RS = New Recordset
            RS = QueryExecutor.RunSqlQueryReturn(StrSql, 1)
            ' Reset before the loop, so the first row shows 1/RecordCount of the bar. For example,
            ' with 4 rows the bar reads 25, 50, 75 and 100.
            count1 = 1
            Dim BillQty As Double, Opqty As Double, I_Name As String, Totqty As Double, Retqty As Double, Opamt As Double
            Dim Salamt As Double, Totamt As Double, Retamt As Double, oqty As Double, oamt As Double, Result As Double, qty As Double, amt As Double, Costamt As Double
            oqty = 0
            amt = 0
            BillQty = 0
            Totamt = 0
            Costamt = 0
            ' Nothing in this method sets reportAbort to False. The caller must clear it before
            ' calling, or the loop exits at once and leaves an empty list.
            While Not RS.EOF
                ' Checked once per row, so another handler that raises reportAbort stops the fill
                ' after the current row.
                If AppGlobals.reportAbort Then Exit While
                PrgressBar.Value = (count1 / RS.RecordCount) * 100
                count1 = count1 + 1
                ' The array is reused for every row, so its slots are blanked before the new
                ' values are written.
                Throw_Values(0) = ""
                Throw_Values(1) = ""
                Throw_Values(2) = ""
                Throw_Values(3) = ""
                Throw_Values(4) = ""
                Throw_Values(5) = ""
                Throw_Values(6) = ""
                Throw_Values(7) = ""
                Throw_Values(8) = ""
                Throw_Values(9) = ""
                Throw_Values(10) = ""
                Throw_Values(11) = ""
                Throw_Values(12) = ""
                Throw_Values(13) = ""
                Throw_Values(14) = ""
                Throw_Values(15) = ""
                j = 0
                Result = 0
                ' With the flag set to Y, quantity comes from qty, which counts every voucher type
                ' for this voucher. Otherwise it comes from sqty, which counts type 9 only. A null
                ' sum, meaning no matching rows, counts as 0.
                If ReportFilters.Item(7) = "Y" Then
                    If IsDBNull(RS.Fields("qty").Value) Then
                        qty = 0
                    Else
                        qty = RS.Fields("qty").Value
                    End If
                Else
                    If IsDBNull(RS.Fields("sqty").Value) Then
                        qty = 0
                    Else
                        qty = RS.Fields("sqty").Value
                    End If
                End If

                ' Opening quantity is added to the voucher quantity before costing. A null sum
                ' again counts as 0.
                If IsDBNull(RS.Fields("oqty").Value) Then
                    oqty = 0
                Else
                    oqty = RS.Fields("oqty").Value
                End If
                ' amt is a quantity, not money: opening plus voucher quantity, for example 0 + 5 =
                ' 5.
                amt = oqty + qty
                ' The value ItemCosting returns for this item, MC, end date and voucher is
                ' multiplied by amt. For example, 12.5 × 5 = 62.5, which then goes through ConDow
                ' with 2 before becoming the cost amount.
                Costamt = MasterData.ItemCosting(RS.Fields("mastercode1").Value, RS.Fields("mastercode2").Value, ReportFilters.Item(6), 0, RS.Fields("vchcode").Value, 0)
                Costamt = CDbl(ConDow(Costamt * amt, 2))

                If IsDBNull(RS.Fields("oamt").Value) Then
                    oamt = 0
                Else
                    oamt = RS.Fields("oamt").Value
                End If

                ' Sales may be stored negative, so the absolute value is taken. A samt of -100
                ' gives Totamt 100; a null samt gives 0.
                If IsDBNull(RS.Fields("samt").Value) Then
                    Totamt = 0
                Else
                    If RS.Fields("samt").Value < 0 Then
                        Totamt = RS.Fields("samt").Value * -1
                    Else
                        Totamt = RS.Fields("samt").Value
                    End If
                End If

                If IsDBNull(RS.Fields("pamt").Value) Then
                    Retamt = 0
                Else
                    Retamt = RS.Fields("pamt").Value
                End If
                ' Profit is sales minus cost, so it can be negative. With the numbers above: 100 −
                ' 62.5 = 37.5.
                Result = Totamt - Costamt
                If AppGlobals.Comp_CompanyDateType = DateTypeLocal Then
                    Throw_Values(j) = dsql(RS.Fields("dated").Value)
                Else
                    Throw_Values(j) = Format(RS.Fields("dated").Value, "dd-MM-yyyy")
                End If
                j = j + 1
                ' The numeric voucher type is shown as its short name from Vch2typeShortName's
                ' lookup in MasterData.
                Throw_Values(j) = MasterData.Vchtype2ShortName(RS.Fields("vchtype").Value)
                j = j + 1
                ' The voucher number is trimmed so padded values line up in the column.
                Throw_Values(j) = Trim(RS.Fields("vchno").Value)
                j = j + 1
                I_Name = RS.Fields("Iname").Value
                Throw_Values(j) = I_Name
                j = j + 1
                'Quantity multiplied by -1
                'Total updated as per the changes done above.
                If RS.Fields("sqty").Value < 0 Then
                    ' The displayed quantity is always sqty made positive, whichever source the
                    ' flag chose for costing.
                    Throw_Values(j) = ConDow(RS.Fields("sqty").Value * -1, 2)
                    ' An empty footer slot is seeded with 0 before adding, because CDbl cannot
                    ' convert a blank string. Each total then accumulates across all rows of the
                    ' run.
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("sqty").Value * -1), 2)
                    j = j + 1
                Else
                    Throw_Values(j) = ConDow(RS.Fields("sqty").Value, 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("sqty").Value), 2)
                    j = j + 1
                End If
                ' The unit name comes straight from the query's unit subquery.
                Throw_Values(j) = RS.Fields("unit").Value
                j = j + 1

                ' Sales is shown and totalled as a positive amount, matching Totamt used in the
                ' profit.
                If RS.Fields("samt").Value < 0 Then
                    Throw_Values(j) = ConDow(RS.Fields("samt").Value * -1, 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("samt").Value * -1), 2)
                    j = j + 1
                Else
                    Throw_Values(j) = ConDow(RS.Fields("samt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + CDbl(RS.Fields("samt").Value), 2)
                    j = j + 1
                End If
                ' Cost is totalled as computed. Because it follows amt, it includes opening
                ' quantity.
                Throw_Values(j) = ConDow(Costamt, 2)
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + Costamt, 2)
                j = j + 1
                ' Profit is totalled with its sign, so loss rows reduce the footer figure.
                Throw_Values(j) = ConDow(Result, 2)
                If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                Throw_Total_Footer(j) = ConDow(CDbl(Throw_Total_Footer(j)) + Result, 2)
                j = j + 1
                ' The row takes all 41 slots of the array. Only those under the nine added columns
                ' are visible.
                Row = New ListViewItem(Throw_Values)
                ' The tag packs voucher code, series code and voucher type, each followed by a
                ' semicolon, so later handlers can identify the voucher behind a row.
                Row.Tag = RS.Fields("vchcode").Value & ";" & RS.Fields("seriescode").Value & ";" & RS.Fields("vchtype").Value & ";"
                MastList.Items.Add(Row)
                RS.MoveNext()
            End While
            ' Closed only on the rebuild path; the skip path never opens a recordset.
            RS.Close()
        End If

        ' This tail runs on both paths. Display settings and ArrangereportData are reapplied even
        ' when the rows were not rebuilt.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ArrangereportData("ProfitabilityBillWise", MastList)
        ' Both flags are raised after a full or aborted fill, so a later loop will not run until
        ' the caller clears reportAbort again.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets the form process pending messages so the hidden progress bar and the
        ' filled list repaint before control returns.
        Application.DoEvents()

    End Sub

End Class
