' Fills a ListView with a detailed trial balance, with one row per account sorted by name,
' optionally followed by red sub-rows. Filter indexes in ReportFilters pick the account scope (0),
' the name expression (5), movement filtering (6), split Dr/Cr columns (7), the parent group
' column (8), zero-balance handling (12) and sub-rows (13). The method builds the columns to match
' those filters and queries master1 for the accounts. It then calls OpenClose once per account and
' splits its result into four amounts. Each shown amount is also added into Throw_Total_Footer at
' its column index, and CalculateFooterTotals receives those totals at the end.
Imports ADODB

Partial Public Class AccRepModule
    Public Sub LoadDetailed_alpha_trial(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call made while the refresh box is checked and a load is already marked stops that
        ' load. It sets the shared abort flags, hides the progress bar and returns without
        ' rebuilding anything.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' This marks a load as started, so the next call with refresh checked takes the stop path
        ' above.
        ReportReload = True
        LableHading.Text = "Trial Balance - Detailed"

        ' Columns are rebuilt on every load because their number depends on filters 7 and 8.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ShowReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The column order here must match the strarr index order used in the loop. For example,
        ' with split mode and no parent group the indexes are Name 0, OpenDr 1, OpenCr 2, Debit 3,
        ' Credit 4, CloseDr 5 and CloseCr 6.
        MastList.Columns.Add("Account Name", 310, HorizontalAlignment.Left)
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Parent Group", 240, HorizontalAlignment.Left)
        End If

        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Opening Bal(Dr)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Opening Bal(Cr)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Opening Bal", 200, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Debit Bal", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Bal", 200, HorizontalAlignment.Right)

        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Closing Bal(Dr) ", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal(Cr)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Closing Bal", 200, HorizontalAlignment.Right)
        End If
        FitColumnsToSize(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        AdjustReportListView("ClosingTrialAlphabetical", MastList)

        ' The array has 13 slots, enough for the widest layout, but only slots 0 to 9 are blanked
        ' for each row.
        Dim strarr(12) As String
        Dim QryStr As String = ""
        Dim sql As String
        Dim RecPost As Recordset
        Dim RecPost2 As Recordset
        Dim lv1 As ListViewItem
        Dim Totalstr() As String
        Dim cntr As Integer
        Dim cntr1 As Integer
        Dim NxtStr As String
        Dim dated As Object
        Dim drsum1 As Double
        Dim crsum1 As Double
        Dim drsum2 As Double
        Dim crsum2 As Double
        Dim TotDrSum2 As Double
        Dim TotDrTotA As Double

        ' For a group scope, the group list is built once here and used in the WHERE clause below.
        If ReportFilters(0) = "GROUP" Then
            QryStr = getAllParentgroups(ReportFilters(1), False)
        End If

        dated = 0
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Account: All Accounts"
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Account Name : Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(2)
        End If

        ' Filter 5 is inserted as a SQL column expression, and its value becomes pname, the
        ' displayed account name. The row is still sorted by name, not pname.
        sql = " Select * from (Select  top 99999999  m1.code,name," & ReportFilters(5) & " as pname,parentgrp,(select name from master1 where code = m1.parentgrp ) as parentname,m1.v12,(select count(vchcode) from tran2 where trantype = 0 and mastercode1 = m1.code) as vchcount from master1 as m1  "
        sql = sql & " left join master2 on  master2.code = m1.code"
        sql = sql & " where m1.mastertype = 2    "
        ' The left join to master2 keeps only accounts whose v16 is 0. Accounts with v16 = 1 can
        ' appear only as sub-rows under another account.
        sql = sql & " and master2.v16 =0"

        If ReportFilters(0) = "ALL" Then
            sql = sql & ""
        ElseIf ReportFilters(0) = "ONE" Then
            ' Appending an empty string turns a missing value into "". Doubling the single quotes
            ' keeps the name or alias inside one SQL string literal.
            sql = sql & "   and code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The trailing -1 keeps the IN list valid even when QryStr adds no codes.
            sql = sql & "   and parentgrp in (" & QryStr & " -1 )   "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount goes into the IN list as it is, so it must hold at least one
            ' comma-separated code.
            sql = sql & "   and code in (" & ReportState.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sql = sql & "   and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") "
        End If
        sql = sql & " ) as vv "
        ' With filter 12 set to "N", accounts with no master opening (v12) and no vouchers are
        ' dropped in SQL. The loop later also drops accounts whose four amounts are all zero.
        If ReportFilters(12) = "N" Then
            sql = sql & " where v12 <> 0  or vchcount <> 0 "
        End If
        sql = sql & " Order By name "

        RecPost2 = New Recordset

        RecPost = New Recordset

        RecPost = QueryExecutor.RunSqlQueryReturn(sql, 1)

        ProgressCounter = 1
        ' An empty result adds no rows and leaves the footer untouched, and control falls through
        ' to the final flag reset.
        If RecPost.RecordCount > 0 Then
            ReDim Totalstr(10)
            cntr = 0
            cntr1 = 0
            crsum1 = 0
            drsum2 = 0
            crsum2 = 0
            drsum1 = 0
            TotDrSum2 = 0
            TotDrTotA = 0

            MastList.BeginUpdate()
            Do While Not RecPost.EOF
                ' The shared abort flag is checked on every row. EndUpdate is called before
                ' leaving so the list does not stay frozen.
                If ReportState.reportAbort = True Then
                    MastList.EndUpdate()
                    ReportState.tmpentercnt = True
                    PrgressBar.Visible = False
                    Application.DoEvents()
                    Exit Sub
                End If
                ' Progress is the share of rows read so far. For example, row 1 of 4 gives 25, and
                ' because the counter starts at 1 the last row gives 100.
                PrgressBar.Value = (ProgressCounter / RecPost.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ' These slots must be cleared for every row. In split mode only one of each Dr/Cr
                ' pair is written, and the other would otherwise keep the previous account's
                ' amount.
                strarr(0) = ""
                strarr(1) = ""
                strarr(2) = ""
                strarr(3) = ""
                strarr(4) = ""
                strarr(5) = ""
                strarr(6) = ""
                strarr(7) = ""
                strarr(8) = ""
                strarr(9) = ""
                cntr = 0
                cntr1 = 0
                drsum1 = 0
                crsum1 = 0
                drsum2 = 0
                crsum2 = 0

                ' OpenClose returns a semicolon-separated string. Its first four values are read
                ' in order into drsum1, crsum1, drsum2 and crsum2.
                NxtStr = OpenClose(RecPost.Fields("code").Value, CDate(ReportFilters(4)), RecPost.Fields("parentgrp").Value, True, ReportFilters.Item(3))

                Totalstr = Split(NxtStr, ";")

                drsum1 = Totalstr(cntr1)
                cntr1 = cntr1 + 1
                crsum1 = Totalstr(cntr1)
                cntr1 = cntr1 + 1

                drsum2 = Totalstr(cntr1)
                cntr1 = cntr1 + 1
                crsum2 = Totalstr(cntr1)
                cntr1 = cntr1 + 1

                ' The second and fourth values fill the opening and Debit columns, and the third
                ' and first fill the Credit and closing columns. In "MOVED ONLY" mode, an account
                ' whose two movement values are both zero gets no row.
                If ReportFilters(6) = "MOVED ONLY" AndAlso drsum2 = 0 AndAlso crsum2 = 0 Then
                    'accounts without movement are not shown
                ElseIf ReportFilters(12) = "N" AndAlso drsum1 = 0 AndAlso crsum1 = 0 AndAlso drsum2 = 0 AndAlso crsum2 = 0 Then
                    'accounts without balance are not shown
                Else
                    strarr(cntr) = RecPost.Fields("pname").Value
                    cntr = cntr + 1

                    If ReportFilters(8) = "Y" Then
                        ' A null parent name leaves the cell blank, but the index still moves on
                        ' so later columns stay aligned.
                        If Not IsDBNull(RecPost.Fields("parentname").Value) Then
                            strarr(cntr) = RecPost.Fields("parentname").Value
                        End If
                        cntr = cntr + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        ' In split mode a negative amount is shown as a positive number in the Dr
                        ' column, and then the index skips the Cr column. A zero or positive
                        ' amount moves one step first and lands in Cr. Both paths end two columns
                        ' on.
                        If crsum1 < 0 Then

                            strarr(cntr) = FormatAmount2((crsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer cell is seeded with 0 first, so that adding the row's
                            ' amount to it has a number to start from.
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0

                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(crsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 2
                        Else
                            cntr = cntr + 1
                            strarr(cntr) = FormatAmount2((crsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0

                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(crsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        End If
                    Else
                        ' Without split mode, one column shows the amount without its sign plus a
                        ' Dr. or Cr. suffix. The footer adds the signed value, so debits and
                        ' credits offset each other.
                        If crsum1 < 0 Then
                            strarr(cntr) = FormatAmount2((crsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(crsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        Else
                            strarr(cntr) = FormatAmount2((crsum1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(crsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        End If
                        ' TotDrSum2 holds the signed net of all opening amounts. After the loop it
                        ' replaces the opening footer cell so that the footer also carries a
                        ' suffix.
                        TotDrSum2 = TotDrSum2 + crsum1
                    End If

                    'Total Debit movement
                    strarr(cntr) = FormatAmount2(crsum2, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Each row's footer cell is a running total kept as a formatted string and
                    ' formatted again after each addition.
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(crsum2), DefaultInfoSettings.CurrencyDecimalPlace)
                    cntr = cntr + 1


                    'total credit movement
                    strarr(cntr) = FormatAmount2(drsum2, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(drsum2), DefaultInfoSettings.CurrencyDecimalPlace)
                    cntr = cntr + 1


                    ' This uses the same Dr/Cr placement as the opening columns. For example,
                    ' drsum1 = 300 with no parent group gives cntr 5 → 6, so the value goes in
                    ' CloseCr and cntr ends at 7.
                    If ReportFilters(7) = "Y" Then
                        If drsum1 < 0 Then
                            strarr(cntr) = FormatAmount2((drsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(drsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 2
                        Else
                            cntr = cntr + 1
                            strarr(cntr) = FormatAmount2((drsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(drsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        End If
                    Else
                        If drsum1 < 0 Then
                            strarr(cntr) = FormatAmount2((drsum1 * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(drsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        Else
                            strarr(cntr) = FormatAmount2((drsum1), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                            If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                            Throw_Total_Footer(cntr) = FormatAmount2(Throw_Total_Footer(cntr) + CDbl(drsum1), DefaultInfoSettings.CurrencyDecimalPlace)
                            cntr = cntr + 1
                        End If
                        ' TotDrTotA holds the signed net of the closing amounts for the footer
                        ' rewrite after the loop.
                        TotDrTotA = TotDrTotA + drsum1
                    End If

                    Call AddItemsToGrid(MastList, strarr, 0, 1, 1, 1, RecPost.Fields("code").Value)
                    lv1 = New ListViewItem(strarr)

                    ' The tag packs the account name and filters 3, 4, 5 and 9 into fixed
                    ' semicolon-separated positions after the Rep5026 prefix. Their order must not
                    ' change.
                    lv1.Tag = "Rep5026;" & RecPost.Fields("name").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(9) & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    MastList.Items.Add(lv1)


                    ' With filter 13 set to "Y", extra rows are listed under the account just
                    ' added. Each of them fills only column 0, so the other cells are blanked once
                    ' here.
                    If ReportFilters(13) = "Y" Then
                        strarr(0) = ""
                        strarr(1) = ""
                        strarr(2) = ""
                        strarr(3) = ""
                        strarr(4) = ""
                        strarr(5) = ""
                        strarr(6) = ""
                        strarr(7) = ""
                        strarr(8) = ""
                        strarr(9) = ""

                        ' The inner union sums two sources per linked account, grouped as pcode1.
                        ' The first is the master opening v12 of accounts whose master2.v17 points
                        ' at the current account. The second is the v8 total of this account's
                        ' vouchers, grouped by v24.
                        sql = "SELECT  vv.opening AS TrailTotal,  vv.bal AS TrailTotal2, vv.pcode1, mm1.code, mm1.Name AS PartyName,mm1.name AS pname,"
                        sql = sql & " (SELECT name FROM master1 WHERE code = mm1.parentgrp) AS ParentGrpName FROM ( SELECT   SUM(opening1) AS opening, "
                        sql = sql & " SUM(bal1) AS bal,   pcode1  FROM  (  SELECT  m.v12 AS opening1,  m.code AS pcode1,  0 AS bal1  FROM master1 AS m   "
                        sql = sql & "   LEFT JOIN master2 ON master2.code = m.code    "
                        ' Accounts under the listed parent groups are left out of both halves of
                        ' the union.
                        sql = sql & "  WHERE  m.mastertype = 2   AND m.parentgrp NOT IN (122,123,124,126,125,127,115,108,-1)     AND master2.v16 = 1 "
                        sql = sql & "  AND master2.v17 = " & RecPost.Fields("code").Value & "    GROUP BY m.code, m.v12   UNION ALL  "
                        ' Only vouchers dated up to filter 4 count. Rows with t3 of PDC are
                        ' dropped, and a null t3 is kept. Rows whose v24 is the account itself are
                        ' excluded.
                        sql = sql & "  SELECT      SUM(v8)  AS opening,   mo.v24 AS pcode1,  0 AS bal1          FROM tran2 AS mo  WHERE   trantype = 0   AND mo.v24 <> " & RecPost.Fields("code").Value &
                            "   AND mo.mastercode1 = " & RecPost.Fields("code").Value &
                            "   AND dated <= '" & Format(CDate(ReportFilters(4)), "dd-MMM-yyyy") & "'  AND (t3 NOT LIKE 'PDC' OR t3 IS NULL)  AND mastercode1 IN   ( SELECT code  FROM master1 WHERE mastertype =2      AND parentgrp NOT IN (122,123,124,126,125,127,115,108,-1)    )   "
                        sql = sql & " GROUP BY v24    ) AS vv1   GROUP BY pcode1) AS vv LEFT JOIN master1 AS mm1 ON mm1.code = vv.pcode1  "
                        sql = sql & "  ORDER BY mm1.name"
                        RecPost2 = QueryExecutor.RunSqlQueryReturn(sql, 1)

                        If RecPost2.RecordCount > 0 Then

                            While Not RecPost2.EOF
                                ' A negative total is shown without its sign. A zero total leaves
                                ' column 0 empty, so no sub-row is added.
                                If RecPost2.Fields("TrailTotal").Value < 0 Then
                                    strarr(0) = RecPost2.Fields("pname").Value & " : " & FormatAmount2(CDbl(RecPost2.Fields("TrailTotal").Value) * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RecPost2.Fields("TrailTotal").Value > 0 Then
                                    strarr(0) = RecPost2.Fields("pname").Value & " : " & FormatAmount2(RecPost2.Fields("TrailTotal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    strarr(0) = ""
                                End If
                                ' Sub-rows get no tag and add nothing to the footer totals.
                                If strarr(0) <> "" Then
                                    lv1 = New ListViewItem(strarr)
                                    lv1.ForeColor = Color.Red

                                    MastList.Items.Add(lv1)
                                End If
                                RecPost2.MoveNext()
                            End While
                        End If
                    End If
                End If

                RecPost.MoveNext()

            Loop
            ' After the loop cntr is reset to the opening column: 1, or 2 when the parent group
            ' column is shown.
            cntr = 0
            If ReportFilters(8) = "Y" Then
                cntr = cntr + 2
            Else
                cntr = cntr + 1
            End If
            ' In non-split mode the opening footer cell is overwritten with the net total and a
            ' suffix. For example, a net of -1200 shows as the formatted 1200 followed by Dr.
            ' Moving cntr on by 3 skips Debit and Credit to reach the closing column.
            If ReportFilters(7) <> "Y" Then
                If TotDrSum2 < 0 Then
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2((TotDrSum2 * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                Else
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2((TotDrSum2), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                End If
                cntr = cntr + 3
            End If
            If ReportFilters(7) <> "Y" Then
                If TotDrTotA < 0 Then
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2((TotDrTotA * -1), DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                Else
                    If Len(Trim(Throw_Total_Footer(cntr))) = 0 Then Throw_Total_Footer(cntr) = 0
                    Throw_Total_Footer(cntr) = FormatAmount2((TotDrTotA), DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                End If
            End If
            ' The footer array is replaced by what CalculateFooterTotals returns, and that happens
            ' before painting resumes.
            Throw_Total_Footer = CalculateFooterTotals(MastList, Throw_Total_Footer)
            MastList.EndUpdate()

        End If
        ' A completed load leaves the same shared flags set as the stop path, hides the progress
        ' bar and lets the UI repaint.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
