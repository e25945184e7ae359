' Builds a settlement detail report in a ListView. It first lays out columns from the report
' filters and the enabled settlement modes. It then queries the settlement table, with subqueries
' into tran1 and master1, and adds one list row per settlement record. Column layout and row
' filling use the same branch logic, so every cell index written for a row must match the header
' built before it. Running per-column totals are kept as formatted text in the caller's
' Throw_Total_Footer array, and the shared ReportOptions flags plus the ByRef ReportReload tell
' the caller when a build has finished or should be skipped.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 voucher type name, 1 series name or "--All Series--", 2
    ''' settlement mode choice, 3 the caption of the single amount column, 4 and 5 the from and to
    ''' dates, 6 the GSTIN flag, 7 the unapproved-voucher flag and 8 the paired-type flag, each flag
    ''' compared with "Y". PrgressBar is passed ByVal, but as a control reference it still updates
    ''' the caller's bar.
    ''' </summary>
    Public Sub loadSattelmentDetails_old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Cell texts for one row, reused for every record; the index order here must equal the
        ' column order built in the header phase.
        Dim Footer() As String
        Dim MastItm As ListViewItem
        ' RsLed1 holds the settlement rows being listed, while RsLed2 re-reads one series' mode
        ' flags inside the row loop.
        Dim RsLed1 As ADODB.Recordset
        Dim RsLed2 As ADODB.Recordset
        Dim sqlstring As String
        ' Index of the next cell to fill in Footer; it is reset to 0 for each row and advanced
        ' once per column written, including columns left blank.
        Dim columncount As Integer
        Dim VchFilter As String
        Dim RsSeriesConfig As ADODB.Recordset
        ' With the refresh box ticked, only the first call after the caller clears ReportReload
        ' rebuilds the report; later calls set the completion flags, hide the progress bar and
        ' return, leaving the list exactly as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            ' The same two flags are set at the normal end of the method, so a caller sees one end
            ' state whether or not a rebuild happened.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' ReportReload is ByRef, so this assignment reaches the caller; from now on a call
            ' with the refresh box ticked takes the early return above until the caller sets it
            ' back to False.
            ReportReload = True
        End If

        LableHading.Text = "Settelment Detail"

        ' Both items and columns are cleared because the column set changes with the filters and
        ' is rebuilt from nothing below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' The totals array is handed to the same helper as the header and footer labels before any
        ' row adds to it; the sums below build on whatever it then holds, treating blank entries
        ' as zero.
        StockValuationReport.ClearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        VchFilter = ""
        ' Default filter limits settlement rows to the one type code that vchTypes maps the chosen
        ' type name to; the leading "and" lets it be appended straight after the date range.
        VchFilter = " and  vchtype = " & StockValuationReport.vchTypes(ReportFilters(0)) & " "
        ' With flag 8 set, Sales and Purchase widen to the two type codes listed, replacing the
        ' single-type filter rather than adding to it; any other type name keeps the default
        ' filter.
        If ReportFilters(8) = "Y" And ReportFilters(0) = "Sales" Then
            VchFilter = " and vchtype in (3,9) "
        End If
        If ReportFilters(8) = "Y" And ReportFilters(0) = "Purchase" Then
            VchFilter = " and vchtype in (2,10) "
        End If


        ' An untitled narrow column holds the "*" marker for unapproved vouchers; it exists only
        ' when flag 7 is "Y", and the row loop reserves index 0 for it under the same test.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Left)
        End If
        ' Fixed columns, in the exact order the row loop fills them: series, date, voucher number,
        ' type short name, party and the user who added the voucher.
        MastList.Columns.Add("Series", 90, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchtype", 80, HorizontalAlignment.Left)
        ' The party column is the widest fixed column, since it carries the master name rather
        ' than a code.
        MastList.Columns.Add("Party", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By", 100, HorizontalAlignment.Left)
        ' GSTIN is optional, so every later column index shifts by one when it is present; the row
        ' loop uses the same flag to decide whether to advance.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GSTIN", 100, HorizontalAlignment.Left)
        End If
        ' Three layouts for the amount columns: every globally enabled mode when all series are
        ' chosen, the modes flagged in one series' configuration, or one column for the mode named
        ' in ReportFilters(3).
        If ReportFilters(2) = "All Settlement Mode" Then
            If ReportFilters(1) = "--All Series--" Then
                ' For all series the global VoucherSeries settings decide which modes appear; each
                ' enabled mode is headed by its caption, or by the name of its linked account when
                ' the caption is blank.
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCash Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' Cards 1 to 10 follow the same pattern in fixed order after cash; the row loop
                ' must test them in this same order or amounts would land under the wrong heading.
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard1 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard2 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard3 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard4 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard5 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard6 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard7 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard8 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard9 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard10 Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' Cheque comes after the ten cards, and the row loop writes chequeamt at the
                ' matching position.
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCheque Then
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(AppGlobals.VoucherSeries.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & AppGlobals.VoucherSeries.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' The party-debit column has no account-name fallback and always uses the fixed
                ' caption.
                If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount Then
                    MastList.Columns.Add("Amt Dr to Party", 138, HorizontalAlignment.Right)
                End If
            Else

                ' Loads the chosen series' configuration into the class field
                ' _voucherSeriesConfig; it supplies captions and account codes here and the
                ' party-debit switch again inside the row loop.
                _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), CInt(StockValuationReport.vchTypes(CStr(ReportFilters(0))))), "", 0)
                ' The series code is resolved from the series name together with the voucher type
                ' code, and b35 to b46 gate cash, cards 1 to 10 and cheque in that order.
                sqlstring = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), CInt(StockValuationReport.vchTypes(CStr(ReportFilters(0))))) & " "
                ' The new Recordset is replaced at once by the one RunSqlQueryReturn returns.
                RsSeriesConfig = New ADODB.Recordset
                RsSeriesConfig = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

                ' If the series has no configuration row, no mode columns are added at all; the
                ' row loop's matching RecordCount test then writes no mode cells either, so Amount
                ' still lines up.
                If RsSeriesConfig.RecordCount <> 0 Then

                    ' A zero flag hides the mode and any nonzero value shows it, with the same
                    ' caption or account-name fallback as the all-series branch.
                    If RsSeriesConfig.Fields("b35").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    ' Each following flag gates the next card in sequence, so b36 is card 1 and
                    ' b45 is card 10.
                    If RsSeriesConfig.Fields("b36").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b37").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b38").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b39").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b40").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b41").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b42").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b43").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b44").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If RsSeriesConfig.Fields("b45").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    ' b46 gates the cheque column, the last mode that depends on these flags.
                    If RsSeriesConfig.Fields("b46").Value <> 0 Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    ' The party-debit column follows the loaded series configuration rather than a
                    ' seriesconfig flag.
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableSettlementPartyAccount Then
                        MastList.Columns.Add("Amt Dr to Party", 139, HorizontalAlignment.Right)
                    End If

                End If

            End If

        Else
            ' Single-mode layout: the caption chosen in ReportFilters(3) becomes the column
            ' header, and the same text later picks both the SELECT column and the row branch.
            MastList.Columns.Add(ReportFilters(3), 100, HorizontalAlignment.Right)
        End If

        ' Amount is always the last column, and each row writes it last, after any mode cells.
        MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
        ' Details view is needed for the added columns and subitems to be shown as a grid.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Indices 0 to 42 are available; the widest possible row uses 22 of them, from the marker
        ' at 0 through Amount at 21.
        ReDim Footer(42)

        ' Called only after every column has been added, so it acts on the final column set under
        ' the "SattelmentDetails" key.
        Call StockValuationReport.LoadListCols("SattelmentDetails", MastList)

        ' The header shows the series filter text as chosen, including the all-series placeholder.
        Lbl_Header2.Text = "Series Name : " & ReportFilters(1)

        ' Dates follow the company date setting when it matches DateFormatTag; otherwise they show
        ' two-digit day, two-digit month and four-digit year separated by hyphens.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header3.Text = "From : " & StockValuationReport.Date2BillDate(CDate(ReportFilters(4))) & " To : " & StockValuationReport.Date2BillDate(CDate(ReportFilters(5)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
        End If

        ' The SELECT lists only the amount columns the current layout can show, so the row loop
        ' must read only those fields; others are not in the recordset.
        sqlstring = "select seriescode,dated,vchtype,vchcode,partyacc,"

        If ReportFilters(2) = "All Settlement Mode" Then
            ' The all-modes layout fetches every mode amount, because which of them are shown is
            ' decided later from configuration.
            sqlstring = sqlstring & "cashamt,card1amt,card2amt,card3amt,card4amt,card5amt,card6amt,card7amt,card8amt,card9amt,card10amt,chequeamt,partyamt  "
        Else
            ' Each caption maps to one amount column; the text must match the captions offered to
            ' the user exactly, since only these strings add a column here.
            If ReportFilters(3) = "Cash Amt" Then
                sqlstring = sqlstring & "cashamt  "
            ElseIf ReportFilters(3) = "Card1 Amt" Then
                sqlstring = sqlstring & "card1amt  "
            ElseIf ReportFilters(3) = "Card2 Amt" Then
                sqlstring = sqlstring & "card2amt  "
            ElseIf ReportFilters(3) = "Card3 Amt" Then
                sqlstring = sqlstring & "card3amt  "
            ElseIf ReportFilters(3) = "Card4 Amt" Then
                sqlstring = sqlstring & "card4amt  "
            ElseIf ReportFilters(3) = "Card5 Amt" Then
                sqlstring = sqlstring & "card5amt  "
            ElseIf ReportFilters(3) = "Card6 Amt" Then
                sqlstring = sqlstring & "card6amt  "
            ElseIf ReportFilters(3) = "Card7 Amt" Then
                sqlstring = sqlstring & "card7amt  "
            ElseIf ReportFilters(3) = "Card8 Amt" Then
                sqlstring = sqlstring & "card8amt  "
            ElseIf ReportFilters(3) = "Card9 Amt" Then
                sqlstring = sqlstring & "card9amt  "
            ElseIf ReportFilters(3) = "Card10 Amt" Then
                sqlstring = sqlstring & "card10amt  "
            ElseIf ReportFilters(3) = "Cheque Amt" Then
                sqlstring = sqlstring & "chequeamt  "
            ElseIf ReportFilters(3) = "Amt Dr to Party" Then
                sqlstring = sqlstring & "partyamt  "

            End If

        End If
        ' Amount and voucher number come from tran1 matched on both type and code, while the
        ' approval flag and user name are matched on voucher code alone.
        sqlstring = sqlstring & " ,(select amount from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as amount "
        sqlstring = sqlstring & " ,(select v40 from tran1 where vchcode=settlement.vchcode ) as Vchaproval "
        ' Party name and GSTIN come from master1 through partyacc and the series name through
        ' seriescode; a missing master row yields NULL, which the loop guards for party and GSTIN.
        sqlstring = sqlstring & " ,(select name from master1 where code=settlement.partyacc ) as partyname "
        sqlstring = sqlstring & " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
        sqlstring = sqlstring & " ,(select vchno from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as vchno "
        sqlstring = sqlstring & " ,(select t10 from master1 where code=settlement.partyacc ) as gstin "
        sqlstring = sqlstring & " ,(select UserName from tran1 where vchcode = settlement.vchcode) as usname "
        sqlstring = sqlstring & " from settlement  where "
        ' Both date bounds are inclusive; VchFilter follows directly, which is why it begins with
        ' "and".
        sqlstring = sqlstring & "  dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(5)), 0, False) & VchFilter
        ' Without flag 7 only vouchers whose tran1.v40 is nonzero are listed, so no unapproved
        ' voucher reaches the loop and there is no marker column.
        If ReportFilters(7) <> "Y" Then
            sqlstring = sqlstring & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If

        ' All series adds no series restriction; otherwise the code is resolved from name and type
        ' exactly as in the per-series header branch.
        If ReportFilters(1) = "--All Series--" Then
            sqlstring = sqlstring & "  "
        Else
            sqlstring = sqlstring & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), CInt(StockValuationReport.vchTypes(CStr(ReportFilters(0))))) & " "
        End If
        ' Rows come in date order, with ties ordered by voucher code.
        sqlstring = sqlstring & " order by dated,vchcode"
        RsLed1 = New ADODB.Recordset
        RsLed1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

        ' ProgressCounter is not declared in this method; it starts at 1 so the first record
        ' already counts as processed.
        columncount = 1
        ProgressCounter = 1

        While Not RsLed1.EOF

            ' reportAbort is tested once per record; on abort the method returns at once, keeping
            ' rows already added and skipping the footer note, the completion flags and the hiding
            ' of the progress bar.
            If StockValuationReport.ReportOptions.reportAbort = True Then
                Exit Sub
            End If


            ' Share of records handled so far: with 3 records the bar shows 33, 67 and 100, as
            ' CInt rounds 33.33 down and 66.67 up.
            PrgressBar.Value = CInt((ProgressCounter / RsLed1.RecordCount) * 100)

            ProgressCounter = ProgressCounter + 1

            ' Clearing is needed because Footer is reused: a NULL party, user or GSTIN leaves its
            ' cell untouched and would otherwise keep the previous row's text. Indices 0 to 26
            ' cover the at most 22 cells a row uses.
            Footer(0) = ""
            Footer(1) = ""
            Footer(2) = ""
            Footer(3) = ""
            Footer(4) = ""
            Footer(5) = ""
            Footer(6) = ""
            Footer(7) = ""
            Footer(8) = ""
            Footer(9) = ""
            Footer(10) = ""
            Footer(11) = ""
            Footer(12) = ""
            Footer(13) = ""
            Footer(14) = ""
            Footer(15) = ""
            Footer(16) = ""
            Footer(17) = ""
            Footer(18) = ""
            Footer(19) = ""
            Footer(20) = ""
            Footer(21) = ""
            Footer(22) = ""
            Footer(23) = ""
            Footer(24) = ""
            Footer(25) = ""
            Footer(26) = ""

            ' The index restarts at 0 so each row is laid out from the first column.
            columncount = 0

            If ReportFilters(7) = "Y" Then
                ' The marker is set when tran1.v40 is zero, which the footer note ties to
                ' unapproved vouchers; the index advances either way so the series name stays in
                ' column 1.
                If RsLed1.Fields("Vchaproval").Value = 0 Then
                    Footer(columncount) = "*"
                End If
                columncount = columncount + 1
            End If


            ' Series name is written without a NULL test, unlike party, user and GSTIN below.
            Footer(columncount) = RsLed1.Fields("seriesname").Value
            columncount = columncount + 1
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Footer(columncount) = StockValuationReport.Date2BillDate(CDate(RsLed1.Fields("dated").Value))
            Else
                Footer(columncount) = Format((RsLed1.Fields("dated").Value), "dd-MM-yyyy")
            End If
            columncount = columncount + 1
            ' The voucher number is trimmed, and the numeric type code is shown as its short name
            ' from master data.
            Footer(columncount) = Trim(RsLed1.Fields("vchno").Value)
            columncount = columncount + 1
            Footer(columncount) = AppGlobals.MasterData.Vchtype2ShortName(CLng(RsLed1.Fields("Vchtype").Value))
            columncount = columncount + 1
            ' A NULL party or user leaves the cell blank, as cleared above, but the index still
            ' advances so later cells stay under their own headings.
            If Not IsDBNull(RsLed1.Fields("partyname").Value) Then
                Footer(columncount) = RsLed1.Fields("partyname").Value
            End If
            columncount = columncount + 1
            If Not IsDBNull(RsLed1.Fields("usname").Value) Then
                Footer(columncount) = RsLed1.Fields("usname").Value
            End If
            columncount = columncount + 1
            ' Same GSTIN flag as the header, so the index advances only when that column exists.
            If ReportFilters(6) = "Y" Then
                If Not IsDBNull(RsLed1.Fields("gstin").Value) Then
                    Footer(columncount) = RsLed1.Fields("gstin").Value
                End If
                columncount = columncount + 1
            End If
            ' Each branch here mirrors the header branch, testing the same settings in the same
            ' order so every amount lands under its own heading.
            If ReportFilters(2) = "All Settlement Mode" Then
                If ReportFilters(1) = "--All Series--" Then

                    ' The cell uses the configured currency decimals, while the running total is
                    ' always formatted to 2 decimals.
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCash Then
                        Footer(columncount) = NumberToWords.FormatAmount((RsLed1.Fields("cashamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ' Totals are indexed by column position, so one slot gathers one column
                        ' across all rows; a blank slot starts at 0. The total is kept as text and
                        ' parsed back with CDbl: a held total of 150 plus a cash amount of 25.5
                        ' gives 175.5, formatted to 2 decimals.
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("cashamt").Value), 2)
                        columncount = columncount + 1
                    End If
                    ' Card 1 to card 10 and cheque repeat the cash steps with their own field,
                    ' each only when the header added its column.
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard1 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card1amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card1amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard2 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card2amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card2amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard3 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card3amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card3amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard4 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card4amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card4amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard5 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card5amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card5amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard6 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card6amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card6amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard7 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card7amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card7amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard8 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card8amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card8amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard9 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card9amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card9amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCard10 Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card10amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card10amt").Value), 2)
                        columncount = columncount + 1
                    End If
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableCheque Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("chequeamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("chequeamt").Value), 2)
                        columncount = columncount + 1
                    End If
                    ' The party-debit cell follows the global switch, matching the all-series
                    ' header.
                    If AppGlobals.VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount Then
                        Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("partyamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                            Throw_Total_Footer(columncount) = 0
                        End If
                        Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("partyamt").Value), 2)
                        columncount = columncount + 1
                    End If
                Else
                    ' The series flags are queried again for each record with the same statement
                    ' the header used, so the same modes are written for every row.
                    sqlstring = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), CInt(StockValuationReport.vchTypes(CStr(ReportFilters(0))))) & " "
                    RsLed2 = New ADODB.Recordset
                    RsLed2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(sqlstring, 1)

                    ' No configuration row means no mode cells, matching a header that added no
                    ' mode columns.
                    If RsLed2.RecordCount <> 0 Then


                        ' b35 to b46 map to cash, cards 1 to 10 and cheque in the same order as in
                        ' the header.
                        If RsLed2.Fields("b35").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("cashamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("cashamt").Value), 2)
                            columncount = columncount + 1
                        End If
                        ' Each flag that passes writes its amount and adds it to that column's
                        ' total, exactly as in the all-series branch.
                        If RsLed2.Fields("b36").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card1amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card1amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b37").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card2amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card2amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b38").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card3amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card3amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b39").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card4amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card4amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b40").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card5amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card5amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b41").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card6amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card6amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b42").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card7amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card7amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b43").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card8amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card8amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b44").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card9amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card9amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b45").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card10amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card10amt").Value), 2)
                            columncount = columncount + 1
                        End If
                        If RsLed2.Fields("b46").Value <> 0 Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("chequeamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("chequeamt").Value), 2)
                            columncount = columncount + 1
                        End If

                        ' This cell depends on the field loaded during the header phase, so the
                        ' header code must run before this loop.
                        If _voucherSeriesConfig.udtConfigEnaSettle.EnableSettlementPartyAccount Then
                            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("partyamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                                Throw_Total_Footer(columncount) = 0
                            End If
                            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("partyamt").Value), 2)
                            columncount = columncount + 1
                        End If
                    End If

                End If
            Else
                ' Single-mode branch: exactly one amount cell, chosen by the same caption text as
                ' the SELECT; a caption matching none of these writes no cell here.
                If ReportFilters(3) = "Cash Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("cashamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("cashamt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card1 Amt" Then
                    ' Each caption reads only the one amount field the SELECT fetched for it.
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card1amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card1amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card2 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card2amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card2amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card3 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card3amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card3amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card4 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card4amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card4amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card5 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card5amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card5amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card6 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card6amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card6amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card7 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card7amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card7amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card8 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card8amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card8amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card9 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card9amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card9amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Card10 Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("card10amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("card10amt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Cheque Amt" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("chequeamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("chequeamt").Value), 2)
                    columncount = columncount + 1
                ElseIf ReportFilters(3) = "Amt Dr to Party" Then
                    Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("partyamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                        Throw_Total_Footer(columncount) = 0
                    End If
                    Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("partyamt").Value), 2)
                    columncount = columncount + 1
                End If

            End If

            ' Amount is the voucher total from tran1, written after all mode cells and summed into
            ' its own slot like them.
            Footer(columncount) = NumberToWords.FormatAmount(RsLed1.Fields("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(columncount))) = 0 Then
                Throw_Total_Footer(columncount) = 0
            End If
            Throw_Total_Footer(columncount) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(columncount)) + CDbl(RsLed1.Fields("amount").Value), 2)
            columncount = columncount + 1

            ' The row is built from Footer as it stands after this record, with cell 0 as the item
            ' text and the rest as subitems.
            MastItm = New ListViewItem(Footer)
            ' The tag joins voucher code, series code and type with semicolons plus a trailing
            ' one; codes 120, 7 and 3 give "120;7;3;", so the voucher's keys travel with the row.
            MastItm.Tag = RsLed1.Fields("vchcode").Value & ";" & RsLed1.Fields("seriescode").Value & ";" & RsLed1.Fields("vchtype").Value & ";"

            ' Unapproved rows are coloured maroon only when the marker column is on, matching the
            ' colour of the footer note.
            If ReportFilters(7) = "Y" And RsLed1.Fields("Vchaproval").Value = 0 Then
                MastItm.ForeColor = Color.Maroon
            End If

            MastList.Items.Add(MastItm)
            ' Moving on only after the row is added means an abort return leaves the cursor on a
            ' record that was not listed.
            RsLed1.MoveNext()
        End While
        ' The footer note explains the marker and is shown only when the marker column exists.
        If ReportFilters(7) = "Y" Then
            Lbl_Footer1.Text = "* For Unapproved Vouchers"
            Lbl_Footer1.ForeColor = Color.Maroon
        End If
        ' Both flags are set on completion as well as in the early-return path, so callers see the
        ' same end state either way.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        ' DoEvents lets the form repaint the hidden bar and the filled list before control returns
        ' to the caller.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
