' Builds a party-wise sales analysis in a ListView from one grouped SQL query over sale and
' sale-return voucher lines. ReportFilters drives everything: which columns appear, the header
' labels, the item, MC, party-group and date or voucher-number clauses of the query, and which
' figures each row shows. Each result row covers one party and unit. Rows with zero figures for
' the chosen mode are skipped; the rest are written column by column, and their numeric columns
' are added into Throw_Total_Footer at the same index. A call with RefreshReport checked and
' ReportReload already True only ends the report instead of reloading it.
Partial Public Class SalePurchaseModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the account name; 1 to 3 are the item scope and its
    ''' group or name; 4 to 6 are the MC scope; 7 chooses date or voucher mode; 8 and 9 are the
    ''' voucher range; 10 and 11 are the date range; 12 is the master1 column used as party name; 13
    ''' turns on the unit column; 15 the quantity columns; 16 the voucher count columns; 17 is the
    ''' report mode; 18 is the party group code; and 19 is only passed on in the row tag.
    ''' </summary>
    Sub loadSale_Analysis_Party_Date_VchNo_Wise11(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ReportRowCounter As Long

        Dim CntCol As Double
        Dim cols As String
        Dim tmpstr() As String
        Dim lvi As ListViewItem

        Dim party As String
        Dim unit As String

        Dim v03_qty1 As Double
        Dim v03_qty2 As Double
        Dim v03_qty3 As Double

        Dim v04_qty3 As Double

        Dim v03_amt As Double
        Dim v04_amt As Double

        Dim v03_vch As Double
        Dim v04_vch As Double
        Dim nett_vch As Double

        ' The report acts as a toggle: when RefreshReport is checked and an earlier load has set
        ' ReportReload, this branch only flags the run as finished and hides the progress bar,
        ' leaving the current rows in place.
        If RefreshReport.Checked = True And ReportReload = True Then


            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control returns.
            Application.DoEvents()


        Else

            ' Set first, so the next call with RefreshReport checked takes the finishing branch
            ' above instead of reloading.
            ReportReload = True
            LableHading.Text = "Party Group Wise Sales (Date Range)"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before any row is added, because the totals below are added onto whatever
            ' Throw_Total_Footer already holds.
            ClearReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            CntCol = 0
            cols = ""
            ' The column order built here must match the order in which the loop fills tmpstr,
            ' since Throw_Total_Footer is indexed by that same position: Account Name is always
            ' column 0, and Unit follows only when filter 13 is Y.
            Call MastList.Columns.Add("Account Name", 140, HorizontalAlignment.Left)


            If ReportFilters(13) = "Y" Then
                Call MastList.Columns.Add("Unit", 140, HorizontalAlignment.Left)
            End If


            ' Each mode always adds amount columns, adds quantity columns only when filter 15 is
            ' Y, and adds voucher count columns only when filter 16 is Y. A mode matching none of
            ' the four leaves only the name and unit columns.
            If ReportFilters(17) = "Sales Only" Then
                If ReportFilters(15) = "Y" Then
                    Call MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                End If
                Call MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                If ReportFilters(16) = "Y" Then
                    Call MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If

            ElseIf ReportFilters(17) = "Sales Return Only" Then
                If ReportFilters(15) = "Y" Then
                    Call MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                End If
                Call MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                If ReportFilters(16) = "Y" Then
                    Call MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If

            ElseIf ReportFilters(17) = "Net Sale" Then
                If ReportFilters(15) = "Y" Then
                    Call MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                End If
                Call MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)
                If ReportFilters(16) = "Y" Then
                    Call MastList.Columns.Add("No. of vch", 100, HorizontalAlignment.Right)
                End If

            ElseIf ReportFilters(17) = "Sales And Sales Return" Then
                If ReportFilters(15) = "Y" Then
                    Call MastList.Columns.Add("Sale Qty", 100, HorizontalAlignment.Right)
                    Call MastList.Columns.Add("Sale Return Qty", 100, HorizontalAlignment.Right)
                    Call MastList.Columns.Add("Nett Sale Qty", 100, HorizontalAlignment.Right)
                End If

                Call MastList.Columns.Add("Sale Amt", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Sale Return Amt", 100, HorizontalAlignment.Right)
                Call MastList.Columns.Add("Nett Sale Amt", 100, HorizontalAlignment.Right)

                If ReportFilters(16) = "Y" Then
                    Call MastList.Columns.Add("No. of vch(sale)", 100, HorizontalAlignment.Right)
                    Call MastList.Columns.Add("No. of vch(sale Return)", 100, HorizontalAlignment.Right)
                End If
            End If

            Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

            ' For the item label, index 3 holds the item name for ONE and the category name for
            ' CATEGORY, while index 2 holds the item group.
            If ReportFilters(1) = "ONE" Then
                Lbl_Header4.Text = "Item Name : " & ReportFilters(3)
            ElseIf ReportFilters(1) = "GROUP" Then
                Lbl_Header4.Text = "Item Group : " & ReportFilters(2)
            ElseIf ReportFilters(1) = "ALL" Then
                Lbl_Header4.Text = "Item : All Items "
            ElseIf ReportFilters(1) = "SELECTED" Then
                Lbl_Header4.Text = "Item : Selected "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                Lbl_Header4.Text = "Item Category : " & ReportFilters(3)
            End If


            If ReportFilters(4) = "ONE" Then
                Lbl_Header3.Text = "MC Name : " & ReportFilters(6)
            ElseIf ReportFilters(4) = "GROUP" Then
                Lbl_Header3.Text = "MC Group : " & ReportFilters(5)
            ElseIf ReportFilters(4) = "ALL" Then
                Lbl_Header3.Text = "MC : All MCs "
            ElseIf ReportFilters(4) = "SELECTED" Then
                Lbl_Header3.Text = "MC : Selected "
            End If

            ' Dates are shown in the company's alternate calendar when its date type is set to it,
            ' and as dd-MM-yyyy otherwise.
            If ReportFilters(7) = "Date-Wise" Then
                If AppGlobals.Comp_CompanyDateType = AltCalendarType Then
                    Lbl_Header5.Text = "Date From : " & ToAltCalendarDate(CDate(ReportFilters(10))) & " To : " & ToAltCalendarDate(CDate(ReportFilters(11)))
                Else
                    Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters(10)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(11)), "dd-MM-yyyy")
                End If
            Else
                Lbl_Header5.Text = "Vch No. From : " & Format(ReportFilters(8), "") & " To : " & Format(ReportFilters(9), "")
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' The stored layout under this key is applied once the columns exist. The three list
            ' settings are then set again, so detail view, grid lines and full-row selection hold
            ' after that call.
            Call ApplyListLayout("SalesPartyWiseStandardDateVoucherWise11", MastList)


            ' The array has 21 slots (0 to 20); the widest row uses 10, and each row clears slots
            ' 0 to 15 before filling them.
            ReDim tmpstr(20)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            party = ""
            unit = ""

            v03_qty3 = 0
            v03_qty1 = 0
            v03_qty2 = 0

            v04_qty3 = 0

            v03_amt = 0
            v04_amt = 0

            nett_vch = 0
            v03_vch = 0
            v04_vch = 0

            Dim rsc As ADODB.Recordset
            Dim sql1 As String

            Dim ItemStr As String
            ' ItemStr repeats the item clause for use inside the correlated subqueries, so each
            ' sum counts only lines for the same items as the outer query.
            If ReportFilters(1) = "ONE" Then
                ItemStr = "   mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "') ) "
            ElseIf ReportFilters(1) = "GROUP" Then
                ' The group tree list is followed by -1: a returned "5,7," gives parentgrp in
                ' (5,7,-1), and an empty return gives in (-1).
                Dim tempstr As String = TreePlanGp(ReportFilters(2))
                ItemStr = "  mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & tempstr & "-1))  "
            ElseIf ReportFilters(1) = "SELECTED" Then
                ItemStr = "  mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                ItemStr = "  mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(CStr(ReportFilters(3)), 121, 0) & ")"
            ElseIf ReportFilters(1) = "ALL" Then
                ItemStr = "  mastercode1 in (select code from master1 where mastertype=6 )  "
            End If


            ' The query returns one row per party (v80) and unit (v4). Each figure is a subquery
            ' correlated on those two values, with amounts from v151 and quantities from v145.
            ' Sales use vchtype 9 and sale returns use vchtype 3, and each subquery repeats the
            ' same date or voucher range.
            sql1 = "     select v80, (select name from master1 as m where m.code=tran2.v4) as unit,"

            sql1 = sql1 & " (select sum(v151) from tran2 as t where t.v80=tran2.v80 and t.v4=tran2.v4 and vchtype=9"
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                ' Voucher mode compares trimmed voucher numbers as text, so '10' falls before '9'.
                ' Quotes in the bounds are doubled to keep each literal intact.
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " and  " & ItemStr & " ) as saleamt,  "

            sql1 = sql1 & " (select sum(v145) from tran2 as t where t.v80=tran2.v80 and t.v4=tran2.v4 and vchtype=9 "
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " and  " & ItemStr & " ) AS saleqty ,"

            sql1 = sql1 & " (select sum(v151) from tran2 as t where t.v80=tran2.v80 and t.v4=tran2.v4 and vchtype=3"
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " and  " & ItemStr & " ) as salereturnamt,  "

            sql1 = sql1 & " (select sum(v145) from tran2 as t where t.v80=tran2.v80 and t.v4=tran2.v4 and vchtype=3"
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " and  " & ItemStr & "  ) AS salereturnqty ,"

            ' Voucher counts come from tran1 by party only, without the item, MC or unit clauses,
            ' so a party with two unit rows shows the same count on each.
            sql1 = sql1 & "  (select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=9 "
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " ) as salevch ,"

            sql1 = sql1 & "  (select count(vchcode) from tran1 as t where t.v1=tran2.v80 and vchtype=3 "
            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If
            sql1 = sql1 & " ) as srtnvch ,"

            ' Filter 12 is inserted as a column name of master1, choosing which master field
            ' appears as the party name.
            sql1 = sql1 & "  (select " & ReportFilters(12) & " from master1 as m where m.code=tran2.v80) as partyname"

            ' The outer filter picks the (party, unit) pairs. trantype=1 is applied here but not
            ' inside the subqueries.
            sql1 = sql1 & "  FROM tran2  where  vchtype in (9,3) and trantype=1 "

            If ReportFilters(7) = "Date-Wise" Then
                sql1 = sql1 & " and dated >= " & funcDateValue(CDate(ReportFilters(10)), 0, False) & "  and dated <= " & funcDateValue(CDate(ReportFilters(11)), 0, False) & " "
            Else
                sql1 = sql1 & " and ltrim(vchno) >='" & Replace(CStr(ReportFilters(8)), "'", "''") & "'  and  ltrim(vchno) <='" & Replace(CStr(ReportFilters(9)), "'", "''") & "' "
            End If

            ' Only vouchers whose tran1 party is a mastertype 2 record under parent group filter
            ' 18 are included. The code is inserted unquoted, so it must be numeric text.
            sql1 = sql1 & "    and vchcode in (select vchcode from tran1 where v1 in  (select code from master1 where mastertype=2 and  parentgrp = " & ReportFilters(18) & ")) "

            If ReportFilters(1) = "ONE" Then
                sql1 = sql1 & "  and mastercode1 in (select code from master1 where  mastertype=6  and (name='" & Replace(CStr(ReportFilters(3)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(3)), "'", "''") & "') ) "
            ElseIf ReportFilters(1) = "GROUP" Then
                Dim tempstr As String = TreePlanGp(ReportFilters(2))
                sql1 = sql1 & " and mastercode1 in (select code from master1 where mastertype=6 and parentgrp in (" & tempstr & "-1))  "
            ElseIf ReportFilters(1) = "SELECTED" Then
                sql1 = sql1 & " and mastercode1 in (" & AppGlobals.TempSelectedItem & ")  "
            ElseIf ReportFilters(1) = "CATEGORY" Then
                sql1 = sql1 & " and mastercode1 in (select mastercode from mastercategory where catecode = " & MasterData.MasterName2Code(CStr(ReportFilters(3)), 121, 0) & ")"
            ElseIf ReportFilters(1) = "ALL" Then
                sql1 = sql1 & " and mastercode1 in (select code from master1 where mastertype=6 )  "
            End If

            ' MC ALL adds no clause, unlike item ALL, which still limits lines to mastertype 6
            ' records. SELECTED uses the global code list as given.
            If ReportFilters(4) = "ONE" Then
                sql1 = sql1 & " and  mastercode2 in (select code from master1 where  mastertype=11  and (name='" & Replace(CStr(ReportFilters(6)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters(6)), "'", "''") & "') ) "
            ElseIf ReportFilters(4) = "GROUP" Then
                Dim tempstr As String = TreePlanMC(ReportFilters(5))
                sql1 = sql1 & " and mastercode2 in (select code from master1 where mastertype=11 and parentgrp in (" & tempstr & "-1)) "
            ElseIf ReportFilters(4) = "ALL" Then
                sql1 = sql1 & ""
            ElseIf ReportFilters(4) = "SELECTED" Then
                sql1 = sql1 & " and mastercode2 in (" & AppGlobals.TempSelectedMC & ")"
            End If


            sql1 = sql1 & " group by v80,v4 "
            rsc = New ADODB.Recordset
            rsc = QueryExecutor.RunSqlQueryReturn(sql1, 1)


            ' Starting at 1 means the first row already shows progress: with 4 rows the bar reads
            ' 25, 50, 75 and 100.
            ReportRowCounter = 1

            While Not rsc.EOF

                ' Every completed load leaves reportAbort True, so the caller must reset it before
                ' a new load or this loop stops at the first row. An abort here keeps the rows
                ' built so far.
                If AppGlobals.reportAbort = True Then Exit Sub

                PrgressBar.Value = (ReportRowCounter / rsc.RecordCount) * 100
                ReportRowCounter = ReportRowCounter + 1

                ' tmpstr is shared by all rows, so without this clearing a row with fewer filled
                ' columns would keep the previous row's values.
                tmpstr(0) = ""
                tmpstr(1) = ""
                tmpstr(2) = ""
                tmpstr(3) = ""
                tmpstr(4) = ""
                tmpstr(5) = ""
                tmpstr(6) = ""
                tmpstr(7) = ""
                tmpstr(8) = ""
                tmpstr(9) = ""
                tmpstr(10) = ""
                tmpstr(11) = ""
                tmpstr(12) = ""
                tmpstr(13) = ""
                tmpstr(14) = ""
                tmpstr(15) = ""


                CntCol = 0
                party = ""
                unit = ""

                v03_qty3 = 0
                v03_qty1 = 0
                v03_qty2 = 0

                v04_qty3 = 0

                v03_amt = 0
                v04_amt = 0

                nett_vch = 0
                v03_vch = 0
                v04_vch = 0


                ' A null sum, count or name leaves the zero or empty default set above, so a party
                ' with no returns gets 0 for its return figures.
                If Not IsDBNull(rsc.Fields("partyname").Value) Then
                    party = rsc.Fields("partyname").Value
                End If

                If Not IsDBNull(rsc.Fields("unit").Value) Then
                    unit = rsc.Fields("unit").Value
                End If
                If Not IsDBNull(rsc.Fields("saleqty").Value) Then
                    v03_qty1 = rsc.Fields("saleqty").Value
                End If
                If Not IsDBNull(rsc.Fields("salereturnqty").Value) Then
                    v03_qty2 = rsc.Fields("salereturnqty").Value
                End If

                If Not IsDBNull(rsc.Fields("saleamt").Value) Then
                    v03_amt = rsc.Fields("saleamt").Value
                End If
                If Not IsDBNull(rsc.Fields("salereturnamt").Value) Then
                    v04_amt = rsc.Fields("salereturnamt").Value
                End If
                If Not IsDBNull(rsc.Fields("salevch").Value) Then
                    v03_vch = rsc.Fields("salevch").Value
                End If
                If Not IsDBNull(rsc.Fields("srtnvch").Value) Then
                    v04_vch = rsc.Fields("srtnvch").Value
                End If


                ' v03_qty3 adds sale and return quantity, and v04_qty3 is sale amount minus return
                ' amount. If saleqty is -10 and salereturnqty is 2, v03_qty3 is -8 and shows as 8
                ' once negated; amounts of 500 and 100 give 400. nett_vch is only the sale voucher
                ' count.
                v03_qty3 = v03_qty1 + v03_qty2
                v04_qty3 = v03_amt - v04_amt
                nett_vch = v03_vch

                If ReportFilters(17) = "Sales Only" Then

                    ' A row is skipped through ni1 when either the quantity or the amount for this
                    ' mode is zero, so it adds nothing to the footer totals.
                    If v03_qty1 = 0 Or v03_amt = 0 Then
                        GoTo ni1
                    End If

                    tmpstr(CntCol) = party
                    CntCol = CntCol + 1

                    If ReportFilters(13) = "Y" Then
                        tmpstr(CntCol) = unit
                        CntCol = CntCol + 1
                    End If

                    If ReportFilters(15) = "Y" Then
                        ' Sale quantity is negated both for display and for its total, so the sign
                        ' returned by the sum is flipped on screen.
                        tmpstr(CntCol) = FormatDecimal(v03_qty1 * -1, 2)
                        ' Footer totals are kept as formatted strings per column index. A blank
                        ' slot is set to 0 first so CDbl can read it; then the row value is added
                        ' and the result is reformatted to two decimals.
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + (v03_qty1 * -1), 2)
                        CntCol = CntCol + 1
                    End If

                    tmpstr(CntCol) = FormatDecimal(v03_amt, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v03_amt, 2)
                    CntCol = CntCol + 1

                    If ReportFilters(16) = "Y" Then
                        ' Voucher counts are shown but never added to the footer.
                        tmpstr(CntCol) = v03_vch
                        CntCol = CntCol + 1
                    End If

                    lvi = New ListViewItem(tmpstr)

                    ' The tag packs the marker and the party name, then filters 1 to 7, then 8,
                    ' 10, 9 and 11 (voucher from, date from, voucher to, date to), then 12 and 13,
                    ' a fixed Y where filter 14 would be, and finally 15 and 19. Each part is
                    ' followed by a semicolon.
                    lvi.Tag = "DateVchPartyTrans;" & party & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "Y" & ";" & ReportFilters(15) & ";" & ReportFilters(19) & ";"

                    MastList.Items.Add(lvi)


                ElseIf ReportFilters(17) = "Sales Return Only" Then

                    ' Return mode uses the return quantity without negation and the return amount,
                    ' skipping rows where either is zero.
                    If v03_qty2 = 0 Or v04_amt = 0 Then
                        GoTo ni1
                    End If

                    tmpstr(CntCol) = party
                    CntCol = CntCol + 1

                    If ReportFilters(13) = "Y" Then
                        tmpstr(CntCol) = unit
                        CntCol = CntCol + 1
                    End If

                    If ReportFilters(15) = "Y" Then
                        tmpstr(CntCol) = FormatDecimal(v03_qty2, 2)
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v03_qty2, 2)
                        CntCol = CntCol + 1
                    End If

                    tmpstr(CntCol) = FormatDecimal(v04_amt, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v04_amt, 2)
                    CntCol = CntCol + 1

                    If ReportFilters(16) = "Y" Then
                        tmpstr(CntCol) = v04_vch
                        CntCol = CntCol + 1
                    End If

                    lvi = New ListViewItem(tmpstr)

                    lvi.Tag = "DateVchPartyTrans;" & party & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "Y" & ";" & ReportFilters(15) & ";" & ReportFilters(19) & ";"

                    MastList.Items.Add(lvi)

                ElseIf ReportFilters(17) = "Net Sale" Then

                    ' Net mode skips rows where the combined quantity or the nett amount is zero,
                    ' so a party whose returns cancel its sales in amount is left out.
                    If v03_qty3 = 0 Or v04_qty3 = 0 Then
                        GoTo ni1
                    End If

                    tmpstr(CntCol) = party
                    CntCol = CntCol + 1

                    If ReportFilters(13) = "Y" Then
                        tmpstr(CntCol) = unit
                        CntCol = CntCol + 1
                    End If

                    If ReportFilters(15) = "Y" Then
                        tmpstr(CntCol) = FormatDecimal(v03_qty3 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + (v03_qty3 * -1), 2)
                        CntCol = CntCol + 1
                    End If

                    ' The amount column here is sale minus return amount, totalled like the other
                    ' amount columns.
                    tmpstr(CntCol) = FormatDecimal(v04_qty3, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v04_qty3, 2)
                    CntCol = CntCol + 1

                    If ReportFilters(16) = "Y" Then
                        ' The count shown in Net mode is the sale voucher count only.
                        tmpstr(CntCol) = nett_vch
                        CntCol = CntCol + 1
                    End If

                    lvi = New ListViewItem(tmpstr)

                    lvi.Tag = "DateVchPartyTrans;" & party & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "Y" & ";" & ReportFilters(15) & ";" & ReportFilters(19) & ";"

                    MastList.Items.Add(lvi)

                ElseIf ReportFilters(17) = "Sales And Sales Return" Then

                    ' The combined mode uses the same skip test as Net mode, so a row with
                    ' non-zero sale columns is still dropped when its nett amount is zero.
                    If v03_qty3 = 0 Or v04_qty3 = 0 Then
                        GoTo ni1
                    End If

                    tmpstr(CntCol) = party
                    CntCol = CntCol + 1

                    If ReportFilters(13) = "Y" Then
                        tmpstr(CntCol) = unit
                        CntCol = CntCol + 1
                    End If

                    ' The three quantity columns hold negated sale quantity, return quantity and
                    ' negated combined quantity, each totalled in its own footer slot.
                    If ReportFilters(15) = "Y" Then
                        tmpstr(CntCol) = FormatDecimal(v03_qty1 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + (v03_qty1 * -1), 2)
                        CntCol = CntCol + 1

                        tmpstr(CntCol) = FormatDecimal(v03_qty2, 2)
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v03_qty2, 2)
                        CntCol = CntCol + 1

                        tmpstr(CntCol) = FormatDecimal(v03_qty3 * -1, 2)
                        If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                            Throw_Total_Footer(CntCol) = 0
                        End If
                        Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + (v03_qty3 * -1), 2)
                        CntCol = CntCol + 1
                    End If

                    tmpstr(CntCol) = FormatDecimal(v03_amt, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v03_amt, 2)
                    CntCol = CntCol + 1

                    tmpstr(CntCol) = FormatDecimal(v04_amt, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v04_amt, 2)
                    CntCol = CntCol + 1


                    tmpstr(CntCol) = FormatDecimal(v04_qty3, 2)
                    If Len(Trim(Throw_Total_Footer(CntCol))) = 0 Then
                        Throw_Total_Footer(CntCol) = 0
                    End If
                    Throw_Total_Footer(CntCol) = FormatDecimal(CDbl(Throw_Total_Footer(CntCol)) + v04_qty3, 2)
                    CntCol = CntCol + 1


                    If ReportFilters(16) = "Y" Then
                        ' Separate sale and return voucher counts follow the amounts; neither is
                        ' totalled.
                        tmpstr(CntCol) = v03_vch
                        CntCol = CntCol + 1

                        tmpstr(CntCol) = v04_vch
                        CntCol = CntCol + 1
                    End If

                    lvi = New ListViewItem(tmpstr)

                    lvi.Tag = "DateVchPartyTrans;" & party & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & ReportFilters(10) & ";" & ReportFilters(9) & ";" & ReportFilters(11) & ";" & ReportFilters(12) & ";" & ReportFilters(13) & ";" & "Y" & ";" & ReportFilters(15) & ";" & ReportFilters(19) & ";"

                    MastList.Items.Add(lvi)

                End If
' Every skipped row jumps here, where only the recordset is advanced.
ni1:

                rsc.MoveNext()

            End While


            ' Reached after the last row: the same end-of-report flags as the toggle branch are
            ' set, and the progress bar is hidden.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()


        End If

    End Sub


End Class
