' Builds a settlement-detail report filtered by user and shows it in a ListView. It lays out
' columns from the filter list, fills the header labels and builds one SQL query over the
' settlement table joined to tran1. Each returned row then becomes a list item, and its amounts
' are added into per-column footer totals. ReportFilters is read by position: 0 is the voucher
' type name, 1 the series, 2 and 3 the settlement mode, 4 and 5 the date range, 6 the tax-ID
' toggle, 7 the unapproved toggle, 8 and 9 the user scope and name, and 10 the paired-type toggle.
' Because of this, columns, query fields and row cells must be added in the same order. Layout
' choices made early (Col_Flag, gstin_col) are reused when filling cells, and the ReportOptions
' flags and the ByRef ReportReload coordinate re-entry and cancellation with the caller.
Partial Public Class AccRepModule

    Public Sub LoadSattelmentDetailsUser(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Row counter for the progress bar. It starts at 1 and is incremented after each
        ' percentage is computed, so the last row reaches exactly 100.
        Dim ro As Long
        ' Holds one row's cell texts, where the index equals the column position. The whole array
        ' is handed to the ListViewItem constructor, so each slot becomes a subitem in order.
        Dim ReportText() As String
        Dim ListItm As ListViewItem
        ' Running column index while a row is filled. It advances after each cell whether or not
        ' that cell got a value, so later values stay under their own headers.
        Dim SNo As Integer

        Dim RSet As ADODB.Recordset

        Dim Str_Party As String
        Dim Max_Col As Integer
        ' One flag per settlement mode, set in the header pass: 0 is cash, 1 to 10 are the card
        ' slots in order, and 11 is cheque. In "All Settlement Mode" the row loop reads the same
        ' flags to decide which amount cells to emit, which keeps cells aligned with headers.
        Dim Col_Flag() As Boolean
        Dim SqlTmp As String

        ' Name of the master1 column that holds the party's tax ID. It is spliced into a subselect
        ' of the query, so it must hold a column name on every run.
        Dim gstin_col As String

        ' Re-entry guard. Once an earlier call has set ReportReload to True, a call made while
        ' RefreshReport is ticked rebuilds nothing. It only sets the same shared flags and hides
        ' the progress bar as the normal end does, and the list keeps whatever the earlier build
        ' put in it.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before any work so that the next call with RefreshReport ticked stops at the guard
        ' above. ReportReload is passed ByRef, so the caller's own variable changes.
        ReportReload = True
        SqlTmp = ""
        ' Default voucher-type condition: vchtype equal to the code G_VchType returns for the type
        ' name in filter 0. The leading " and " lets it be appended straight after the date range
        ' in the WHERE clause.
        SqlTmp = " and  s.vchtype = " & G_VchType(ReportFilters.Item(0)) & " "

        ' With filter 10 set to "Y", Sales widens to a fixed pair of vchtype codes. The pair
        ' replaces the single-type condition instead of adding to it.
        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(0) = "Sales" Then
            SqlTmp = " and s.vchtype in (3,9 ) "
        End If

        ' Same widening for Purchase with its own pair of codes. Any other type name keeps the
        ' single-type condition even when filter 10 is "Y".
        If ReportFilters.Item(10) = "Y" And ReportFilters.Item(0) = "Purchase" Then
            SqlTmp = " and s.vchtype in (2,10 ) "
        End If

        LableHading.Text = "Settelment Detail (User Wise)"
        ' Both items and columns are cleared because the column set changes from run to run with
        ' the filters. Columns left over from a previous run would shift every cell.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' ClearLables also receives Throw_Total_Footer. The row loop treats a blank footer entry
        ' as zero, so totals from a previous run must not survive into this one.
        Call ClearLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' With scope "ALL" the header shows the scope word itself, as "User : ALL". Otherwise it
        ' shows the user name from filter 9, the same value used later in the query's UserName
        ' condition.
        If ReportFilters.Item(8) = "ALL" Then
            Lbl_Header4.Text = "User : " & ReportFilters.Item(8)
        Else
            Lbl_Header4.Text = "User : " & ReportFilters.Item(9)
        End If

        ' A narrow unlabelled first column is added only when unapproved vouchers are included. It
        ' holds the "*" marker, and its presence shifts every later cell index by one.
        If ReportFilters.Item(7) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Left)
        End If
        ' These six columns match, in order, the first six cells written for every row: series
        ' name, date, voucher number, short type name, party name and user.
        MastList.Columns.Add("Series", 90, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Vchtype", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Party", 330, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By", 100, HorizontalAlignment.Left)

        ' The tax-ID column is optional, and its header follows the company settings. The
        ' universal date type gives PAN; otherwise the header is GST, or TIN/TRN when the GST type
        ' is "VAT".
        If ReportFilters.Item(6) = "Y" Then

            If ReportOptions.Comp_CompanyDateType = UNIVERSAL_DATE Then
                MastList.Columns.Add("PAN No.", 100, HorizontalAlignment.Left)
                gstin_col = " T12 "

            Else
                If ReportOptions.Comp_GSTType <> "VAT" Then
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                    gstin_col = " T10 "
                Else
                    MastList.Columns.Add("TIN/TRN", 100, HorizontalAlignment.Left)
                    gstin_col = " T15 "
                End If


            End If
        End If

        ' gstin_col is set again outside the filter-6 toggle because the query always contains the
        ' gstin subselect. Without this step, a run with the toggle off would put an empty column
        ' name into the SQL. The mapping matches the one above: T12, T10 or T15.
        If ReportOptions.Comp_CompanyDateType = UNIVERSAL_DATE Then
            gstin_col = " T12 "
        Else
            If ReportOptions.Comp_GSTType <> "VAT" Then
                gstin_col = " T10 "
            Else
                gstin_col = " T15 "
            End If
        End If


        ' Party Amt always comes before the settlement-mode columns. This matches the row loop,
        ' which writes partyamt right after the identity cells.
        MastList.Columns.Add("Party Amt", 139, HorizontalAlignment.Right)

        ' Gives fourteen flags, all False, so any mode not switched on below gets neither a column
        ' nor a cell.
        ReDim Col_Flag(13)

        Max_Col = 0
        ' There are two layouts. "All Settlement Mode" may add a column for every mode, while any
        ' other value adds at most the single mode named in filter 3.
        If ReportFilters(2) = "All Settlement Mode" Then
            ' Without a specific series there is no series configuration to consult. All twelve
            ' mode columns therefore get fixed names and every used flag is set.
            If ReportFilters.Item(1) = "--All Series--" Then
                MastList.Columns.Add("Cash Amt", 138, HorizontalAlignment.Right)
                Col_Flag(0) = True
                MastList.Columns.Add("Card1 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(1) = True
                MastList.Columns.Add("Card2 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(2) = True
                MastList.Columns.Add("Card3 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(3) = True
                MastList.Columns.Add("Card4 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(4) = True
                MastList.Columns.Add("Card5 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(5) = True
                MastList.Columns.Add("Card6 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(6) = True
                MastList.Columns.Add("Card7 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(7) = True
                MastList.Columns.Add("Card8 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(8) = True
                MastList.Columns.Add("Card9 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(9) = True
                MastList.Columns.Add("Card10 Amt", 138, HorizontalAlignment.Right)
                Col_Flag(10) = True
                MastList.Columns.Add("Cheque Amt", 138, HorizontalAlignment.Right)
                Col_Flag(11) = True
            Else
                ' For a single series, its configuration is loaded by series code into the class
                ' field _voucherSeriesConfig, replacing what that field held. The series name is
                ' mapped to a code under the chosen voucher type. Only the modes enabled in that
                ' configuration get columns.
                _voucherSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(1), G_VchType(ReportFilters.Item(0))), "", 0)


                ' Each mode block below follows one pattern. If the mode is enabled, the header is
                ' the series' caption, or the name of the mode's account when the caption is
                ' empty, wrapped in literal double quotes. Its Col_Flag is then set. For example,
                ' cash enabled with an empty caption and card1 disabled gives a quoted
                ' account-name column, flag 0 True and flag 1 False.
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCash = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & """", 138, HorizontalAlignment.Right)
                    End If


                    Col_Flag(0) = True
                    Max_Col = Max_Col + 1
                End If

                ' Card slots 1 to 10 repeat the cash pattern and map to Col_Flag indices 1 to 10.
                ' Their header order here must stay the same as the cell order in the row loop.
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard1 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(1) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard2 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(2) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard3 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(3) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard4 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(4) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard5 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(5) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard6 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(6) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard7 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(7) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard8 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(8) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard9 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(9) = True
                    Max_Col = Max_Col + 1
                End If

                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard10 = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(10) = True
                    Max_Col = Max_Col + 1
                End If

                ' Cheque is the last mode column and uses index 11. It is checked last in the row
                ' loop too, so a cheque cell always follows any enabled card cells.
                If _voucherSeriesConfig.udtConfigEnaSettle.EnableCheque = True Then

                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & """", 138, HorizontalAlignment.Right)
                    End If

                    Col_Flag(11) = True
                    Max_Col = Max_Col + 1
                End If
            End If
        Else
            ' Single-mode layout without a series: the header is the text of filter 3 itself. A
            ' filter-3 value outside this list, such as "Amt Dr to Party", adds no mode column,
            ' and the row loop likewise writes no mode cell for it.
            If ReportFilters.Item(1) = "--All Series--" Then
                If ReportFilters.Item(3) = "Cash Amt" Then
                    MastList.Columns.Add("Cash Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card1 Amt" Then
                    MastList.Columns.Add("Card1 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card2 Amt" Then
                    MastList.Columns.Add("Card2 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card3 Amt" Then
                    MastList.Columns.Add("Card3 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card4 Amt" Then
                    MastList.Columns.Add("Card4 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card5 Amt" Then
                    MastList.Columns.Add("Card5 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card6 Amt" Then
                    MastList.Columns.Add("Card6 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card7 Amt" Then
                    MastList.Columns.Add("Card7 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card8 Amt" Then
                    MastList.Columns.Add("Card8 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card9 Amt" Then
                    MastList.Columns.Add("Card9 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Card10 Amt" Then
                    MastList.Columns.Add("Card10 Amt", 138, HorizontalAlignment.Right)
                ElseIf ReportFilters.Item(3) = "Cheque Amt" Then
                    MastList.Columns.Add("Cheque Amt", 138, HorizontalAlignment.Right)
                End If
            Else
                ' With a series chosen, the caption rules are the same as in the per-mode blocks
                ' above. The Enable flag is not checked here, so the selected mode always gets a
                ' column.
                _voucherSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(1), G_VchType(ReportFilters.Item(0))), "", 0)
                If ReportFilters.Item(3) = "Cash Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & """", 138, HorizontalAlignment.Right)
                    End If
                ElseIf ReportFilters.Item(3) = "Card1 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card2 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card3 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card4 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card5 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card6 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card7 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card8 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card9 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Card10 Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & """", 138, HorizontalAlignment.Right)
                    End If

                ElseIf ReportFilters.Item(3) = "Cheque Amt" Then
                    If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add("""" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & """", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("""" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & """", 138, HorizontalAlignment.Right)
                    End If

                End If
            End If
        End If

        ' The voucher amount from tran1 is always the last column, matching the last cell written
        ' for each row.
        MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)

        ' Called only after every column exists, so it receives the final column set under this
        ' report's key.
        Call ColumnAccesRights("SattelmentDetailsUser", MastList)
        ' Details view is needed for the columns and subitems to show as a grid.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        '***************************************
        ReDim ReportText(42)
        '***************************************
        ' SET THE REPORT HEADERS
        '***************************************
        Lbl_Header2.Text = "Series Name : " & ReportFilters.Item(1)
        ' The date-range header follows the company date type. The universal type passes the
        ' filter text through DateDMY2MDY. Otherwise the text is parsed with CDate and shown as
        ' dd-MM-yyyy, which is the same format the rows use.
        If ReportOptions.Comp_CompanyDateType = UNIVERSAL_DATE Then
            Lbl_Header3.Text = "From : " & DateDMY2MDY(ReportFilters.Item(4)) & " To : " & DateDMY2MDY(ReportFilters.Item(5))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(5)), "dd-MM-yyyy")
        End If

        '***************************************
        'Create Query
        '*****************************************************
        Str_Party = "select s.seriescode,s.dated,s.vchtype,s.vchcode,s.partyacc,s.cashamt,s.card1amt "
        ' The select list depends on the mode. "All Settlement Mode" lists every mode amount,
        ' while single-mode runs add only the chosen mode's column, and that column is the one the
        ' row loop reads.
        If ReportFilters.Item(2) = "All Settlement Mode" Then
            Str_Party = Str_Party & ",s.cashamt,s.card1amt,s.card2amt,s.card3amt,s.card4amt,s.card5amt,s.card6amt,s.card7amt,s.card8amt,s.card9amt,s.card10amt,s.chequeamt,s.partyamt  "
        ElseIf ReportFilters.Item(3) = "Cash Amt" Then
            Str_Party = Str_Party & ",s.cashamt  "
        ElseIf ReportFilters.Item(3) = "Card1 Amt" Then
            Str_Party = Str_Party & ",s.card1amt  "
        ElseIf ReportFilters.Item(3) = "Card2 Amt" Then
            Str_Party = Str_Party & ",s.card2amt  "
        ElseIf ReportFilters.Item(3) = "Card3 Amt" Then
            Str_Party = Str_Party & ",s.card3amt  "
        ElseIf ReportFilters.Item(3) = "Card4 Amt" Then
            Str_Party = Str_Party & ",s.card4amt  "
        ElseIf ReportFilters.Item(3) = "Card5 Amt" Then
            Str_Party = Str_Party & ",s.card5amt  "
        ElseIf ReportFilters.Item(3) = "Card6 Amt" Then
            Str_Party = Str_Party & ",s.card6amt  "
        ElseIf ReportFilters.Item(3) = "Card7 Amt" Then
            Str_Party = Str_Party & ",s.card7amt  "
        ElseIf ReportFilters.Item(3) = "Card8 Amt" Then
            Str_Party = Str_Party & ",s.card8amt  "
        ElseIf ReportFilters.Item(3) = "Card9 Amt" Then
            Str_Party = Str_Party & ",s.card9amt  "
        ElseIf ReportFilters.Item(3) = "Card10 Amt" Then
            Str_Party = Str_Party & ",s.card10amt  "
        ElseIf ReportFilters.Item(3) = "Cheque Amt" Then
            Str_Party = Str_Party & ",s.chequeamt  "
        End If

        ' Appended for every mode, because the row loop always reads partyamt for the Party Amt
        ' cell.
        Str_Party = Str_Party & ",s.partyamt  "
        ' The tran1 fields supply the Amount cell, the voucher number, the approval flag and the
        ' user name. v40 is aliased Vchaproval, and both the marker cell and the maroon colouring
        ' test it for 0.
        Str_Party = Str_Party & " ,tran1.amount "
        Str_Party = Str_Party & " ,tran1.vchno "
        Str_Party = Str_Party & " ,tran1.v40  as Vchaproval "
        Str_Party = Str_Party & " ,tran1.UserName "
        ' The party and series names come from master1 by code through correlated subselects, so a
        ' code with no master row yields NULL for that field.
        Str_Party = Str_Party & " ,(select name from master1 where code=s.partyacc ) as partyname "
        Str_Party = Str_Party & " ,(select name from master1 where code=s.seriescode ) as seriesname "

        ' The tax-ID subselect uses gstin_col. The row loop reads its result only when filter 6 is
        ' "Y".
        Str_Party = Str_Party & " ,(select " & gstin_col & "  from master1 where code=s.partyacc ) as gstin "


        Str_Party = Str_Party & " from settlement as s "

        ' The join on vchcode matches each settlement row to its voucher in tran1.
        Str_Party = Str_Party & " left join  tran1 on tran1.vchcode = s.vchcode "

        ' Both ends of the date range are inclusive. SqlTmp follows immediately, and its leading "
        ' and " keeps the clause valid.
        Str_Party = Str_Party & " where s.dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(4)), 0, False) & " and s.dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(5)), 0, False) & SqlTmp

        ' Scope "ONE" restricts rows to the user named in filter 9. Single quotes are doubled, so
        ' a name such as ab'c becomes 'ab''c' and stays inside the string literal.
        If ReportFilters.Item(8) = "ONE" Then
            Str_Party = Str_Party & " and tran1.UserName = '" & Replace(CStr(ReportFilters.Item(9)), "'", "''") & "'"
        End If

        ' Unless filter 7 is "Y", rows whose v40 is 0 are excluded. With "Y" they are kept and
        ' flagged in the row loop.
        If ReportFilters.Item(7) <> "Y" Then
            Str_Party = Str_Party & "  and tran1.v40 <> 0"
        End If

        ' "--All Series--" adds no condition. Any other name is mapped to a series code in the
        ' same way as for the configuration load.
        If ReportFilters.Item(1) = "--All Series--" Then
            Str_Party = Str_Party & "  "
        Else
            Str_Party = Str_Party & " and s.seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), G_VchType(ReportFilters.Item(0))) & " "
        End If

        ' In single-mode runs only settlements with a nonzero amount in the chosen mode are
        ' returned. This is why the single-mode branch of the row loop writes the amount without a
        ' zero check. "Amt Dr to Party" filters on partyamt instead.
        If ReportFilters.Item(2) <> "All Settlement Mode" Then
            If ReportFilters.Item(3) = "Cash Amt" Then
                Str_Party = Str_Party & " and s.cashamt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card1 Amt" Then
                Str_Party = Str_Party & " and s.card1amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card2 Amt" Then
                Str_Party = Str_Party & " and s.card2amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card3 Amt" Then
                Str_Party = Str_Party & " and s.card3amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card4 Amt" Then
                Str_Party = Str_Party & " and s.card4amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card5 Amt" Then
                Str_Party = Str_Party & " and s.card5amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card6 Amt" Then
                Str_Party = Str_Party & " and s.card6amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card7 Amt" Then
                Str_Party = Str_Party & " and s.card7amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card8 Amt" Then
                Str_Party = Str_Party & " and s.card8amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Card9 Amt" Then
                Str_Party = Str_Party & " and s.card9amt  <> 0 "
            ElseIf ReportFilters.Item(3) = "Card10 Amt" Then
                Str_Party = Str_Party & " and s.card10amt <> 0 "
            ElseIf ReportFilters.Item(3) = "Cheque Amt" Then
                Str_Party = Str_Party & " and chequeamt <> 0  "
            ElseIf ReportFilters.Item(3) = "Amt Dr to Party" Then
                Str_Party = Str_Party & " and s.partyamt <> 0 "
            End If
        End If
        ' Rows are ordered by date first and then by voucher number, so one day's vouchers appear
        ' in number order. vchcode, vchtype and user break any remaining ties.
        Str_Party = Str_Party & " order by s.dated,tran1.vchno,s.vchcode,s.vchtype,tran1.UserName"


        RSet = New ADODB.Recordset
        ' The recordset created on the previous line is replaced by the one RunSqlQueryReturn
        ' returns. An empty result skips the loop and goes straight to the normal end.
        RSet = QueryExecutor.RunSqlQueryReturn(Str_Party, 1)

        SNo = 1
        ro = 1
        ' One list item per returned row. RSet.MoveNext at the bottom is the only step that moves
        ' toward EOF.
        Do Until RSet.EOF
            ' Cancellation is checked at each row. An exit here leaves the rows already added and
            ' skips the closing steps, so the progress bar stays visible. This method only ever
            ' sets reportAbort to True, so the caller must clear it beforehand or the loop stops
            ' at the first row.
            If ReportOptions.reportAbort = True Then
                Exit Sub
            End If
            ' The percentage uses ro before it is incremented. With 4 records the bar shows 25,
            ' 50, 75 and 100.
            PrgressBar.Value = ro / RSet.RecordCount * 100
            ro = ro + 1

            ' Slots 0 to 26 are blanked for each row so a cell left empty, such as a null party
            ' name, does not show the previous row's text. The widest layout uses 22 cells:
            ' marker, six fixed, tax ID, party amount, twelve modes and amount.
            ReportText(0) = ""
            ReportText(1) = ""
            ReportText(2) = ""
            ReportText(3) = ""
            ReportText(4) = ""
            ReportText(5) = ""
            ReportText(6) = ""
            ReportText(7) = ""
            ReportText(8) = ""
            ReportText(9) = ""
            ReportText(10) = ""
            ReportText(11) = ""
            ReportText(12) = ""
            ReportText(13) = ""
            ReportText(14) = ""
            ReportText(15) = ""
            ReportText(16) = ""
            ReportText(17) = ""
            ReportText(18) = ""
            ReportText(19) = ""
            ReportText(20) = ""
            ReportText(21) = ""
            ReportText(22) = ""
            ReportText(23) = ""
            ReportText(24) = ""
            ReportText(25) = ""

            ReportText(26) = ""


            '**********************************************************
            'Write Data Fields
            'Run for Each columns of the display master
            '**********************************************************

            SNo = 0
            ' The column index restarts at 0 for each row. The marker slot exists only when filter
            ' 7 is "Y", so SNo advances under the same test used for the header.
            If ReportFilters.Item(7) = "Y" Then
                If RSet.Fields("Vchaproval").Value = 0 Then
                    ReportText(SNo) = "*"
                End If
                SNo = SNo + 1
            End If

            ' Series name from the master1 subselect, placed under the Series column.
            ReportText(SNo) = RSet.Fields("seriesname").Value
            SNo = SNo + 1

            ' The row date uses the same date-type choice as the range header, so dates in rows
            ' and header look alike.
            If ReportOptions.Comp_CompanyDateType = UNIVERSAL_DATE Then
                ReportText(SNo) = DateDMY2MDY(RSet.Fields("dated").Value)
            Else
                ReportText(SNo) = Format(RSet.Fields("dated").Value, "dd-MM-yyyy")
            End If
            SNo = SNo + 1

            ' The voucher number is trimmed to remove padding.
            ReportText(SNo) = Trim(RSet.Fields("vchno").Value)
            SNo = SNo + 1

            ' The numeric vchtype is turned into a short display name for the Vchtype column.
            ReportText(SNo) = MasterData.Vchtype2ShortName(RSet.Fields("vchtype").Value)
            SNo = SNo + 1

            ' A null party name leaves the cell blank, but SNo still advances so the following
            ' cells keep their columns.
            If IsDBNull(RSet.Fields("partyname").Value) = False Then
                ReportText(SNo) = RSet.Fields("partyname").Value
            End If
            SNo = SNo + 1

            ' The same null handling applies to the user name that fills the Added By column.
            If IsDBNull(RSet.Fields("UserName").Value) = False Then
                ReportText(SNo) = RSet.Fields("UserName").Value
            End If
            SNo = SNo + 1

            ' The tax-ID cell advances SNo only when its column exists, mirroring the filter-6
            ' test in the header pass.
            If ReportFilters.Item(6) = "Y" Then
                If IsDBNull(RSet.Fields("gstin").Value) = False Then
                    ReportText(SNo) = RSet.Fields("gstin").Value
                End If

                SNo = SNo + 1
            End If

            ' Amount-cell pattern: a value is shown and totalled only when it is non-null and not
            ' zero after FormatAmount; otherwise the cell stays blank. The footer entry at the
            ' same index starts at 0 when blank and keeps the running total as formatted text,
            ' which CDbl re-reads each time. For example, 150.5 followed by 49.5 leaves the footer
            ' at their sum, 200.
            If IsDBNull(RSet.Fields("partyamt").Value) = False AndAlso FormatAmount(RSet.Fields("partyamt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                ReportText(SNo) = FormatAmount(RSet.Fields("partyamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("partyamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            End If
            SNo = SNo + 1

            ' In all-mode each mode cell is gated by the Col_Flag that created its header. A
            ' series that enables only cash and card2 therefore fills two adjacent cells right
            ' after Party Amt.
            If ReportFilters.Item(2) = "All Settlement Mode" Then

                If Col_Flag(0) = True Then
                    If IsDBNull(RSet.Fields("cashamt").Value) = False AndAlso FormatAmount(RSet.Fields("cashamt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("cashamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("cashamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(1) = True Then
                    If IsDBNull(RSet.Fields("card1amt").Value) = False AndAlso FormatAmount(RSet.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card1amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(2) = True Then
                    If IsDBNull(RSet.Fields("card2amt").Value) = False AndAlso FormatAmount(RSet.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card2amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(3) = True Then
                    If IsDBNull(RSet.Fields("card3amt").Value) = False AndAlso FormatAmount(RSet.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card3amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(4) = True Then
                    If IsDBNull(RSet.Fields("card4amt").Value) = False AndAlso FormatAmount(RSet.Fields("card4amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card4amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card4amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(5) = True Then
                    If IsDBNull(RSet.Fields("card5amt").Value) = False AndAlso FormatAmount(RSet.Fields("card5amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card5amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card5amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(6) = True Then
                    If IsDBNull(RSet.Fields("card6amt").Value) = False AndAlso FormatAmount(RSet.Fields("card6amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card6amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card6amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(7) = True Then
                    If IsDBNull(RSet.Fields("card7amt").Value) = False AndAlso FormatAmount(RSet.Fields("card7amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card7amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card7amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(8) = True Then
                    If IsDBNull(RSet.Fields("card8amt").Value) = False AndAlso FormatAmount(RSet.Fields("card8amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card8amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card8amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(9) = True Then
                    If IsDBNull(RSet.Fields("card9amt").Value) = False AndAlso FormatAmount(RSet.Fields("card9amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card9amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card9amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                If Col_Flag(10) = True Then
                    If IsDBNull(RSet.Fields("card10amt").Value) = False AndAlso FormatAmount(RSet.Fields("card10amt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("card10amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card10amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If

                ' The cheque cell is the last mode cell, so with all flags set the Amount cell
                ' that follows lands at index 21 when both optional columns are present.
                If Col_Flag(11) = True Then
                    If IsDBNull(RSet.Fields("chequeamt").Value) = False AndAlso FormatAmount(RSet.Fields("chequeamt").Value, DefaultInfoSettings.CurrencyDecimalPlace) <> 0 Then
                        ReportText(SNo) = FormatAmount(RSet.Fields("chequeamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                        Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("chequeamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    SNo = SNo + 1
                End If
            Else


                ' Single-mode branch: the query has already limited rows to nonzero amounts in
                ' this mode, so the cell is written and totalled without the null and zero checks
                ' used above. A filter-3 value outside this list writes nothing and leaves SNo
                ' unchanged, matching the header pass.
                If ReportFilters.Item(3) = "Cash Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("cashamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("cashamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card1 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card1amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card2 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card2amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card3 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card3amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card4 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card4amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card4amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card5 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card5amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card5amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card6 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card6amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card6amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card7 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card7amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card7amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card8 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card8amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card8amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card9 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card9amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card9amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Card10 Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("card10amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("card10amt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                ElseIf ReportFilters.Item(3) = "Cheque Amt" Then
                    ReportText(SNo) = FormatAmount(RSet.Fields("chequeamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
                    Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("chequeamt").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    SNo = SNo + 1
                End If
            End If



            ' The voucher amount is written and totalled for every row without a zero check. As
            ' the last cell, it sits under the Amount column.
            ReportText(SNo) = FormatAmount(RSet.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(SNo))) = 0 Then Throw_Total_Footer(SNo) = 0
            Throw_Total_Footer(SNo) = FormatAmount(CDbl(Throw_Total_Footer(SNo)) + CDbl(RSet.Fields("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            SNo = SNo + 1

            '***************************************
            ' NOW ADD A ROW
            '***************************************
            ListItm = New ListViewItem(ReportText)
            ' The tag carries "vchcode;seriescode;vchtype;" with a trailing semicolon. For
            ' example, 501;12;3; splits on ";" into three values and an empty fourth.
            ListItm.Tag = RSet.Fields("vchcode").Value & ";" & RSet.Fields("seriescode").Value & ";" & RSet.Fields("vchtype").Value & ";"
            ' Unapproved rows are coloured maroon only when they were included, matching the "*"
            ' marker and the footer legend.
            If ReportFilters.Item(7) = "Y" And RSet.Fields("Vchaproval").Value = 0 Then
                ListItm.ForeColor = Color.Maroon
            End If
            ' The item is added before MoveNext, so a later cancellation still leaves every
            ' completed row in the list.
            MastList.Items.Add(ListItm)
            RSet.MoveNext()

        Loop
        ' The legend explains the "*" marker. It appears only when the marker column exists.
        If ReportFilters.Item(7) = "Y" Then
            Lbl_Footer1.Text = "* For Unapproved Vouchers"
            Lbl_Footer1.ForeColor = Color.Maroon

        End If
        ' The normal end sets the same flags as the re-entry guard, hides the progress bar and
        ' calls DoEvents so the form repaints before control returns.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub

End Class
