' Builds a per-user settlement summary in a ListView for one voucher type and date range, with one
' row per series and user. It first sets up the columns: the settlement types switched on in the
' loaded voucher series settings, or for a single series the flags read from its seriesconfig row.
' It then runs one grouped SQL query over settlement joined to tran1. It fills each row's cells in
' the same column order and adds each amount to a running footer total. Every row is tagged with a
' semicolon-separated string made from the filters and the row's series and user. The
' ReportOptions flags tmpentercnt and reportAbort, the ProgressCounter member and the
' VoucherSeries configuration are shared state that this routine both reads and sets.
Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Math


Partial Public Class AccRepModule

    ''' <summary>
    ''' The ReportFilters positions read here are: 0 voucher type name, 1 series name or "--All
    ''' Series--", 2 and 3 from and to dates, 4 "Y" to show a bill count, 5 "Y" to skip the
    ''' tran1.v40 condition, 6 "ONE" to limit to one user, 7 that user name, and 8 "Y" to widen the
    ''' voucher types. ReportReload is ByRef so that the caller keeps the True this routine sets.
    ''' Throw_Total_Footer is indexed by column position.
    ''' </summary>
    Public Sub loadSattelmentSummaryUser_old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)

        ' A second call with the refresh box ticked, made after ReportReload was already set True
        ' by an earlier call, does not rebuild the report. It only runs the same end-of-report
        ' steps as the normal path and leaves the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then

            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is set before any work is done, so the next call with RefreshReport
            ' ticked takes the early exit above.
            ReportReload = True
            LableHading.Text = "Settelment Detail (User Wise)"
            ' Both items and columns are cleared because the column set is rebuilt from the
            ' settings on every load. A column count left over from an earlier report would
            ' misalign the cells.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call AssignRH(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        End If


        Dim VchFilter As String
        VchFilter = ""
        ' By default the report covers only the single voucher type code mapped from the type name
        ' in filter 0.
        VchFilter = " and  s.vchtype = " & VoucherTypeCode(ReportFilters.Item(0)) & " "
        ' Filter 8 replaces the single code with a fixed pair of codes, but only when the type
        ' name is exactly "Sales" or "Purchase". For any other name the flag has no effect.
        If ReportFilters.Item(8) = "Y" And ReportFilters.Item(0) = "Sales" Then
            VchFilter = " and s.vchtype in (3,9) "
        End If

        If ReportFilters.Item(8) = "Y" And ReportFilters.Item(0) = "Purchase" Then
            VchFilter = " and s.vchtype in (2,10) "
        End If

        ' Column building has two branches that must match the row-filling branches further down
        ' field for field. Every header added here has a cell written at the same position later,
        ' and adding or reordering a column on one side only would shift every following value and
        ' footer total.
        If ReportFilters.Item(1) = "--All Series--" Then
            MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)
            MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
            End If
            ' In the all-series branch the settlement columns come from whatever VoucherSeries
            ' already holds; nothing is reloaded for this case. Each enabled type gets a
            ' right-aligned column titled by its caption, or by its account's master name when the
            ' caption is empty, with a leading space either way.
            If VoucherSeries.udtConfigEnaSettle.EnableCash = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCash = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard1 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard1 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard2 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard2 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard3 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard3 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard4 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard4 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard5 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard5 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard6 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard6 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard7 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard7 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard8 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard8 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard9 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard9 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCard10 = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCard10 = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                End If
            End If
            If VoucherSeries.udtConfigEnaSettle.EnableCheque = True Then
                If VoucherSeries.udtConfigEnaSettle.CaptionCheque = "" Then
                    MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                End If
            End If
            ' The party amount column has no caption lookup and always gets the fixed title.
            If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                MastList.Columns.Add("Amt Dr to Party", 138, HorizontalAlignment.Right)
            End If
        Else
            ' For a named series, VoucherSeries is replaced with that series' configuration,
            ' looked up by series name and voucher type code. This changes shared state that later
            ' reports in the all-series branch will read.
            VoucherSeries = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(1), VoucherTypeCode(ReportFilters.Item(0))), "", 0)
            Dim rscheckconfig As Recordset, SqlConfig As String

            ' b35 to b46 switch the columns for this series in a fixed order: b35 cash, b36 to b45
            ' cards 1 to 10, and b46 cheque. Only their non-zero test is used here, while the
            ' captions and accounts still come from VoucherSeries.
            SqlConfig = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), VoucherTypeCode(ReportFilters.Item(0))) & " "
            rscheckconfig = New ADODB.Recordset
            rscheckconfig = QueryExecutor.RunSqlQueryReturn(SqlConfig, 1)

            ' If the series has no seriesconfig row, no columns at all are added. The rows below
            ' are still added, though their cells stay empty.
            If rscheckconfig.RecordCount <> 0 Then
                MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)
                MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)

                If ReportFilters.Item(4) = "Y" Then
                    MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
                End If

                If rscheckconfig.Fields("b35").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b36").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b37").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b38").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b39").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b40").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b41").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b42").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b43").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b44").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b45").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If rscheckconfig.Fields("b46").Value <> 0 Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add(" " & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add(" " & VoucherSeries.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' Unlike the other settlement types, the party column is switched by the
                ' VoucherSeries flag rather than a seriesconfig field. Its width is 139 here
                ' against 138 in the all-series branch.
                If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                    MastList.Columns.Add("Amt Dr to Party", 139, HorizontalAlignment.Right)
                End If
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Header 2 shows the raw filter text, so in the all-series case it reads "Series Name :
        ' --All Series--".
        Lbl_Header2.Text = "Series Name : " & ReportFilters.Item(1)
        ' Dates use the shared report formatter only when the company date type equals
        ' DateFormatTag; otherwise they use a fixed day-month-year pattern.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & FormatReportDate(CDate(ReportFilters.Item(2))) & " To : " & FormatReportDate(CDate(ReportFilters.Item(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If

        ' The array has 21 slots, indexes 0 to 20. The widest row uses 16 of them: series, user,
        ' bill count, cash, ten cards, cheque and party.
        Dim pFields(20) As String
        ' Saved header settings are applied only after every column exists, so they act on the
        ' final column set.
        Call AssignColumnHeaderSettings("SattelmentSummary", MastList)

        Dim Sql As String
        Sql = "select "

        ' Each result row sums every settlement amount column, whether or not it is displayed. The
        ' loop below picks out only the enabled ones.
        Sql = Sql & " s.seriescode,count(s.vchcode) as totalbil,sum(s.cashamt) as cash,sum(s.card1amt) as card1,sum(s.card2amt) as card2,sum(s.card3amt) as card3 "
        Sql = Sql & " ,sum(s.card4amt) as card4,sum(s.card5amt) as card5,sum(s.card6amt) as card6,sum(s.card7amt) as card7,sum(s.card8amt) as card8,sum(s.card9amt) as card9 "
        ' The series name comes from a correlated lookup in master1 on the series code, not from a
        ' join, so a series with no master1 row yields a NULL seriesname.
        Sql = Sql & " ,sum(s.card10amt) as card10,sum(s.chequeamt) as cheque,sum(s.partyamt) as party,(select name from master1 where code=s.seriescode ) as seriesname "
        Sql = Sql & ",tran1.username "
        Sql = Sql & " from settlement as s  "
        ' The left join keeps settlement rows with no tran1 voucher, but the tran1 conditions
        ' added below fail on their NULL columns. Whenever either of those conditions is added,
        ' such rows drop out.
        Sql = Sql & " left join tran1 on tran1.vchcode = s.vchcode"
        Sql = Sql & " where  "
        ' Both date bounds are inclusive. VchFilter already starts with " and ", so it can be
        ' appended straight after the date range.
        Sql = Sql & " s.dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and s.dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & VchFilter

        ' The v40 condition applies unless filter 5 is exactly "Y".
        If ReportFilters.Item(5) <> "Y" Then
            Sql = Sql & " and tran1.v40 <> 0"
        End If

        If ReportFilters.Item(6) = "ONE" Then
            ' Doubling each single quote keeps a user name such as O'Neil inside the SQL string
            ' literal.
            Sql = Sql & " and tran1.username = '" & Replace(CStr(ReportFilters.Item(7)), "'", "''") & "'"
        End If

        If ReportFilters.Item(1) = "--All Series--" Then
            ' Nothing is added for all series, so every series code in the date range is grouped.
            Sql = Sql & "  "
        Else
            Sql = Sql & " and s.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), VoucherTypeCode(ReportFilters.Item(0))) & " "
        End If
        ' Grouping by series and user gives one row per pair, and ordering by user keeps one
        ' user's series together. Within one user the series order is not fixed.
        Sql = Sql & " group by s.seriescode,tran1.username order by tran1.username"
        Dim RsResult As ADODB.Recordset
        RsResult = New ADODB.Recordset

        RsResult = QueryExecutor.RunSqlQueryReturn(Sql, 1)
        ' ProgressCounter is not declared in this routine, so its value carries over between
        ' calls. It is reset to 1 here before the first row.
        ProgressCounter = 1
        Dim Itmloop As Integer
        Itmloop = 0
        Dim lvItm As ListViewItem

        Do While Not RsResult.EOF
            ' The abort flag is checked before each row. This routine itself sets reportAbort to
            ' True only at its exits, so rows load only if something else has cleared the flag. An
            ' abort leaves the rows added so far in place and the progress bar visible.
            If ReportOptions.reportAbort Then Exit Sub
            ' The counter starts at 1 and is taken before being bumped, so with 4 records the bar
            ' reads 25, 50, 75, then 100 on the last row.
            PrgressBar.Value = (ProgressCounter / RsResult.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' pFields is reused for every row. It is blanked so that a shorter row cannot carry
            ' over cells from the previous one.
            pFields(0) = ""
            pFields(1) = ""
            pFields(2) = ""
            pFields(3) = ""
            pFields(4) = ""
            pFields(5) = ""
            pFields(6) = ""
            pFields(7) = ""
            pFields(8) = ""
            pFields(9) = ""
            pFields(10) = ""
            pFields(11) = ""
            pFields(12) = ""
            pFields(13) = ""
            pFields(14) = ""
            pFields(15) = ""
            pFields(16) = ""
            pFields(17) = ""
            pFields(18) = ""
            pFields(19) = ""
            pFields(20) = ""

            ' Itmloop is both the cell index and the footer index. Each enabled column bumps it
            ' once, so cell n and footer n always belong to column n.
            Itmloop = 0
            If ReportFilters.Item(1) = "--All Series--" Then

                pFields(Itmloop) = RsResult.Fields("seriesname").Value
                Itmloop = Itmloop + 1
                ' Appending "" turns a NULL user name, such as from a settlement row without a
                ' tran1 match, into an empty cell.
                pFields(Itmloop) = RsResult.Fields("username").Value & ""
                Itmloop = Itmloop + 1

                If ReportFilters.Item(4) = "Y" Then
                    ' The bill count is the raw COUNT value with no amount formatting, unlike the
                    ' money cells.
                    pFields(Itmloop) = RsResult.Fields("totalbil").Value
                    ' A footer slot that is empty or only spaces is seeded with 0 first, so that
                    ' the CDbl below gets a number. Slots already holding a total keep adding up.
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    ' Footer totals are stored back as strings formatted with 2 decimals, whatever
                    ' the currency decimal setting. For example, a blank slot becomes 0, and
                    ' adding bill counts of 12 then 5 leaves it at 17 with two decimals.
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("totalbil").Value), 2)
                    Itmloop = Itmloop + 1
                End If

                ' Money cells use the configured currency decimal places, while the running totals
                ' beside them use 2. This block repeats the same cell-then-footer pattern for each
                ' enabled settlement type, in the header order.
                If VoucherSeries.udtConfigEnaSettle.EnableCash = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("cash").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("cash").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard1 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card1").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard2 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card2").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card2").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard3 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card3").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card3").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard4 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card4").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card4").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard5 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card5").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card5").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard6 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card6").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card6").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard7 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card7").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card7").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard8 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card8").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card8").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard9 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card9").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card9").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard10 = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card10").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card10").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCheque = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("cheque").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("cheque").Value), 2)
                    Itmloop = Itmloop + 1
                End If
                ' The party amount is the last optional column, matching its place in the header
                ' list.
                If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                    pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("party").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                        Throw_Total_Footer(Itmloop) = 0
                    End If
                    Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("party").Value), 2)
                    Itmloop = Itmloop + 1
                End If
            Else
                ' For a single series, the seriesconfig flags are queried again on every result
                ' row. The flags match the header query because the series code used in both comes
                ' from the same filters.
                Dim rscheckconfig As Recordset
                Dim SqlConfig As String

                SqlConfig = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), VoucherTypeCode(ReportFilters.Item(0))) & " "
                rscheckconfig = New ADODB.Recordset
                rscheckconfig = QueryExecutor.RunSqlQueryReturn(SqlConfig, 1)

                ' With no config row nothing is written, so the row keeps all 21 blank cells but
                ' is still added and tagged below.
                If rscheckconfig.RecordCount <> 0 Then

                    pFields(Itmloop) = RsResult.Fields("seriesname").Value
                    Itmloop = Itmloop + 1
                    pFields(Itmloop) = RsResult.Fields("username").Value & ""
                    Itmloop = Itmloop + 1

                    If ReportFilters.Item(4) = "Y" Then
                        pFields(Itmloop) = RsResult.Fields("totalbil").Value
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("totalbil").Value), 2)
                        Itmloop = Itmloop + 1
                    End If

                    ' The b-field checks here must stay in the same order as the header block: b35
                    ' cash, b36 to b45 cards 1 to 10, and b46 cheque.
                    If rscheckconfig.Fields("b35").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("cash").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("cash").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b36").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card1").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b37").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card2").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card2").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b38").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card3").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card3").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b39").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card4").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card4").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b40").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card5").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card5").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b41").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card6").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card6").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b42").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card7").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card7").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b43").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card8").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card8").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b44").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card9").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card9").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b45").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("card10").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("card10").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    If rscheckconfig.Fields("b46").Value <> 0 Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("cheque").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("cheque").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                    ' As in the header block, the party cell depends on VoucherSeries and not on a
                    ' seriesconfig field.
                    If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                        pFields(Itmloop) = FormatAmount(CDbl(RsResult.Fields("party").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(Itmloop))) = 0 Then
                            Throw_Total_Footer(Itmloop) = 0
                        End If
                        Throw_Total_Footer(Itmloop) = FormatAmount(CDbl(Throw_Total_Footer(Itmloop)) + CDbl(RsResult.Fields("party").Value), 2)
                        Itmloop = Itmloop + 1
                    End If
                End If

            End If
            ' The item is built from all 21 entries of pFields, so trailing empty strings become
            ' extra subitems beyond the visible columns.
            lvItm = New ListViewItem(pFields)
            ' The tag joins ten values with semicolons and ends with one. The sixth filter slot is
            ' written as the fixed text "ONE", and the row's own user name follows it. Filter 7,
            ' the user name typed in the filter, is still carried after that.
            lvItm.Tag = "SattelmentDetailsUser;" & ReportFilters.Item(0) & ";" & RsResult.Fields("seriesname").Value & ";" & ReportFilters.Item(2) & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "ONE" & ";" & RsResult.Fields("Username").Value & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
            MastList.Items.Add(lvItm)

            ' Without MoveNext the loop would add the same row forever.
            RsResult.MoveNext()
        Loop
        ' The routine ends by setting both shared flags, hiding the progress bar and pumping the
        ' message queue, just as the early refresh exit does.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
