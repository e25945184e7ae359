' Builds an interest summary in a ListView from the postings in tran2, for one account or for
' many. For one account it lists an opening row and then one row per period between posting dates.
' For a group, all accounts, a selected set or a category it lists one net row per account. Each
' amount is a balance times the days it stood, less grace days, times the rate over 100 divided by
' ReportFilters(11); the sign of the balance decides whether the amount is debit or credit.
' Balances are master1.v12 plus summed tran2.v3, read one query at a time through QueryExecutor.
' Column totals build up as strings in Throw_Total_Footer, the net goes to a footer label, and
' ReportState.reportAbort is checked so a run can stop early.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position. Index 0 is the scope: ONE, GROUP, ALL, SELECTED or
    ''' CATEGORY. Index 1 is the group name and 2 the account or category name. Indexes 3 and 4 are
    ''' the From and To dates and 5 is the rate in percent. Index 6 is the side shown: All, Credit
    ''' or Debit. Index 7 is the grace days, 9 the rounding mode and 10 the flag that keeps zero
    ''' rows. Index 11 is the divisor applied to the rate. A scope or side outside these values adds
    ''' no rows or columns, and the run goes straight to the closing state.
    ''' </summary>
    Public Sub loadInterestSummary(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' A ticked refresh box combined with a load that has already run means no rebuild happens.
        ' The method only sets the closing state that a full run also ends with, and the list
        ' keeps its current rows. ReportReload is passed ByRef and set True by every rebuild, so
        ' the caller must set it back to False to force the next load while the box is ticked.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Setting the flag before any query runs means even a run cut short by reportAbort
            ' counts as a load for the refresh check above.
            ReportReload = True

            LableHading.Text = "Interest Summary"

            ' Columns are cleared as well as rows because each scope and side adds its own column
            ' set below. Old columns left in place would shift every ListRow index away from its
            ' header.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' The total code further down treats a blank or whitespace slot in Throw_Total_Footer
            ' as zero before it adds to that slot. Slot numbers match ListView column indexes, so
            ' a slot only ever sums one column.
            resetTotalFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' ProgressCounter is shared by every loop here and is set back to 1 before each
            ' recordset that drives the bar. Without the reset the ratio would go past 100.
            ProgressCounter = 1

            ' These flags record which interest columns exist for the opening row. ColNo then
            ' moves only past columns that were added. With Credit alone the credit amount lands
            ' in index 3. With All, debit lands in 3 and credit in 4.
            Dim AddDebit, AddCredit As Boolean
            AddDebit = False
            AddCredit = False

            Dim ListRow() As String
            Dim Lvi As ListViewItem

            ' Single account scope. An opening row covers the span from the books start date to
            ' the first posting. Then one row is written per posting date in [From, To), or one
            ' row for the whole range when the account has no posting there.
            If ReportFilters(0) = "ONE" Then

                ' The three column sets share Date, Balance and Days at indexes 0 to 2, so only
                ' the interest columns from index 3 on differ between the sides.
                If ReportFilters(6) = "All" Then
                    AddDebit = True
                    AddCredit = True
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Credit" Then
                    AddCredit = True
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)
                ElseIf ReportFilters(6) = "Debit" Then
                    AddDebit = True
                    MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
                    MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
                    MastList.Columns.Add("Days", 80, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                End If

                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ' ListRow has ten slots, but rows only write indexes 0 to 4. The same array is
                ' reused for every row and its cells are filled only when conditions hold: a debit
                ' row never touches the credit cell. That is why each loop blanks indexes 0 to 4
                ' first; otherwise the previous row's amount would appear again.
                ReDim ListRow(9)

                Call ListviewColumnSorter("InterestSummary", MastList)


                Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
                Lbl_Header3.Text = "From : " & updateDateField(ReportFilters(3)) & " To : " & updateDateField(ReportFilters(4))
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5) & " %"

                ' ReportFilters(7) is compared with the number 0 through implicit conversion, so
                ' the grace header only appears for a nonzero grace value.
                If ReportFilters(7) <> 0 Then

                    Lbl_Header5.Text = "Grace Days : " & ReportFilters(7)

                End If

                ' DiffInt is the signed net interest for the account. Debit amounts add in
                ' negative and credit amounts positive. Each amount is added after the same
                ' rounding used for its cell, so the net footer agrees with the rows; the one
                ' exception is Not Reqd, where nothing is rounded.
                Dim DiffInt, DiffDays As Double
                Dim ColNo As Integer
                DiffInt = 0
                ColNo = 0

                Dim DbRs As ADODB.Recordset, SqlStr As String
                Dim DbExecLib1 As ADODB.Recordset
                Dim DbExecLib As ADODB.Recordset
                Dim DbExecLib2 As ADODB.Recordset
                Dim SysDate As Object
                Dim debitinterest As Object
                Dim diff As Double

                ' The opening balance is master1.v12 for the account plus the sum of its tran2.v3
                ' dated on or before From. Only vouchers whose tran1 row has Approvalstatus 0 or a
                ' nonzero v40 are counted. UNION ALL keeps both inner rows even when they hold the
                ' same value. A plain UNION would merge v12 = 500 and postings = 500 into a single
                ' 500 and give 500 instead of 1000.
                SqlStr = " select sum(bal) as opnBal from ("

                ' MasterName2Code turns the account name into its code with type 2, the same value
                ' the multi-account queries use for mastertype. It is called again in every query
                ' instead of being cached.
                SqlStr = SqlStr & " select v12 as bal from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
                SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 as t2 "
                SqlStr = SqlStr & " where   t2.dated <= " & FormatDate(CDate(ReportFilters(3)), 0, False) & " and mastercode1 = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "  and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) ) as v "

                ' The new Recordset objects made here are replaced at once by what
                ' RunSqlQueryReturn returns.
                DbRs = New ADODB.Recordset
                DbExecLib = New ADODB.Recordset
                DbRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
                DiffDays = 0
                diff = 0

                ' The outer SUM always yields exactly one row, so this loop body runs once and
                ' writes the single opening row.
                If DbRs.RecordCount > 0 Then

                    Do While Not DbRs.EOF

                        ' The opening row is dated at the books start date held in ReportState.
                        ' That value is also the start of its day count.
                        SysDate = ReportState.Comp_BooksFrom_Roman

                        ListRow(0) = ""
                        ListRow(1) = ""
                        ListRow(2) = ""
                        ListRow(3) = ""
                        ListRow(4) = ""

                        ColNo = 0
                        DiffDays = 0
                        diff = 0

                        ' debitinterest defaults to the books start date. If the account has no
                        ' posting from that date on, the span is 0 days before grace days are
                        ' taken off.
                        debitinterest = ReportState.Comp_BooksFrom_Roman

                        ' Only the first row of this query is read, at the next step. Ordering by
                        ' date therefore gives the earliest posting date on or after the books
                        ' start. GROUP BY merges several postings on the same date into a single
                        ' date.
                        SqlStr = "select dated from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "  "
                        SqlStr = SqlStr & " and dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False)
                        SqlStr = SqlStr & " group by dated order by dated "

                        debitinterest = ReportState.Comp_BooksFrom_Roman

                        DbExecLib = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        If DbExecLib.RecordCount > 0 Then
                            debitinterest = DbExecLib.Fields("dated").Value
                        End If

                        ' DateDiff with "d" counts the whole days from the books start to that
                        ' first posting. For example, a start on the 1st and a first posting on
                        ' the 11th give 10 days; 3 grace days bring it to 7. Nothing clamps the
                        ' result at zero, so grace days larger than the gap give negative days and
                        ' an amount of the opposite sign.
                        DiffDays = DateDiff("d", CDate(SysDate), CDate(debitinterest))
                        DiffDays = DiffDays - ReportFilters(7)
                        ' The formula is balance × days × (rate ÷ 100) ÷ ReportFilters(11). For
                        ' example, an opening balance of 36500 over 10 days at 10 percent, with
                        ' ReportFilters(11) at 365, gives 36500 × 10 × 0.1 ÷ 365 = 100. A positive
                        ' balance gives a positive amount, which is shown as credit interest. A
                        ' negative balance gives a debit amount.
                        diff = (DbRs.Fields("opnBal").Value * DiffDays) * ((ReportFilters(5) / 100) / ReportFilters(11))

                        ListRow(ColNo) = updateDateField(SysDate)
                        ColNo = ColNo + 1
                        ' The balance is shown without its sign, and a negative balance is marked
                        ' Dr while zero or positive is marked Cr. For example, -3000 is written as
                        ' 3000 Dr, formatted by FormatAmount2 to ItemPriceDecimal places.
                        If DbRs.Fields("opnBal").Value < 0 Then
                            ListRow(ColNo) = FormatAmount2(DbRs.Fields("opnBal").Value * -1, InventorySettings.ItemPriceDecimal) & " Dr"
                        Else
                            ListRow(ColNo) = FormatAmount2(DbRs.Fields("opnBal").Value, InventorySettings.ItemPriceDecimal) & " Cr"
                        End If
                        ColNo = ColNo + 1

                        ' Assigning the Double day count to the String array converts it
                        ' implicitly, so a value like 7 shows as plain text in the Days column.
                        ListRow(ColNo) = DiffDays
                        ColNo = ColNo + 1

                        ' Debit interest is written only for a negative amount and is shown as a
                        ' positive number. The modes round the size of the amount. Take -12.3:
                        ' Automatic gives Math.Round = -12, shown 12. Always Lower gives Ceiling =
                        ' -12, toward zero, shown 12. Always Upper gives Floor = -13, shown 13.
                        ' Math.Round rounds halves to even by default, so -12.5 becomes -12.
                        If AddDebit = True Then
                            If diff < 0 Then
                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(ColNo) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                    ' The running total lives as a formatted string in the slot
                                    ' for this column. The next addition turns it back into a
                                    ' number through implicit conversion, and FormatAmount2
                                    ' formats it again.
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                    ' The signed amount is added, so debits reduce DiffInt while
                                    ' the debit cell and total hold the positive size.
                                    DiffInt += diff
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Round(diff)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Ceiling(diff)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Floor(diff)
                                End If
                            End If
                            ' ColNo moves past the debit column even when the amount is not
                            ' negative, so with All the credit amount still lands in index 4.
                            ColNo = ColNo + 1
                        End If


                        If AddCredit = True Then
                            ' Credit interest is written only for a positive amount. Here Always
                            ' Upper uses Ceiling and Always Lower uses Floor: 12.3 becomes 13
                            ' under Upper and 12 under Lower. An amount of exactly zero falls in
                            ' neither block and leaves both interest cells blank.
                            If diff > 0 Then
                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(ColNo) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + diff, InventorySettings.ItemPriceDecimal)
                                    DiffInt += diff
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Round(diff)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Ceiling(diff)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ListRow(ColNo) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColNo))) = 0 Then Throw_Total_Footer(ColNo) = 0
                                    Throw_Total_Footer(ColNo) = FormatAmount2(Throw_Total_Footer(ColNo) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                    DiffInt += Math.Floor(diff)
                                End If
                            End If
                            ColNo = ColNo + 1

                        End If

                        ' The opening row is added even when its interest is zero or on the side
                        ' not shown, so the list always starts with it when the balance query
                        ' returns a row.
                        Lvi = New ListViewItem(ListRow)

                        ' The Tag is a semicolon-separated record. It holds the key Rep5026, the
                        ' account name and the row date written twice as dd-MM-yyyy, then a fixed
                        ' run of fields. Every row of this scope builds the same layout from its
                        ' own date, so field order and count must stay in step across all of them.
                        Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(CDate(SysDate), "dd-MM-yyyy") & ";" & Format(CDate(SysDate), "dd-MM-yyyy") & ";"
                        Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                        MastList.Items.Add(Lvi)

                        DbRs.MoveNext()
                    Loop

                End If

                ' Each date returned here starts one period. GROUP BY merges several postings on
                ' the same day, so a day with three postings still starts only one period.
                ' Ascending order makes the rows come out by date.
                SqlStr = "select dated from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "  "
                SqlStr = SqlStr & " and dated >= " & FormatDate(CDate(ReportFilters(3)), 0, False)
                SqlStr = SqlStr & " and  dated < " & FormatDate(CDate(ReportFilters(4)), 0, False) & " " '--- Removed Equal to sign which makes last day start and last day end
                SqlStr = SqlStr & " group by dated order by dated "

                SqlStr = SqlStr & ""

                DbRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                ' With no posting date in range, the else branch further down writes one row
                ' covering the whole range.
                If DbRs.RecordCount > 0 Then

                    Do While Not DbRs.EOF

                        ' A period ends at the next posting date after this one, before To. The
                        ' start day is counted and the end day is not. When there is no later
                        ' posting, the end is To + 1, so the last period runs through To
                        ' inclusive. For example, with postings on the 1st and the 10th and To on
                        ' the 31st, the periods are 9 and 22 days, together the whole 31.
                        SqlStr = "select top 1 dated from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and dated > " & MasterData.getLongDate(DbRs.Fields("dated").Value) & " and dated < " & FormatDate(CDate(ReportFilters(4)), 0, False) & "  group by dated order by dated "

                        ' The query returns at most one row, the next posting date after this one
                        ' and before To.
                        DbExecLib1 = New ADODB.Recordset
                        DbExecLib1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        If DbExecLib1.RecordCount > 0 Then
                            ' Both ends of the period are kept as date values, so DateDiff reads
                            ' them without parsing text under the current culture.
                            SysDate = CDate(DbExecLib1.Fields("dated").Value)
                        Else
                            SysDate = CDate(ReportFilters(4)).AddDays(1)
                        End If

                        ' The balance for the period is master1.v12 plus every tran2.v3 of the
                        ' account dated on or before this posting date, with no tran1 condition.
                        ' For example, v12 = -5000 with postings up to this date summing to 8000
                        ' gives 3000, a credit balance for the period.
                        SqlStr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & "   "
                        SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and  dated <= " & MasterData.getLongDate(DbRs.Fields("dated").Value) & " )  as v "
                        DbExecLib2 = New ADODB.Recordset
                        DbExecLib2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        ' The counter is reset for each period, and the balance query returns one
                        ' row. The bar therefore jumps to 1/1 × 100 = 100 on every period; it does
                        ' not advance across periods.
                        ProgressCounter = 1

                        Do While Not DbExecLib2.EOF

                            ' reportAbort is only set True by this method, never cleared, so the
                            ' caller must set it False before a run. Leaving here skips the
                            ' closing lines, so the progress bar stays visible and no net footer
                            ' is written.
                            If ReportState.reportAbort = True Then Exit Sub
                            PrgressBar.Value = (ProgressCounter / DbExecLib2.RecordCount) * 100
                            ProgressCounter = ProgressCounter + 1
                            ListRow(0) = ""
                            ListRow(1) = ""
                            ListRow(2) = ""
                            ListRow(3) = ""
                            ListRow(4) = ""
                            DiffDays = 0
                            diff = 0

                            Dim s1 As Date

                            ' s1 is the period start and SysDate its end. The start day is counted
                            ' and the end day is not.
                            s1 = CDate(DbRs.Fields("dated").Value)


                            ' For example, a posting on the 1st and the next on the 10th give 9
                            ' days; 2 grace days leave 7. A balance of 3650 at 10 percent with
                            ' ReportFilters(11) at 365 then gives 3650 × 7 × 0.1 ÷ 365 = 7 credit.
                            DiffDays = DateDiff("d", s1, CDate(SysDate))
                            DiffDays = DiffDays - ReportFilters(7)
                            diff = (DbExecLib2.Fields("partybal").Value * DiffDays) * ((ReportFilters(5) / 100) / ReportFilters(11))

                            ' With both interest columns present, debit goes to index 3 and credit
                            ' to index 4. When ReportFilters(10) is Y every period is listed. A
                            ' zero amount then takes the debit branch and writes 0 into the debit
                            ' cell and its total.
                            If ReportFilters(6) = "All" Then
                                If ReportFilters(10) = "Y" Then
                                    ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                    ' This balance cell is formatted by curreny with Label11. That
                                    ' differs from the Dr/Cr text the opening row uses.
                                    ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                    ListRow(2) = DiffDays

                                    If diff > 0 Then
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ListRow(4) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + diff, InventorySettings.ItemPriceDecimal)
                                            DiffInt += diff
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ListRow(4) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Round(diff)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ListRow(4) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Ceiling(diff)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ListRow(4) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Floor(diff)
                                        End If

                                    Else

                                        ' A zero or negative amount lands here. Under Always
                                        ' Lower, Ceiling moves a negative value toward zero: -7.6
                                        ' becomes -7, shown 7. Under Always Upper, Floor moves it
                                        ' away: -7.6 becomes -8, shown 8.
                                        If ReportFilters(9) = "Not Reqd" Then
                                            ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += diff
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ListRow(3) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Round(diff)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Ceiling(diff)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Floor(diff)
                                        End If

                                    End If

                                    Lvi = New ListViewItem(ListRow)
                                    ' The drill-down Tag uses the posting date that starts the
                                    ' period, not its end date.
                                    Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                    Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                    MastList.Items.Add(Lvi)
                                Else
                                    ' Without Y, a period is skipped when its amount is zero. This
                                    ' happens with a zero balance, or when the grace days equal
                                    ' the gap and leave 0 days.
                                    If diff <> 0 Then
                                        ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                        ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                        ListRow(2) = DiffDays


                                        If diff > 0 Then
                                            If ReportFilters(9) = "Not Reqd" Then
                                                ListRow(4) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                                Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + diff, InventorySettings.ItemPriceDecimal)
                                                DiffInt += diff
                                            ElseIf ReportFilters(9) = "Automatic" Then
                                                ListRow(4) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                                Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Round(diff)
                                            ElseIf ReportFilters(9) = "Always Upper" Then
                                                ListRow(4) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                                Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Ceiling(diff)
                                            ElseIf ReportFilters(9) = "Always Lower" Then
                                                ListRow(4) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                                Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Floor(diff)
                                            End If

                                        Else

                                            If ReportFilters(9) = "Not Reqd" Then
                                                ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += diff
                                            ElseIf ReportFilters(9) = "Automatic" Then
                                                ListRow(3) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Round(diff)
                                            ElseIf ReportFilters(9) = "Always Lower" Then
                                                ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Ceiling(diff)
                                            ElseIf ReportFilters(9) = "Always Upper" Then
                                                ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Floor(diff)
                                            End If

                                        End If

                                        Lvi = New ListViewItem(ListRow)
                                        Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                        Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                        MastList.Items.Add(Lvi)
                                    End If
                                End If
                            ElseIf ReportFilters(6) = "Credit" Then
                                If ReportFilters(10) = "Y" Then
                                    If diff > 0 Then
                                        ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                        ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                        ListRow(2) = DiffDays

                                        If ReportFilters(9) = "Not Reqd" Then
                                            ListRow(3) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + diff, InventorySettings.ItemPriceDecimal)
                                            DiffInt += diff
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ListRow(3) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Round(diff)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ListRow(3) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Ceiling(diff)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ListRow(3) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Floor(diff)
                                        End If

                                        Lvi = New ListViewItem(ListRow)
                                        Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                        Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                        MastList.Items.Add(Lvi)
                                    End If
                                Else
                                    ' The outer nonzero test adds nothing beyond the inner
                                    ' positive test. It only mirrors the layout of the All branch.
                                    If diff <> 0 Then
                                        If diff > 0 Then
                                            ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                            ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                            ListRow(2) = DiffDays

                                            If ReportFilters(9) = "Not Reqd" Then
                                                ListRow(3) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + diff, InventorySettings.ItemPriceDecimal)
                                                DiffInt += diff
                                            ElseIf ReportFilters(9) = "Automatic" Then
                                                ListRow(3) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Round(diff)
                                            ElseIf ReportFilters(9) = "Always Upper" Then
                                                ListRow(3) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Ceiling(diff)
                                            ElseIf ReportFilters(9) = "Always Lower" Then
                                                ListRow(3) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Floor(diff)
                                            End If

                                            Lvi = New ListViewItem(ListRow)
                                            Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                            Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                            MastList.Items.Add(Lvi)
                                        End If
                                    End If
                                End If
                            ElseIf ReportFilters(6) = "Debit" Then
                                If ReportFilters(10) = "Y" Then
                                    If diff < 0 Then
                                        ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                        ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                        ListRow(2) = DiffDays

                                        If ReportFilters(9) = "Not Reqd" Then
                                            ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += diff
                                        ElseIf ReportFilters(9) = "Automatic" Then
                                            ListRow(3) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Round(diff)
                                        ElseIf ReportFilters(9) = "Always Lower" Then
                                            ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Ceiling(diff)
                                        ElseIf ReportFilters(9) = "Always Upper" Then
                                            ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                            Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                            DiffInt += Math.Floor(diff)
                                        End If

                                        Lvi = New ListViewItem(ListRow)
                                        Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                        Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                        MastList.Items.Add(Lvi)
                                    End If
                                Else
                                    If diff <> 0 Then
                                        If diff < 0 Then
                                            ListRow(0) = updateDateField(DbRs.Fields("dated").Value)
                                            ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                            ListRow(2) = DiffDays
                                            If ReportFilters(9) = "Not Reqd" Then
                                                ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += diff
                                            ElseIf ReportFilters(9) = "Automatic" Then
                                                ListRow(3) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Round(diff)
                                            ElseIf ReportFilters(9) = "Always Lower" Then
                                                ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Ceiling(diff)
                                            ElseIf ReportFilters(9) = "Always Upper" Then
                                                ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                                Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                                DiffInt += Math.Floor(diff)
                                            End If
                                            Lvi = New ListViewItem(ListRow)
                                            Lvi.Tag = "Rep5026;" & ReportFilters(2) & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(DbRs.Fields("dated").Value, "dd-MM-yyyy") & ";"
                                            Lvi.Tag = Lvi.Tag & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                                            MastList.Items.Add(Lvi)
                                        End If

                                    End If
                                End If
                            End If


                            DbExecLib2.MoveNext()
                        Loop

                        ' Moving to the next posting date starts the next period. Its end is found
                        ' again by the next-date query at the top of the loop.
                        DbRs.MoveNext()
                    Loop

                    ' DiffInt is shown without its sign, with the sign given as a word. A net of
                    ' zero is labelled Credit. The places come from CurrencyDecimalPlace, not the
                    ' ItemPriceDecimal used in the cells.
                    If DiffInt < 0 Then
                        Lbl_Footer3.Text = "Nett. Interest : " & FormatAmount2(DiffInt * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " (Debit)"
                    Else
                        Lbl_Footer3.Text = "Nett. Interest : " & FormatAmount2(DiffInt, DefaultInfoSettings.CurrencyDecimalPlace) & " (Credit)"
                    End If

                Else

                    ' There is no posting from From up to the day before To, so one row covers the
                    ' whole range. The balance here is master1.v12 plus every posting before From,
                    ' and its date is the From date.
                    SqlStr = " select sum(bal) as partybal from (select v12 as bal "
                    SqlStr = SqlStr & " from master1 where code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
                    SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " and  dated < " & FormatDate(CDate(ReportFilters(3)), 0, False) & " )  as v "

                    ' The SUM query yields one row, so at most one row is added in this branch.
                    DbExecLib2 = New ADODB.Recordset
                    DbExecLib2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                    ProgressCounter = 1

                    If DbExecLib2.RecordCount > 0 Then

                        Do While Not DbExecLib2.EOF

                            If ReportState.reportAbort = True Then Exit Sub
                            PrgressBar.Value = (ProgressCounter / DbExecLib2.RecordCount) * 100
                            ProgressCounter = ProgressCounter + 1
                            ListRow(0) = ""
                            ListRow(1) = ""
                            ListRow(2) = ""
                            ListRow(3) = ""
                            ListRow(4) = ""
                            DiffDays = 0
                            diff = 0

                            ' The range counts both From and To. From on the 1st and To on the
                            ' 31st give 30 + 1 = 31 days, and 5 grace days leave 26. A balance of
                            ' 3650 at 10 percent, with ReportFilters(11) at 365, then gives 26.
                            DiffDays = DateDiff("d", CDate(ReportFilters(3)), CDate(ReportFilters(4))) + 1
                            DiffDays = DiffDays - ReportFilters(7)
                            diff = DbExecLib2.Fields("partybal").Value * DiffDays * ((ReportFilters(5) / 100) / ReportFilters(11))

                            ' This All branch has no ReportFilters(10) test, so the row is added
                            ' even when the amount is zero. A zero goes to the debit cell. Rows in
                            ' this branch get no Tag.
                            If ReportFilters(6) = "All" Then

                                ListRow(0) = updateDateField(ReportFilters(3))
                                ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                ListRow(2) = DiffDays

                                If diff > 0 Then
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(4) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + diff, InventorySettings.ItemPriceDecimal)
                                        DiffInt += diff
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(4) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Round(diff)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(4) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Ceiling(diff)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(4) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = FormatAmount2(Throw_Total_Footer(4) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Floor(diff)
                                    End If

                                Else

                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += diff
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ' Here the amount is negated before rounding, not after as
                                        ' in the other debit branches. Rounding half to even gives
                                        ' the same result either way: -7.5 rounds to -8 and 7.5 to
                                        ' 8.
                                        ListRow(3) = FormatAmount2(Math.Round(diff * -1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Round(diff * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Round(diff)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Ceiling(diff)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Floor(diff)
                                    End If

                                End If

                                Lvi = New ListViewItem(ListRow)
                                MastList.Items.Add(Lvi)

                            ElseIf ReportFilters(6) = "Credit" Then

                                ' Credit side with no postings: a row appears only for a positive
                                ' amount, at index 3.
                                If diff > 0 Then

                                    ListRow(0) = updateDateField(ReportFilters(3))
                                    ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                    ListRow(2) = DiffDays

                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(3) = FormatAmount2(diff, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + diff, InventorySettings.ItemPriceDecimal)
                                        DiffInt += diff
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(3) = FormatAmount2(Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Round(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Round(diff)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(3) = FormatAmount2(Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Ceiling(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Ceiling(diff)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(3) = FormatAmount2(Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + Math.Floor(diff), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Floor(diff)
                                    End If

                                    Lvi = New ListViewItem(ListRow)
                                    MastList.Items.Add(Lvi)

                                End If

                            ElseIf ReportFilters(6) = "Debit" Then


                                ' Debit side with no postings: a row appears only for a negative
                                ' amount, shown as a positive number at index 3.
                                If diff < 0 Then

                                    ListRow(0) = updateDateField(ReportFilters(3))
                                    ListRow(1) = curreny(DbExecLib2.Fields("partybal").Value, Label11)
                                    ListRow(2) = DiffDays


                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(3) = FormatAmount2(diff * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (diff * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += diff
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(3) = FormatAmount2(Math.Round(diff) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Round(diff) * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Round(diff)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(3) = FormatAmount2(Math.Ceiling(diff) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Ceiling(diff) * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Ceiling(diff)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(3) = FormatAmount2(Math.Floor(diff) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                        Throw_Total_Footer(3) = FormatAmount2(Throw_Total_Footer(3) + (Math.Floor(diff) * -1), InventorySettings.ItemPriceDecimal)
                                        DiffInt += Math.Floor(diff)
                                    End If

                                    Lvi = New ListViewItem(ListRow)
                                    MastList.Items.Add(Lvi)

                                End If

                            End If


                            DbExecLib2.MoveNext()
                        Loop
                    End If


                    ' The same net footer is written whether or not a row was added, so a range
                    ' with no rows still shows a net of 0 as Credit.
                    If DiffInt < 0 Then
                        Lbl_Footer3.Text = "Nett. Interest : " & FormatAmount2(DiffInt * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " (Debit)"
                    Else
                        Lbl_Footer3.Text = "Nett. Interest : " & FormatAmount2(DiffInt, DefaultInfoSettings.CurrencyDecimalPlace) & " (Credit)"
                    End If

                End If

            ElseIf ReportFilters(0) = "GROUP" Or ReportFilters(0) = "ALL" Or ReportFilters(0) = "SELECTED" Or ReportFilters(0) = "CATEGORY" Then


                ' Multi-account scopes list one row per account, holding that account's net
                ' interest over the range. The period rules match the single account scope, but
                ' the amounts are added up per account instead of being listed. The header names
                ' the scope. For CATEGORY, ReportFilters(2) holds the category name instead of an
                ' account name.
                Dim SelMast As String
                SelMast = ""
                If ReportFilters(0) = "GROUP" Then
                    Lbl_Header2.Text = "Group Name : " & ReportFilters(1)

                    ' SelMast is placed in the SQL IN list just before a literal -1. It must
                    ' therefore be empty or end with a comma. When it is empty the list holds only
                    ' -1.
                    SelMast = MasterList(ReportFilters(1), False)

                ElseIf ReportFilters(0) = "ALL" Then

                    Lbl_Header2.Text = "Account Name : All Accounts "

                ElseIf ReportFilters(0) = "SELECTED" Then

                    Lbl_Header2.Text = "Account Name : Selected Accounts "

                ElseIf ReportFilters(0) = "CATEGORY" Then

                    Lbl_Header2.Text = "Account Category : " & ReportFilters(2)

                End If

                Lbl_Header3.Text = "From : " & updateDateField(ReportFilters(3)) & " To : " & updateDateField(ReportFilters(4))
                Lbl_Header4.Text = "Interest Rate : " & ReportFilters(5) & " %"

                If ReportFilters(7) <> 0 Then

                    Lbl_Header5.Text = "Grace Days : " & ReportFilters(7)

                End If

                ' The account name is at index 0. With All, debit is at 1 and credit at 2; a
                ' single side uses index 1.
                If ReportFilters(6) = "All" Then

                    MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)

                ElseIf ReportFilters(6) = "Credit" Then

                    MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Credit", 200, HorizontalAlignment.Right)

                ElseIf ReportFilters(6) = "Debit" Then

                    MastList.Columns.Add("Account Name", 350, HorizontalAlignment.Right)
                    MastList.Columns.Add("Interest Debit", 200, HorizontalAlignment.Right)

                End If


                MastList.View = View.Details
                MastList.GridLines = True
                MastList.FullRowSelect = True
                ReDim ListRow(9)

                Call ListviewColumnSorter("InterestSummary", MastList)


                ' diff is the signed net over all accounts, shown in the footer at the end. diff1
                ' is the signed total for the current account and is reset for each account.
                Dim DbRs As ADODB.Recordset, DbRs1 As ADODB.Recordset, DbRs2 As ADODB.Recordset, SqlStr As String

                Dim SysDate As Object
                Dim Days1 As Integer
                Dim diff, diff1 As Double
                Dim s1 As Date
                Dim dbrs2debit As Object


                SqlStr = ""

                ' Every scope selects code and name from master1 where mastertype is 2, ordered by
                ' name. GROUP filters on parentgrp, SELECTED on the codes in
                ' ReportState.TempSelectedAccount, and CATEGORY on mastercategory.
                ' TempSelectedAccount goes into the IN list as raw text, so it must be a
                ' comma-separated list of codes. The category code is looked up by name with type
                ' 101.
                If ReportFilters(0) = "GROUP" Then
                    SqlStr = "Select code,name from master1 where mastertype=2 and parentgrp in (" & SelMast & " -1) order by name"
                ElseIf ReportFilters(0) = "ALL" Then
                    SqlStr = "Select code,name from master1 where mastertype=2 order by name"
                ElseIf ReportFilters(0) = "SELECTED" Then
                    SqlStr = "Select code,name from master1 where mastertype=2 and code in (" & ReportState.TempSelectedAccount & ") order by name"
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    SqlStr = "Select code,name from master1 where mastertype=2 and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ") order by name"
                End If


                DbRs = New ADODB.Recordset
                DbRs1 = New ADODB.Recordset
                DbRs2 = New ADODB.Recordset

                DbRs = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)


                Days1 = 0
                diff = 0
                ProgressCounter = 1


                Do While Not DbRs.EOF

                    If ReportState.reportAbort = True Then Exit Sub
                    ' The bar tracks accounts here. With 4 accounts it shows 25, 50, 75 and then
                    ' 100.
                    PrgressBar.Value = (ProgressCounter / DbRs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1

                    ' SysDate is reset for each account because the period loop below overwrites
                    ' it with period end dates.
                    SysDate = ReportState.Comp_BooksFrom_Roman

                    ListRow(0) = ""
                    ListRow(1) = ""
                    ListRow(2) = ""
                    ListRow(3) = ""
                    ListRow(4) = ""

                    dbrs2debit = ReportState.Comp_BooksFrom_Roman
                    diff1 = 0

                    ' The opening balance uses the same rules as in the single account scope: v12
                    ' plus postings on or before From from vouchers that meet the tran1 condition.
                    SqlStr = " select sum(bal) as opnBal from ("
                    SqlStr = SqlStr & " select v12 as bal from master1 where code=" & DbRs.Fields("code").Value
                    SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 as t2 "
                    SqlStr = SqlStr & " where   t2.dated <= " & FormatDate(CDate(ReportFilters(3)), 0, False)
                    SqlStr = SqlStr & " and mastercode1 = " & DbRs.Fields("code").Value
                    SqlStr = SqlStr & "  and t2.vchcode in (select vchcode from tran1 where  (Approvalstatus = 0 or v40 <> 0)) ) as v "

                    DbRs1 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                    ' The SUM row always exists, but opnBal can be DBNull. The IsDBNull test below
                    ' then leaves the opening amount at 0.
                    If DbRs1.RecordCount > 0 Then

                        ' TOP 1 with ascending order gives the first posting date on or after the
                        ' books start. With none, dbrs2debit keeps the books start and the span is
                        ' 0 days before grace days are taken off.
                        SqlStr = "select top 1 dated from tran2 where mastercode1=" & DbRs.Fields("code").Value
                        SqlStr = SqlStr & " and dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False)
                        SqlStr = SqlStr & " group by dated order by dated "

                        DbRs2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        If DbRs2.RecordCount > 0 Then
                            dbrs2debit = DbRs2.Fields("dated").Value
                        End If

                        Days1 = DateDiff("d", CDate(SysDate), CDate(dbrs2debit))
                        Days1 = Days1 - ReportFilters(7)

                        If IsDBNull(DbRs1.Fields("opnBal").Value) <> True Then
                            ' The opening amount goes into diff1 unrounded. Only the period
                            ' amounts below are rounded as they are added.
                            diff1 = DbRs1.Fields("opnBal").Value * Days1 * ((ReportFilters(5) / 100) / ReportFilters(11))
                        End If

                    End If


                    ' Each date returned starts one period for this account, the same as in the
                    ' single account scope.
                    SqlStr = "select dated from tran2 where mastercode1=" & DbRs.Fields("code").Value & "  "
                    SqlStr = SqlStr & " and dated >= " & FormatDate(CDate(ReportFilters(3)), 0, False)
                    SqlStr = SqlStr & " and  dated < " & FormatDate(CDate(ReportFilters(4)), 0, False) & " "
                    SqlStr = SqlStr & " group by dated order by dated "

                    Dim DbRs3 As New ADODB.Recordset
                    DbRs3 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                    If DbRs3.RecordCount > 0 Then

                        Do While Not DbRs3.EOF

                            ' The period end rule is the same as in the single account report: the
                            ' next posting date before To, or To + 1 when there is none.
                            SqlStr = "select top 1 dated from tran2 where mastercode1=" & DbRs.Fields("code").Value & " and dated > " & MasterData.getLongDate(DbRs3.Fields("dated").Value) & " and dated < " & FormatDate(CDate(ReportFilters(4)), 0, False) & " group by dated order by dated "

                            DbRs2 = New ADODB.Recordset
                            DbRs2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                            If DbRs2.RecordCount > 0 Then
                                SysDate = CDate(DbRs2.Fields("dated").Value)
                            Else
                                SysDate = CDate(ReportFilters(4)).AddDays(1)
                            End If

                            ' The balance for each period counts every posting of the account up
                            ' to and including the period's start date.
                            SqlStr = " select sum(bal) as partybal from (select v12 as bal from master1 where code=" & DbRs.Fields("code").Value & "   "
                            SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 where mastercode1=" & DbRs.Fields("code").Value & " and  dated <= " & MasterData.getLongDate(DbRs3.Fields("dated").Value) & " ) as v  "

                            DbRs2 = New ADODB.Recordset
                            DbRs2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                            Do While Not DbRs2.EOF

                                Days1 = 0
                                Dim mulresult As Object

                                s1 = CDate(DbRs3.Fields("dated").Value)
                                ' For example, a start on the 5th and the next posting on the 20th
                                ' give 15 days; with 0 grace days the amount is balance × 15 ×
                                ' rate ÷ 100 ÷ ReportFilters(11).
                                Days1 = DateDiff("d", s1, CDate(SysDate))
                                Days1 = Days1 - ReportFilters(7)

                                mulresult = 0
                                mulresult = DbRs2.Fields("partybal").Value * Days1 * ((ReportFilters(5) / 100) / ReportFilters(11))

                                ' Each period amount is rounded before it is added. Always Lower
                                ' rounds toward zero, using Floor for a positive value and Ceiling
                                ' for a negative one: 12.7 becomes 12 and -12.7 becomes -12.
                                ' Always Upper rounds away from zero: 12.7 becomes 13 and -12.7
                                ' becomes -13. Automatic rounds halves to even, so 2.5 becomes 2.
                                If ReportFilters(9) = "Not Reqd" Then
                                    diff1 = diff1 + mulresult
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    diff1 = diff1 + Math.Round(mulresult)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    diff1 = diff1 + IIf(mulresult > 0, Math.Floor(mulresult), Math.Ceiling(mulresult))
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    diff1 = diff1 + IIf(mulresult > 0, Math.Ceiling(mulresult), Math.Floor(mulresult))
                                End If

                                DbRs2.MoveNext()
                            Loop

                            DbRs3.MoveNext()
                        Loop


                    Else

                        ' An account with no posting in range is charged over From to To inclusive
                        ' on master1.v12 plus every posting before From.
                        SqlStr = " select sum(bal) as partybal from (select v12 as bal  from master1 where code=" & DbRs.Fields("code").Value & " "
                        SqlStr = SqlStr & " union all select sum(v3) as bal from tran2 where mastercode1=" & DbRs.Fields("code").Value & " and  dated < " & FormatDate(CDate(ReportFilters(3)), 0, False) & " ) as v  "

                        Dim DbRs4 As New ADODB.Recordset
                        DbRs4 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                        Do While Not DbRs4.EOF

                            Dim mulresult As Object

                            ' An account with no period in range is charged for From through To
                            ' inclusive. For example, the 1st to the 31st with no grace is 31
                            ' days.
                            Days1 = DateDiff("d", CDate(ReportFilters(3)), CDate(ReportFilters(4))) + 1
                            Days1 = Days1 - ReportFilters(7)

                            mulresult = DbRs4.Fields("partybal").Value * Days1 * ((ReportFilters(5) / 100) / ReportFilters(11))


                            If ReportFilters(9) = "Not Reqd" Then
                                diff1 = diff1 + mulresult
                            ElseIf ReportFilters(9) = "Automatic" Then
                                diff1 = diff1 + Math.Round(mulresult)
                            ElseIf ReportFilters(9) = "Always Lower" Then
                                diff1 = diff1 + IIf(mulresult > 0, Math.Floor(mulresult), Math.Ceiling(mulresult))
                            ElseIf ReportFilters(9) = "Always Upper" Then
                                diff1 = diff1 + IIf(mulresult > 0, Math.Ceiling(mulresult), Math.Floor(mulresult))
                            End If

                            DbRs4.MoveNext()
                        Loop


                    End If


                    ' The row is built from diff1 once all periods have been added. With All and
                    ' ReportFilters(10) at Y, every account is listed, and a zero total goes to
                    ' the debit cell at index 1.
                    If ReportFilters(6) = "All" Then

                        If ReportFilters(10) = "Y" Then

                            ListRow(0) = DbRs.Fields("name").Value

                            If diff1 > 0 Then
                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(2) = FormatAmount2(diff1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + diff1, InventorySettings.ItemPriceDecimal)
                                    diff = diff + diff1
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(2) = FormatAmount2(Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Round(diff1)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ' diff1 is rounded again for the cell and total under the same
                                    ' mode name. When diff1 is already a whole number, as it is
                                    ' when every part added to it was rounded, this step leaves it
                                    ' unchanged.
                                    ListRow(2) = FormatAmount2(Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Ceiling(diff1)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(2) = FormatAmount2(Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Floor(diff1)
                                End If

                            Else

                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(1) = FormatAmount2(diff1 * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (diff1 * -1), InventorySettings.ItemPriceDecimal)
                                    ' The signed total is added to the net, so a debit account
                                    ' lowers diff while its cell shows the positive size.
                                    diff = diff + diff1
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(1) = FormatAmount2(Math.Round(diff1 * -1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Round(diff1 * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Round(diff1)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ListRow(1) = FormatAmount2(Math.Ceiling(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Ceiling(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Ceiling(diff1)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(1) = FormatAmount2(Math.Floor(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Floor(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Floor(diff1)
                                End If

                            End If

                            ' The Tag begins with InterestSummary, ONE and the account name. It
                            ' then repeats every filter from index 3 to the end, each followed by
                            ' a semicolon, so the row keeps this run's dates, rate and options
                            ' next to the single account name.
                            Lvi = New ListViewItem(ListRow)
                            Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                            For it As Integer = 3 To ReportFilters.Count - 1
                                Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                            Next

                            MastList.Items.Add(Lvi)
                        Else

                            ' Without Y, an account whose total is exactly zero is left out of the
                            ' list and the net.
                            If diff1 <> 0 Then
                                ListRow(0) = DbRs.Fields("name").Value

                                If diff1 > 0 Then
                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(2) = FormatAmount2(diff1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + diff1, InventorySettings.ItemPriceDecimal)
                                        diff = diff + diff1
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(2) = FormatAmount2(Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Round(diff1)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(2) = FormatAmount2(Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Ceiling(diff1)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(2) = FormatAmount2(Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = FormatAmount2(Throw_Total_Footer(2) + Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Floor(diff1)
                                    End If

                                Else

                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(1) = FormatAmount2(diff1 * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (diff1 * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + diff1
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(1) = FormatAmount2(Math.Round(diff1 * -1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Round(diff1 * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Round(diff1)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(1) = FormatAmount2(Math.Ceiling(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Ceiling(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Ceiling(diff1)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(1) = FormatAmount2(Math.Floor(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Floor(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Floor(diff1)
                                    End If

                                End If

                                Lvi = New ListViewItem(ListRow)
                                Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                                For it As Integer = 3 To ReportFilters.Count - 1
                                    Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                                Next
                                MastList.Items.Add(Lvi)
                            End If
                        End If

                    ElseIf ReportFilters(6) = "Credit" Then

                        If ReportFilters(10) = "Y" Then
                            If diff1 > 0 Then

                                ListRow(0) = DbRs.Fields("name").Value

                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(1) = FormatAmount2(diff1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + diff1, InventorySettings.ItemPriceDecimal)
                                    diff = diff + diff1
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(1) = FormatAmount2(Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Round(diff1)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ListRow(1) = FormatAmount2(Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Ceiling(diff1)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(1) = FormatAmount2(Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Floor(diff1)
                                End If

                                Lvi = New ListViewItem(ListRow)
                                Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                                For it As Integer = 3 To ReportFilters.Count - 1
                                    Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                                Next
                                MastList.Items.Add(Lvi)

                            End If

                        Else
                            If diff1 <> 0 Then
                                If diff1 > 0 Then

                                    ListRow(0) = DbRs.Fields("name").Value

                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(1) = FormatAmount2(diff1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + diff1, InventorySettings.ItemPriceDecimal)
                                        diff = diff + diff1
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(1) = FormatAmount2(Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Round(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Round(diff1)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(1) = FormatAmount2(Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Ceiling(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Ceiling(diff1)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(1) = FormatAmount2(Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + Math.Floor(diff1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Floor(diff1)
                                    End If

                                    Lvi = New ListViewItem(ListRow)
                                    Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                                    For it As Integer = 3 To ReportFilters.Count - 1
                                        Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                                    Next
                                    MastList.Items.Add(Lvi)

                                End If
                            End If
                        End If

                    ElseIf ReportFilters(6) = "Debit" Then

                        If ReportFilters(10) = "Y" Then
                            If diff1 < 0 Then

                                ListRow(0) = DbRs.Fields("name").Value

                                If ReportFilters(9) = "Not Reqd" Then
                                    ListRow(1) = FormatAmount2(diff1 * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (diff1 * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + diff1
                                ElseIf ReportFilters(9) = "Automatic" Then
                                    ListRow(1) = FormatAmount2(Math.Round(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Round(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Round(diff1)
                                ElseIf ReportFilters(9) = "Always Lower" Then
                                    ListRow(1) = FormatAmount2(Math.Ceiling(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Ceiling(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Ceiling(diff1)
                                ElseIf ReportFilters(9) = "Always Upper" Then
                                    ListRow(1) = FormatAmount2(Math.Floor(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Floor(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                    diff = diff + Math.Floor(diff1)
                                End If

                                Lvi = New ListViewItem(ListRow)
                                Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                                For it As Integer = 3 To ReportFilters.Count - 1
                                    Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                                Next
                                MastList.Items.Add(Lvi)

                            End If
                        Else
                            If diff1 <> 0 Then
                                If diff1 < 0 Then

                                    ListRow(0) = DbRs.Fields("name").Value

                                    If ReportFilters(9) = "Not Reqd" Then
                                        ListRow(1) = FormatAmount2(diff1 * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (diff1 * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + diff1
                                    ElseIf ReportFilters(9) = "Automatic" Then
                                        ListRow(1) = FormatAmount2(Math.Round(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Round(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Round(diff1)
                                    ElseIf ReportFilters(9) = "Always Lower" Then
                                        ListRow(1) = FormatAmount2(Math.Ceiling(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Ceiling(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Ceiling(diff1)
                                    ElseIf ReportFilters(9) = "Always Upper" Then
                                        ListRow(1) = FormatAmount2(Math.Floor(diff1) * -1, InventorySettings.ItemPriceDecimal)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = FormatAmount2(Throw_Total_Footer(1) + (Math.Floor(diff1) * -1), InventorySettings.ItemPriceDecimal)
                                        diff = diff + Math.Floor(diff1)
                                    End If

                                    Lvi = New ListViewItem(ListRow)
                                    Lvi.Tag = "InterestSummary;ONE;" & DbRs.Fields("name").Value & ";"
                                    For it As Integer = 3 To ReportFilters.Count - 1
                                        Lvi.Tag = Lvi.Tag & ReportFilters(it) & ";"
                                    Next
                                    MastList.Items.Add(Lvi)

                                End If
                            End If
                        End If

                    End If


                    DbRs.MoveNext()
                Loop

                ' The multi-account net is written signed through curreny to Lbl_Footer4. The
                ' single account scope uses Lbl_Footer3 with a Debit or Credit word.
                Lbl_Footer4.Text = "Nett. Interest : " & curreny(diff, Label11)

            End If

            ' These lines repeat the closing state of the early refresh branch. reportAbort is
            ' left True, so the next run stops at its first check unless the caller clears the
            ' flag first. DoEvents lets the hidden progress bar repaint before the method returns.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub

End Class
