' Builds a quarterly sales report per account group into a ListView. For each group it finds the
' parties under it that have tran2 entries of voucher type 9 or 3. It then queries each party's
' rows, grouped by month, over the twelve months from the books start date, and folds them into
' four quarter columns plus totals. The method works through the ListView, progress bar, header
' and footer labels and Throw_Total_Footer passed to it by reference, and writes running column
' totals into that footer array. ReportFilters carries the choices: index 0 and 1 select the MC
' filter, 3 chooses whether quantities are shown, and 4 and 5 select one group or all.
' AppGlobals.reportAbort is polled inside both record loops so a long load can stop midway, and it
' is left True on every way out.
Partial Public Class SaleAnalysRepModule

    ''' <summary>
    ''' All parameters are ByRef, so the caller's footer array, labels and ReportReload flag are
    ''' changed directly, and the column totals accumulate into whatever Throw_Total_Footer holds
    ''' after SetReportHeaderFooterLabels has run.
    ''' </summary>
    Sub loadSalesPartyGroupWiseStandardQuarterly(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim count As Long


        Dim AryMonths(), AryMonthCount() As Object, MinDate As Date

        Dim item As ListViewItem
        Dim MonthsGross() As String
        Dim adorstwo, adoMasters As ADODB.Recordset
        Dim Sql As String
        Dim groupcode As Long

        Dim GroupName As String
        Dim adorst As ADODB.Recordset

        Dim TmpSql As String

        Dim qty1 As Double
        Dim qty2 As Double
        Dim qty3 As Double
        Dim qty4 As Double
        Dim qty5 As Double
        Dim qty6 As Double
        Dim qty7 As Double
        Dim qty8 As Double
        Dim qty9 As Double
        Dim qty10 As Double

        ' With the refresh box checked and ReportReload already True, the method only raises the
        ' abort flags and returns without touching the list; otherwise it sets ReportReload so
        ' that the next call with the box checked takes this exit.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Party Group Wise Sales (Quarterly)"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        SetReportHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Both arrays get 13 slots (0 to 12), but only slots 0 to 11 are filled below.
        ReDim AryMonths(12)
        ReDim AryMonthCount(12)

        MinDate = AppGlobals.Comp_BooksFrom

        ' Only month numbers are kept, not years. For example, books starting in April give
        ' AryMonthCount = 4, 5, … 12, 1, 2, 3, so Q1 is April to June and Q4 is January to March.
        ' Because the queries cover exactly these twelve months, each month number appears at most
        ' once.
        For mon As Integer = 0 To 11
            AryMonths(mon) = Mid(MonthName(Month(DateAdd(DateInterval.Month, mon, MinDate)), False), 1, 3)
            AryMonthCount(mon) = Month(DateAdd(DateInterval.Month, mon, MinDate))
        Next

        adorst = New ADODB.Recordset

        MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)
        ' ReportFilters(3) picks the layout. "Y" gives name plus a quantity and amount column per
        ' quarter plus two totals (11 columns), and "N" gives name, four quarter amounts and a
        ' total (6 columns). Any other value adds only the name column, and no figures are written
        ' later.
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Q1 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4 Qty.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)
        ElseIf ReportFilters(3) = "N" Then
            MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)
            MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
        End If


        ListviewSnap(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ListviewColumnAlign("SalesPartyGroupWiseStandardQuarterly", MastList)

        ' MonthsGross is the row under construction: slot 0 holds the group name and slots 1 to 10
        ' follow the column order chosen above.
        MonthsGross = New String(100) {}

        item = New ListViewItem
        ' BeginUpdate suspends redrawing; every exit after this point (both abort checks and the
        ' normal end) calls EndUpdate first, so the list is not left frozen.
        MastList.BeginUpdate()


        SetReportHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters(4) = "ALL" Then

            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "ALL Account Groups , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "ALL Account Groups , ALL MCs"
            End If
        Else
            If ReportFilters(0) = "Y" Then
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , MC : " & ReportFilters(1)
            Else
                Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , ALL MCs"
            End If
        End If
        Lbl_Header5.Text = "Quaterly"

        ' Groups are master1 rows with mastertype 1 and a non-zero parentgrp. In single-group mode
        ' the code looked up from the name in ReportFilters(5) is concatenated into the SQL.
        If ReportFilters(4) = "ALL" Then
            Sql = "select code, name from master1 where mastertype=1 and parentgrp<>0 order by name"
        Else
            Sql = "select code, name from master1 where mastertype=1 and parentgrp<>0 and code=" & MasterData.MasterName2Code(ReportFilters(5), 1, 0) & " order by name"
        End If

        adoMasters = New ADODB.Recordset

        adoMasters = QueryExecutor.RunSqlQueryReturn(Sql, 1)

        count = 1


        ' One pass per group. A group contributes a row only when the party query below returns at
        ' least one record.
        While adoMasters.EOF = False
            If AppGlobals.reportAbort = True Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If
            ' count is 1 on the first group and is raised after use, so with 3 groups the bar
            ' shows 33, 67 and then 100.
            PrgressBar.Value = (count / adoMasters.RecordCount) * 100
            count += 1

            ' Parties are mastertype 2 records whose parentgrp is this group and whose code
            ' appears as v150 in tran2 with trantype 1 and voucher type 9 or 3.
            TmpSql = "select code from master1 where mastertype=2 and code in(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (9,3)) and parentgrp in (" & adoMasters.Fields("code").Value & ")"
            adorstwo = New ADODB.Recordset
            adorstwo = QueryExecutor.RunSqlQueryReturn(TmpSql, 1)
            If adorstwo.RecordCount > 0 Then

                While adorstwo.EOF = False

                    Sql = " select "

                    ' The month column is read later by position (Fields(0)), so the alias added
                    ' for other database models does not change how it is read.
                    If DbModelName = "Acc_Model" Then
                        Sql += "   month(dated)"
                    Else
                        Sql += "  month(dated) as m"
                    End If


                    Sql += "  ,(select sum(actualamt) from GSTSummary  as g where g.partycode=tran2.v80 and v80=" & adorstwo.Fields("code").Value & " and g.dated >= ? and g.dated < ?) as amt,"
                    Sql += "  (select sum(v145) from tran2 as t where t.v80=tran2.v80 and v80=" & adorstwo.Fields("code").Value & " and t.dated >= ? and t.dated < ?)as qty, "
                    Sql += "  (select name from master1 as m where m.code=tran2.v80 and  v80=" & adorstwo.Fields("code").Value & ")as party,"
                    Sql += "   v80 as partycode from tran2 where vchtype in (9,3) and trantype=1 and  v80=" & adorstwo.Fields("code").Value & ""

                    ' With the MC filter on, only tran2 rows whose mastercode2 matches the
                    ' looked-up MC code are grouped.
                    If ReportFilters(0) = "Y" Then
                        Sql += "  and mastercode2 in (" & MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ")"
                    End If

                    ' Rows are grouped by month number, of the twelve months from MinDate only
                    ' (as are the sums above), so each month is one month of the books year.
                    Sql += "   and dated >= ? and dated < ? group by month(dated),v80"

                    ' The six parameters are three identical pairs, the start MinDate and the end
                    ' MinDate plus 12 months (excluded), in placeholder order: amount subquery,
                    ' quantity subquery, then the outer filter.
                    adorst = AccountingVoucherUDT.RunParamQuery(Sql, New Object() {MinDate, DateAdd(DateInterval.Month, 12, MinDate), MinDate, DateAdd(DateInterval.Month, 12, MinDate), MinDate, DateAdd(DateInterval.Month, 12, MinDate)})

                    GroupName = ""

                    ' The value is a sentinel meaning "no group started yet"; it fits in a Long.
                    groupcode = 999999999999999999

                    ' A party with no rows jumps straight to the next party.
                    If adorst.RecordCount = 0 Then
                        GoTo EmptyTable
                    End If

                    While adorst.EOF = False
                        ' Abort inside the row loop leaves immediately, without adding the row
                        ' being built.
                        If AppGlobals.reportAbort = True Then
                            MastList.EndUpdate()
                            PrgressBar.Visible = False
                            Exit Sub
                        End If
                        If groupcode = 999999999999999999 Or groupcode <> adoMasters.Fields("code").Value Then


                            If groupcode <> 999999999999999999 Then
                                MastList.Items.Add(item)
                            End If

                            MonthsGross(0) = ""
                            MonthsGross(1) = ""
                            MonthsGross(2) = ""
                            MonthsGross(3) = ""
                            MonthsGross(4) = ""
                            MonthsGross(5) = ""
                            MonthsGross(6) = ""
                            MonthsGross(7) = ""
                            MonthsGross(8) = ""
                            MonthsGross(9) = ""
                            MonthsGross(10) = ""
                            MonthsGross(11) = ""
                            MonthsGross(12) = ""
                            MonthsGross(13) = ""

                            qty1 = 0
                            qty2 = 0
                            qty3 = 0
                            qty4 = 0
                            qty5 = 0
                            qty6 = 0
                            qty7 = 0
                            qty8 = 0
                            qty9 = 0
                            qty10 = 0

                        End If

                        ' Because groupcode never equals the current group code here, slot 0 is
                        ' set to the group name on every row.
                        If groupcode <> adoMasters.Fields("code").Value Then

                            MonthsGross(0) = adoMasters.Fields("name").Value
                        End If

                        ' Twelve consecutive months cover all twelve month numbers, so every row
                        ' falls into exactly one quarter branch. In each branch, qty5 to qty8 take
                        ' quarterly quantity, qty1 to qty4 take quarterly amount, qty9 the total
                        ' quantity and qty10 the total amount.
                        If adorst.Fields(0).Value = AryMonthCount(0) Or adorst.Fields(0).Value = AryMonthCount(1) Or adorst.Fields(0).Value = AryMonthCount(2) Then

                            qty5 += adorst.Fields("qty").Value
                            qty9 += adorst.Fields("qty").Value
                            ' The amount's sign is set by the quantity's sign. With qty 10 and amt
                            ' 500, the amount is added as −500. With qty −2 and amt −100, it is
                            ' added as −100. The absolute values taken below then give 500 and
                            ' 100.
                            If adorst.Fields("qty").Value < 0 Then
                                qty1 += adorst.Fields("amt").Value
                                qty10 += adorst.Fields("amt").Value
                            Else
                                qty1 += adorst.Fields("amt").Value * (-1)
                                qty10 += adorst.Fields("amt").Value * (-1)
                            End If

                        ElseIf adorst.Fields(0).Value = AryMonthCount(3) Or adorst.Fields(0).Value = AryMonthCount(4) Or adorst.Fields(0).Value = AryMonthCount(5) Then

                            qty6 += adorst.Fields("qty").Value
                            qty9 += adorst.Fields("qty").Value
                            If adorst.Fields("qty").Value < 0 Then
                                qty2 += adorst.Fields("amt").Value
                                qty10 += adorst.Fields("amt").Value
                            Else
                                qty2 += adorst.Fields("amt").Value * (-1)
                                qty10 += adorst.Fields("amt").Value * (-1)
                            End If
                        ElseIf adorst.Fields(0).Value = AryMonthCount(6) Or adorst.Fields(0).Value = AryMonthCount(7) Or adorst.Fields(0).Value = AryMonthCount(8) Then


                            qty7 += adorst.Fields("qty").Value
                            qty9 += adorst.Fields("qty").Value
                            If adorst.Fields("qty").Value < 0 Then
                                qty3 += adorst.Fields("amt").Value
                                qty10 += adorst.Fields("amt").Value
                            Else
                                qty3 += adorst.Fields("amt").Value * (-1)
                                qty10 += adorst.Fields("amt").Value * (-1)
                            End If

                        ElseIf adorst.Fields(0).Value = AryMonthCount(9) Or adorst.Fields(0).Value = AryMonthCount(10) Or adorst.Fields(0).Value = AryMonthCount(11) Then

                            qty8 += adorst.Fields("qty").Value
                            qty9 += adorst.Fields("qty").Value

                            If adorst.Fields("qty").Value < 0 Then
                                qty4 += adorst.Fields("amt").Value
                                qty10 += adorst.Fields("amt").Value
                            Else
                                qty4 += adorst.Fields("amt").Value * (-1)
                                qty10 += adorst.Fields("amt").Value * (-1)
                            End If

                        End If


                        ' Every accumulator is turned positive, so the report shows magnitudes
                        ' whatever sign the stored figures carry.
                        If qty1 < 0 Then
                            qty1 *= (-1)
                        End If

                        If qty2 < 0 Then
                            qty2 *= (-1)
                        End If

                        If qty3 < 0 Then
                            qty3 *= (-1)
                        End If

                        If qty4 < 0 Then
                            qty4 *= (-1)
                        End If

                        If qty10 < 0 Then
                            qty10 *= (-1)
                        End If


                        If qty5 < 0 Then
                            qty5 *= (-1)
                        End If

                        If qty6 < 0 Then
                            qty6 *= (-1)
                        End If

                        If qty7 < 0 Then
                            qty7 *= (-1)
                        End If

                        If qty8 < 0 Then
                            qty8 *= (-1)
                        End If

                        If qty9 < 0 Then
                            qty9 *= (-1)
                        End If


                        ' Amount-only layout: quarter amounts go to slots 1 to 4 and the total
                        ' amount to slot 5. A zero leaves the cell blank and does not touch the
                        ' footer.
                        If ReportFilters(3) = "N" Then
                            If qty1 <> 0 Then
                                MonthsGross(1) = GCN(qty1, 2)
                                ' A blank footer slot is seeded with 0 first, since CDbl on an
                                ' empty string throws. The footer keeps its running total as text
                                ' and is re-parsed on each addition.
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = GCN(CDbl(Throw_Total_Footer(1)) + CDbl(qty1), 2)
                            End If

                            If qty2 <> 0 Then
                                MonthsGross(2) = GCN(qty2, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = GCN(CDbl(Throw_Total_Footer(2)) + CDbl(qty2), 2)
                            End If

                            If qty3 <> 0 Then
                                MonthsGross(3) = GCN(qty3, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = GCN(CDbl(Throw_Total_Footer(3)) + CDbl(qty3), 2)
                            End If

                            If qty4 <> 0 Then
                                MonthsGross(4) = GCN(qty4, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = GCN(CDbl(Throw_Total_Footer(4)) + CDbl(qty4), 2)
                            End If

                            If qty10 <> 0 Then
                                MonthsGross(5) = GCN(qty10, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = GCN(CDbl(Throw_Total_Footer(5)) + CDbl(qty10), 2)
                            End If
                        ElseIf ReportFilters(3) = "Y" Then
                            ' Quantity layout interleaves the values: slots 1/2 are Q1
                            ' quantity/amount, 3/4 are Q2, 5/6 are Q3 and 7/8 are Q4, then slot 9
                            ' is total quantity and slot 10 is total amount. Footer slots are
                            ' numbered the same way.
                            If qty5 <> 0 Then
                                MonthsGross(1) = GCN(qty5, 2)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                                    Throw_Total_Footer(1) = 0
                                End If
                                Throw_Total_Footer(1) = GCN(CDbl(Throw_Total_Footer(1)) + CDbl(qty5), 2)
                            End If

                            If qty1 <> 0 Then
                                MonthsGross(2) = GCN(qty1, 2)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                    Throw_Total_Footer(2) = 0
                                End If
                                Throw_Total_Footer(2) = GCN(CDbl(Throw_Total_Footer(2)) + CDbl(qty1), 2)
                            End If

                            If qty6 <> 0 Then
                                MonthsGross(3) = GCN(qty6, 2)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                    Throw_Total_Footer(3) = 0
                                End If
                                Throw_Total_Footer(3) = GCN(CDbl(Throw_Total_Footer(3)) + CDbl(qty6), 2)
                            End If

                            If qty2 <> 0 Then
                                MonthsGross(4) = GCN(qty2, 2)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                                    Throw_Total_Footer(4) = 0
                                End If
                                Throw_Total_Footer(4) = GCN(CDbl(Throw_Total_Footer(4)) + CDbl(qty2), 2)
                            End If

                            If qty7 <> 0 Then
                                MonthsGross(5) = GCN(qty7, 2)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                                    Throw_Total_Footer(5) = 0
                                End If
                                Throw_Total_Footer(5) = GCN(CDbl(Throw_Total_Footer(5)) + CDbl(qty7), 2)
                            End If

                            If qty3 <> 0 Then
                                MonthsGross(6) = GCN(qty3, 2)
                                If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                                    Throw_Total_Footer(6) = 0
                                End If
                                Throw_Total_Footer(6) = GCN(CDbl(Throw_Total_Footer(6)) + CDbl(qty3), 2)
                            End If

                            If qty8 <> 0 Then
                                MonthsGross(7) = GCN(qty8, 2)
                                If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                                    Throw_Total_Footer(7) = 0
                                End If
                                Throw_Total_Footer(7) = GCN(CDbl(Throw_Total_Footer(7)) + CDbl(qty8), 2)
                            End If

                            If qty4 <> 0 Then
                                MonthsGross(8) = GCN(qty4, 2)
                                If Len(Trim(Throw_Total_Footer(8))) = 0 Then
                                    Throw_Total_Footer(8) = 0
                                End If
                                Throw_Total_Footer(8) = GCN(CDbl(Throw_Total_Footer(8)) + CDbl(qty4), 2)
                            End If

                            If qty9 <> 0 Then
                                MonthsGross(9) = GCN(qty9, 2)
                                If Len(Trim(Throw_Total_Footer(9))) = 0 Then
                                    Throw_Total_Footer(9) = 0
                                End If
                                Throw_Total_Footer(9) = GCN(CDbl(Throw_Total_Footer(9)) + CDbl(qty9), 2)
                            End If

                            If qty10 <> 0 Then
                                MonthsGross(10) = GCN(qty10, 2)
                                If Len(Trim(Throw_Total_Footer(10))) = 0 Then
                                    Throw_Total_Footer(10) = 0
                                End If
                                Throw_Total_Footer(10) = GCN(CDbl(Throw_Total_Footer(10)) + CDbl(qty10), 2)
                            End If

                        End If
                        adorst.MoveNext()

                    End While
EmptyTable:

                    ' Move to the next party of the same group. The label above it lets an empty
                    ' party result skip its row loop.
                    adorstwo.MoveNext()

                End While


                ' MonthsGross and the group code are passed before the row item is built, so
                ' anything this call writes into the array's elements appears in the group's row.
                Call FillSalesPartyProductWiseAmount(MastList, MonthsGross, 0, 1, 1, 1, adoMasters.Fields("code").Value)

                ' The ListViewItem is built from the whole 101-slot array, with slot 0 as the row
                ' text and the following slots as subitems.
                item = New ListViewItem(MonthsGross)
                ' The tag packs a report key, ReportFilters 0 to 3, the group name and "Y" into
                ' one semicolon-separated string, each part followed by a semicolon.
                item.Tag = "SalesPartyGroupWiseStandardQuarterly2;" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & adoMasters.Fields("name").Value & ";" & "Y" & ";"

                groupcode = adoMasters.Fields("code").Value

                If groupcode = 999999999999999999 Or groupcode <> adoMasters.Fields("code").Value Then
                    MastList.Items.Add(item)
                End If

                MastList.Items.Add(item)

            End If

            ' Advance to the next group whether or not it produced a row.
            adoMasters.MoveNext()
        End While


        ' Matches the BeginUpdate before the loops, so the list redraws with all group rows at
        ' once.
        MastList.EndUpdate()

        ' Both flags are left True on a normal finish, the same as on the early exit at the top.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True

        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
