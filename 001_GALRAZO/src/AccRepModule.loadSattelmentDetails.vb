' Builds a settlement detail report into a ListView. If a refresh is requested while a load
' already ran, it only raises the shared abort flag. Otherwise it rebuilds the columns, queries
' the settlement table with correlated lookups into tran1 and master1, and adds one row per
' settlement record, keeping running column totals. ReportFilters is read by index: 0 voucher type
' name, 1 series name or "--All Series--", 2 settlement mode, 3 the single mode column, 4 and 5
' the date range, 6 the tax-number flag, 7 the unapproved flag and 8 the combined voucher type
' flag. The same filter tests choose the headers, the SELECT list and the cell positions, so all
' three must change together. State is shared through StockValuationReport.ReportOptions
' (tmpentercnt and reportAbort), the class field _voucherSeriesConfig and the caller's
' Throw_Total_Footer array, which is indexed by column position.
Partial Public Class AccRepModule


    'Sattlement Report |  '

    Public Sub loadSattelmentDetails(ByRef LableHading As Windows.Forms.Label, _
                           ByVal PrgressBar As Windows.Forms.ProgressBar, _
                           ByRef MastList As Windows.Forms.ListView, _
                           ByRef ReportFilters As ArrayList, _
                           ByRef Throw_Total_Footer() As String, _
                           ByRef Lbl_Header2 As Windows.Forms.Label, _
                           ByRef Lbl_Header3 As Windows.Forms.Label, _
                           ByRef Lbl_Header4 As Windows.Forms.Label, _
                           ByRef Lbl_Header5 As Windows.Forms.Label, _
                           ByRef Lbl_Footer1 As Windows.Forms.Label, _
                           ByRef Lbl_Footer2 As Windows.Forms.Label, _
                           ByRef Lbl_Footer3 As Windows.Forms.Label, _
                           ByRef Lbl_Footer4 As Windows.Forms.Label, _
                           ByRef SelectedMaster() As String, _
                           ByRef RefreshReport As Windows.Forms.CheckBox, _
                           ByRef ReportReload As Boolean _
                           )

        ' Holds the settlement query result. It is read forward one row at a time in the fill loop
        ' and closed on both exit paths: the abort exit inside the loop and the normal end after
        ' it.
        Dim VchRs As ADODB.Recordset
        Dim litem As Windows.Forms.ListViewItem

        ' Cell texts for one list row, indexed by column position. Index 0 becomes the item text
        ' and later indexes become subitems. It is refilled for every record and handed to the
        ' ListViewItem constructor.
        Dim ColHead() As String
        ' Optional branch filter on seriescode. It begins with " and " so it can be appended
        ' straight after the date and voucher type conditions, and it stays empty when the branch
        ' option is "ALL".
        Dim WhereClause As String
        ' TmpStr1 accumulates the SQL text. TmpStr2 holds the master1 column name that supplies
        ' the tax number. When TmpStr2 is empty no tax column is shown and the gstin subquery is
        ' left out of the SELECT list.
        Dim TmpStr1, TmpStr2 As String
        ' Position of the next cell in both ColHead and Throw_Total_Footer. It is reset to 0 for
        ' every row, so a value lands under the header that was added at the same position.
        Dim ArrPos As Integer
        ' Flags for settlement columns in "All Settlement Mode": 0 is cash, 1 to 10 are the card
        ' slots by number, and 11 is cheque. The fill loop emits a cell only for flagged modes,
        ' which keeps row cells aligned with the headers actually added.
        Dim IsActiveCol() As Boolean
        ' Counts the settlement columns enabled by the selected series configuration in the
        ' all-mode, single-series branch.
        Dim ColCount As Integer
        ' SQL condition on vchtype, beginning with " and ". It is appended after the date range.
        Dim CurrVchType As String

        ' When the refresh box is checked and ReportReload shows that a load already happened,
        ' this call acts as a stop request. It sets reportAbort, which the fill loop checks before
        ' each row, hides the progress bar and pumps pending messages. Every other call does a
        ' full rebuild.
        If RefreshReport.Checked And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Marks the report as loaded. The next call made with the refresh box checked will
            ' then take the stop branch above instead of reloading.
            ReportReload = True
            LableHading.Text = "Settelment Detail"
            ' Items and columns are cleared before rebuilding. Columns are added purely by
            ' position below, so leftover columns from an earlier layout would shift every cell.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Resets the header and footer labels and the totals array through the shared helper.
            ' Each totals cell is then seeded with "0" the first time a row writes to it.
            Call StockValuationReport.clearTotalFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            WhereClause = ""
            ' Branch option "ALL" adds no filter. "ONE" and "GROUP" both build an IN list from
            ' ReportBranchName through SepCommaString and differ only in the Boolean passed to it.
            ' Any other group value also adds no filter.
            If StockValuationReport.ReportOptions.ReportBranchName <> "ALL" Then
                If StockValuationReport.ReportOptions.ReportBranchGroup = "ONE" Then
                    WhereClause = WhereClause & " and seriescode in (" & StockValuationReport.SepCommaString(StockValuationReport.ReportOptions.ReportBranchName, False) & " ) "
                ElseIf StockValuationReport.ReportOptions.ReportBranchGroup = "GROUP" Then
                    WhereClause = WhereClause & " and seriescode in (" & StockValuationReport.SepCommaString(StockValuationReport.ReportOptions.ReportBranchName, True) & " ) "
                End If
            End If

            ' Cleared first, then always overwritten on the next line by the default single-type
            ' condition.
            CurrVchType = ""

            ' The voucher type name in ReportFilters(0) is turned into the value compared with
            ' vchtype by getQueryConversionForVchType. The same conversion is used later for the
            ' series lookups.
            CurrVchType = " and  vchtype = " & StockValuationReport.getQueryConversionForVchType(CStr(ReportFilters(0))) & " "

            ' With ReportFilters(8) set to "Y", a Sales report replaces the single-type test with
            ' vchtype codes 3 and 9. Other voucher type names keep the default condition even when
            ' the flag is set.
            If ReportFilters(8) = "Y" And ReportFilters(0) = "Sales" Then
                CurrVchType = " and vchtype in (3,9) "
            End If


            ' Same widening for Purchase, which uses vchtype codes 2 and 10. Because each check
            ' assigns rather than appends, the last matching rule wins.
            If ReportFilters(8) = "Y" And ReportFilters(0) = "Purchase" Then
                CurrVchType = " and vchtype in (2,10) "
            End If


            ' When unapproved vouchers are included, a narrow blank-headed first column is added
            ' to hold the "*" marker. Every later header moves one position to the right, and the
            ' fill loop advances ArrPos past that cell on every row to match.
            If ReportFilters(7) = "Y" Then
                MastList.Columns.Add("", 15, Windows.Forms.HorizontalAlignment.Left)
            End If

            ' The six fixed descriptive columns. The fill loop writes them in exactly this order:
            ' series name, date, voucher number, short voucher type, party name and user name.
            MastList.Columns.Add("Series", 90, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Vchtype", 80, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Party", 250, Windows.Forms.HorizontalAlignment.Left)
            MastList.Columns.Add("Added By", 100, Windows.Forms.HorizontalAlignment.Left)

            TmpStr2 = ""
            ' Picks the tax-number column. If the company date type equals DateFormatTag, PAN No.
            ' is read from T12. Otherwise it is GST No. from T10, or GSTIN from T15 when the GST
            ' type is "VAT". Whichever column is chosen is aliased to gstin in the query.
            If ReportFilters(6) = "Y" Then
                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                    MastList.Columns.Add("PAN No.", 100, Windows.Forms.HorizontalAlignment.Left)
                    TmpStr2 = " T12 "
                Else
                    If Not (StockValuationReport.ReportOptions.Comp_GSTType = "VAT") Then
                        MastList.Columns.Add("GST No.", 100, Windows.Forms.HorizontalAlignment.Left)
                        TmpStr2 = " T10 "
                    Else
                        MastList.Columns.Add("GSTIN", 100, Windows.Forms.HorizontalAlignment.Left)
                        TmpStr2 = " T15 "
                    End If
                End If
            End If

            ' Party Amt is present in every layout. It sits immediately before the settlement
            ' columns, and its cell is always filled from partyamt.
            MastList.Columns.Add("Party Amt", 138, Windows.Forms.HorizontalAlignment.Right)

            ' Allocates indexes 0 to 13 with every flag False. Only 0 to 11 are ever set, so a
            ' mode not flagged here never gets a cell in the loop.
            ReDim IsActiveCol(13)
            ColCount = 0

            ' In "All Settlement Mode" there are two layouts. Across all series, all twelve modes
            ' get fixed captions. For one series, only the modes that series enables get a column,
            ' captioned from its configuration.
            If ReportFilters(2) = "All Settlement Mode" Then

                ' Every mode is shown across all series, because the enabled modes differ from
                ' series to series. That is why every flag is set here without consulting any
                ' configuration.
                If ReportFilters(1) = "--All Series--" Then
                    MastList.Columns.Add("Cash Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(0) = True
                    MastList.Columns.Add("Card1 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(1) = True
                    MastList.Columns.Add("Card2 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(2) = True
                    MastList.Columns.Add("Card3 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(3) = True
                    MastList.Columns.Add("Card4 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(4) = True
                    MastList.Columns.Add("Card5 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(5) = True
                    MastList.Columns.Add("Card6 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(6) = True
                    MastList.Columns.Add("Card7 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(7) = True
                    MastList.Columns.Add("Card8 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(8) = True
                    MastList.Columns.Add("Card9 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(9) = True
                    MastList.Columns.Add("Card10 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(10) = True
                    MastList.Columns.Add("Cheque Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    IsActiveCol(11) = True
                Else
                    ' Converts the series name in ReportFilters(1) to a code, using the same
                    ' voucher type conversion, and loads that series' configuration into the class
                    ' field _voucherSeriesConfig. Each call overwrites the field for any other
                    ' code that reads it.
                    _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), StockValuationReport.getQueryConversionForVchType(CStr(ReportFilters(0)))), "", 0)

                    'Cash  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCash = True Then
                        ' A blank caption falls back to the name of the account linked to the
                        ' mode, looked up by code. A non-blank caption is used exactly as
                        ' configured.
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        ' Sets the cash flag so the fill loop writes a cash cell at this column's
                        ' position. This keeps the header and the cell in the same slot.
                        IsActiveCol(0) = True
                        ColCount = ColCount + 1
                    End If
                    'Card1  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard1 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(1) = True
                        ColCount = ColCount + 1
                    End If
                    'Card2  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard2 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(2) = True
                        ColCount = ColCount + 1
                    End If
                    'Card3  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard3 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(3) = True
                        ColCount = ColCount + 1
                    End If
                    'Card4  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard4 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(4) = True
                        ColCount = ColCount + 1
                    End If
                    'Card5  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard5 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(5) = True
                        ColCount = ColCount + 1
                    End If
                    'Card6  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard6 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(6) = True
                        ColCount = ColCount + 1
                    End If
                    'Card7  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard7 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(7) = True
                        ColCount = ColCount + 1
                    End If
                    'Card8  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard8 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(8) = True
                        ColCount = ColCount + 1
                    End If
                    'Card9  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard9 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(9) = True
                        ColCount = ColCount + 1
                    End If
                    'Card10  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard10 = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(10) = True
                        ColCount = ColCount + 1
                    End If
                    'Cheque  |
                    If _voucherSeriesConfig.udtConfigEnaSettle.EnableCheque = True Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If
                        IsActiveCol(11) = True
                        ColCount = ColCount + 1
                    End If
                End If

            Else

                ' In single-mode reports, only the mode named in ReportFilters(3) gets a column.
                ' "Amt Dr to Party" adds no column, so Party Amt and the final Amount are the only
                ' amounts, and the loop likewise writes no extra cell for it.
                If ReportFilters(1) = "--All Series--" Then
                    If ReportFilters(3) = "Cash Amt" Then
                        MastList.Columns.Add("Cash Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card1 Amt" Then
                        MastList.Columns.Add("Card1 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card2 Amt" Then
                        MastList.Columns.Add("Card2 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card3 Amt" Then
                        MastList.Columns.Add("Card3 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card4 Amt" Then
                        MastList.Columns.Add("Card4 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card5 Amt" Then
                        MastList.Columns.Add("Card5 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card6 Amt" Then
                        MastList.Columns.Add("Card6 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card7 Amt" Then
                        MastList.Columns.Add("Card7 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card8 Amt" Then
                        MastList.Columns.Add("Card8 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card9 Amt" Then
                        MastList.Columns.Add("Card9 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Card10 Amt" Then
                        MastList.Columns.Add("Card10 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Cheque Amt" Then
                        MastList.Columns.Add("Cheque Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    ElseIf ReportFilters(3) = "Amt Dr to Party" Then
                    End If
                Else
                    ' Loads the same series configuration as the all-mode branch, but only the
                    ' caption of the chosen mode is read. The column is added whenever that mode
                    ' is selected, whether or not the configuration enables it.
                    _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), StockValuationReport.getQueryConversionForVchType(CStr(ReportFilters(0)))), "", 0)

                    'Cash  |
                    If ReportFilters(3) = "Cash Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card1 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card2 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card3 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card4 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card5 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card6 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card7 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card8 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card9 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Card10 Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    ElseIf ReportFilters(3) = "Cheque Amt" Then
                        If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                            MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, Windows.Forms.HorizontalAlignment.Right)
                        End If

                    End If

                End If


            End If


            ' The final column, Amount, is filled from amount1, which is the voucher amount looked
            ' up in tran1. Its cell is always the last one written for a row.
            MastList.Columns.Add("Amount", 120, Windows.Forms.HorizontalAlignment.Right)

            ' Details view is needed for the columns and subitems to be shown. Full-row selection
            ' lets a click anywhere on the line select the voucher whose keys are stored in the
            ' item Tag.
            MastList.View = Windows.Forms.View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Indexes 0 to 42. The widest layout uses positions 0 to 21: marker, six fixed
            ' columns, tax number, Party Amt, twelve settlement modes and Amount, which is 22
            ' cells in all. The per-row clearing of 0 to 26 covers that.
            ReDim ColHead(42)

            ' Passes the report key "SattelmentDetails" and the list to the shared helper. This
            ' happens only after every column has been added.
            Call StockValuationReport.SetSavedHandlers("SattelmentDetails", MastList)

            ' The header shows the series filter text exactly as chosen, including "--All
            ' Series--".
            Lbl_Header2.Text = "Series Name : " & ReportFilters(1)

            ' The date range header follows the same date-type rule as the row dates. When the
            ' company date type matches DateFormatTag the dates go through ConvertCEDate;
            ' otherwise they use the dd-MM-yyyy pattern.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "From : " & StockValuationReport.ConvertCEDate(CDate(ReportFilters(4))) & " To : " & StockValuationReport.ConvertCEDate(CDate(ReportFilters(5)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(5)), "dd-MM-yyyy")
            End If

            ' Base fields read by every layout. vchcode, seriescode and vchtype also go into each
            ' row's Tag.
            TmpStr1 = "select seriescode,dated,vchtype,vchcode,partyacc"

            ' The settlement columns selected must match the columns read in the loop. All mode
            ' selects all twelve, single mode selects only the chosen one, and "Amt Dr to Party"
            ' selects none.
            If ReportFilters(2) = "All Settlement Mode" Then
                TmpStr1 = TmpStr1 & ",cashamt,card1amt,card2amt,card3amt,card4amt,card5amt,card6amt,card7amt,card8amt,card9amt,card10amt,chequeamt,partyamt  "
            ElseIf ReportFilters(3) = "Cash Amt" Then
                TmpStr1 = TmpStr1 & ",cashamt  "
            ElseIf ReportFilters(3) = "Card1 Amt" Then
                TmpStr1 = TmpStr1 & ",card1amt  "
            ElseIf ReportFilters(3) = "Card2 Amt" Then
                TmpStr1 = TmpStr1 & ",card2amt  "
            ElseIf ReportFilters(3) = "Card3 Amt" Then
                TmpStr1 = TmpStr1 & ",card3amt  "
            ElseIf ReportFilters(3) = "Card4 Amt" Then
                TmpStr1 = TmpStr1 & ",card4amt  "
            ElseIf ReportFilters(3) = "Card5 Amt" Then
                TmpStr1 = TmpStr1 & ",card5amt  "
            ElseIf ReportFilters(3) = "Card6 Amt" Then
                TmpStr1 = TmpStr1 & ",card6amt  "
            ElseIf ReportFilters(3) = "Card7 Amt" Then
                TmpStr1 = TmpStr1 & ",card7amt  "
            ElseIf ReportFilters(3) = "Card8 Amt" Then
                TmpStr1 = TmpStr1 & ",card8amt  "
            ElseIf ReportFilters(3) = "Card9 Amt" Then
                TmpStr1 = TmpStr1 & ",card9amt  "
            ElseIf ReportFilters(3) = "Card10 Amt" Then
                TmpStr1 = TmpStr1 & ",card10amt  "
            ElseIf ReportFilters(3) = "Cheque Amt" Then
                TmpStr1 = TmpStr1 & ",chequeamt  "
            ElseIf ReportFilters(3) = "Amt Dr to Party" Then
            End If

            ' partyamt is added for every layout because the loop reads it unconditionally for the
            ' Party Amt cell.
            TmpStr1 = TmpStr1 & " ,partyamt  "

            ' Correlated subqueries. amount1 and vchno come from tran1 matched on both vchtype and
            ' vchcode. Vchaproval (v40) and usname are matched on vchcode only. The party and
            ' series names come from master1 by code.
            TmpStr1 = TmpStr1 & " ,(select amount from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as amount1 "
            TmpStr1 = TmpStr1 & " ,(select v40 from tran1 where vchcode=settlement.vchcode ) as Vchaproval "
            TmpStr1 = TmpStr1 & " ,(select name from master1 where code=settlement.partyacc ) as partyname "
            TmpStr1 = TmpStr1 & " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
            TmpStr1 = TmpStr1 & " ,(select vchno from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as vchno "
            ' The gstin subquery is added only when a tax column header was added. The loop reads
            ' gstin under the same ReportFilters(6) test, so the field always exists when it is
            ' read.
            If Len(TmpStr2) > 0 Then
                TmpStr1 = TmpStr1 & " ,(select " & TmpStr2 & " from master1 where code=settlement.partyacc ) as gstin "
            End If

            ' usname fills the Added By column. A null value leaves that cell blank.
            TmpStr1 = TmpStr1 & " ,(select UserName from tran1 where vchcode = settlement.vchcode) as usname "

            ' The WHERE keyword is followed directly by the date test, so every later condition
            ' can start with " and ".
            TmpStr1 = TmpStr1 & " from settlement  where "

            ' The date range is inclusive at both ends, with each bound formatted by SqlFormatter.
            ' Then the vchtype condition and the branch condition are appended; each starts with "
            ' and ", or is empty.
            TmpStr1 = TmpStr1 & "  dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(5)), 0, False) & CurrVchType & WhereClause
            ' Without the unapproved flag, only settlements whose voucher has a nonzero v40 in
            ' tran1 are kept. With the flag, all rows come back and rows whose Vchaproval is 0 are
            ' marked in the list.
            If ReportFilters(7) <> "Y" Then
                TmpStr1 = TmpStr1 & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
            End If
            ' For a specific series, seriescode must equal the code converted from the series
            ' name. This uses the same conversion as the configuration load above.
            If ReportFilters(1) = "--All Series--" Then
                TmpStr1 = TmpStr1 & "  "
            Else
                TmpStr1 = TmpStr1 & " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(CStr(ReportFilters(1)), StockValuationReport.getQueryConversionForVchType(CStr(ReportFilters(0)))) & " "
            End If
            ' Rows are ordered by date and then by vchcode, so vouchers on the same day appear in
            ' vchcode order.
            TmpStr1 = TmpStr1 & " order by dated,vchcode"

            VchRs = New ADODB.Recordset
            ' The recordset created on the previous line is replaced by the one the query executor
            ' returns.
            VchRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(TmpStr1, 1)

            ' ProgressCounter is not declared in this method. It counts rows from 1 so the
            ' progress bar reaches 100 on the last row.
            ArrPos = 1
            ProgressCounter = 1

            Do While VchRs.EOF = False

                ' A stop request ends the load before the next row. The recordset is closed, rows
                ' added so far stay in the list, and footer totals keep their partial sums because
                ' the final recalculation is skipped.
                If StockValuationReport.ReportOptions.reportAbort = True Then
                    VchRs.Close()
                    Exit Sub
                End If

                ' Percentage of rows processed. For example, row 1 of 4 gives 1/4*100 = 25 and row
                ' 4 gives 100. The Double result is converted implicitly to the integer Value.
                PrgressBar.Value = ProgressCounter / VchRs.RecordCount * 100
                ProgressCounter = ProgressCounter + 1

                ' Positions 0 to 26 are blanked so that a cell left empty on this row, such as a
                ' null party name or a zero settlement amount, does not keep the previous row's
                ' text.
                ColHead(0) = ""
                ColHead(1) = ""
                ColHead(2) = ""
                ColHead(3) = ""
                ColHead(4) = ""
                ColHead(5) = ""
                ColHead(6) = ""
                ColHead(7) = ""
                ColHead(8) = ""
                ColHead(9) = ""
                ColHead(10) = ""
                ColHead(11) = ""
                ColHead(12) = ""
                ColHead(13) = ""
                ColHead(14) = ""
                ColHead(15) = ""
                ColHead(16) = ""
                ColHead(17) = ""
                ColHead(18) = ""
                ColHead(19) = ""
                ColHead(20) = ""
                ColHead(21) = ""
                ColHead(22) = ""
                ColHead(23) = ""
                ColHead(24) = ""
                ColHead(25) = ""
                ColHead(26) = ""

                ' Each row starts writing at position 0, the same starting point as the header
                ' order.
                ArrPos = 0

                ' The marker is "*" only when Vchaproval is 0. The position advances on every row
                ' while the marker column exists, so approved rows keep that cell blank without
                ' shifting later cells.
                If ReportFilters(7) = "Y" Then
                    If VchRs.Fields("Vchaproval").Value = 0 Then
                        ColHead(ArrPos) = "*"
                    End If
                    ArrPos = ArrPos + 1
                End If

                ColHead(ArrPos) = CStr(VchRs.Fields("seriesname").Value)
                ArrPos = ArrPos + 1

                ' Row dates use the same format rule as the header: the converted date when the
                ' company date type matches DateFormatTag, otherwise dd-MM-yyyy.
                If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                    ColHead(ArrPos) = StockValuationReport.ConvertCEDate(CDate(VchRs.Fields("dated").Value))
                Else
                    ColHead(ArrPos) = Format(VchRs.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ArrPos = ArrPos + 1

                ' The voucher number is trimmed so padded values display without extra spaces.
                ColHead(ArrPos) = Trim(CStr(VchRs.Fields("vchno").Value))
                ArrPos = ArrPos + 1

                ' The numeric voucher type is shown as its short name through Vchtype2ShortName.
                ColHead(ArrPos) = AppGlobals.MasterData.Vchtype2ShortName(VchRs.Fields("Vchtype").Value)
                ArrPos = ArrPos + 1

                ' A null party name leaves a blank cell, but the position still advances so the
                ' following columns stay aligned.
                If Not IsDBNull(VchRs.Fields("partyname").Value) Then
                    ColHead(ArrPos) = CStr(VchRs.Fields("partyname").Value)
                End If
                ArrPos = ArrPos + 1

                If Not IsDBNull(VchRs.Fields("usname").Value) Then
                    ColHead(ArrPos) = CStr(VchRs.Fields("usname").Value)
                End If
                ArrPos = ArrPos + 1

                ' The tax cell follows the same condition as its header. When the flag is off, no
                ' position is taken, which matches the missing header.
                If ReportFilters(6) = "Y" Then
                    If Not IsDBNull(VchRs.Fields("gstin").Value) Then
                        ColHead(ArrPos) = CStr(VchRs.Fields("gstin").Value)
                    End If
                    ArrPos = ArrPos + 1
                End If

                ' The Party Amt cell and its running total share position ArrPos. An empty total
                ' is seeded with "0", then the stored text is converted back to a number, the
                ' party amount is added and the result is formatted again. For example, a running
                ' 150 plus 25.5 is stored as the formatted form of 175.5.
                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("partyamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                    Throw_Total_Footer(ArrPos) = CStr(0)
                End If
                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("partyamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ArrPos = ArrPos + 1

                ' In all mode, each flagged mode takes exactly one position. A null value, or one
                ' whose formatted form converts to 0, leaves the cell blank and adds nothing to
                ' the total. Unflagged modes take no position, matching the headers that were
                ' skipped.
                If ReportFilters(2) = "All Settlement Mode" Then

                    If IsActiveCol(0) = True Then
                        If Not IsDBNull(VchRs.Fields("cashamt").Value) Then
                            ' The empty Then branch is what keeps zero amounts out of both the
                            ' cell and the total.
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("cashamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("cashamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("cashamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ' The position advances outside the null and zero checks, so a blank cash
                        ' cell still holds its column.
                        ArrPos = ArrPos + 1
                    End If

                    ' The card blocks repeat the cash handling. The flag index equals the card
                    ' number, and each block reads the matching cardNamt field.
                    If IsActiveCol(1) = True Then
                        If Not IsDBNull(VchRs.Fields("card1amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card1amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card1amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card1amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(2) = True Then
                        If Not IsDBNull(VchRs.Fields("card2amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card2amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card2amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card2amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(3) = True Then
                        If Not IsDBNull(VchRs.Fields("card3amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card3amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card3amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card3amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(4) = True Then
                        If Not IsDBNull(VchRs.Fields("card4amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card4amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card4amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card4amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(5) = True Then
                        If Not IsDBNull(VchRs.Fields("card5amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card5amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card5amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card5amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(6) = True Then
                        If Not IsDBNull(VchRs.Fields("card6amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card6amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card6amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card6amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(7) = True Then
                        If Not IsDBNull(VchRs.Fields("card7amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card7amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card7amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card7amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(8) = True Then
                        If Not IsDBNull(VchRs.Fields("card8amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card8amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card8amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card8amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(9) = True Then
                        If Not IsDBNull(VchRs.Fields("card9amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card9amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card9amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card9amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    If IsActiveCol(10) = True Then
                        If Not IsDBNull(VchRs.Fields("card10amt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("card10amt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card10amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card10amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If

                    ' Cheque uses flag 11 and the chequeamt field. It is the last settlement cell
                    ' before Amount.
                    If IsActiveCol(11) = True Then
                        If Not IsDBNull(VchRs.Fields("chequeamt").Value) Then
                            If CDbl(NumberToWords.FormatAmount(VchRs.Fields("chequeamt").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)) = 0 Then
                            Else
                                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("chequeamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                                    Throw_Total_Footer(ArrPos) = CStr(0)
                                End If
                                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("chequeamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                        End If
                        ArrPos = ArrPos + 1
                    End If
                Else

                    ' In single mode, the chosen mode's cell and total are always written, even
                    ' when the amount is zero, unlike in all mode. "Amt Dr to Party" matches none
                    ' of these branches, so no position is taken, matching the header layout.
                    If ReportFilters(3) = "Cash Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("cashamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("cashamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card1 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card1amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card1amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card2 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card2amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card2amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card3 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card3amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card3amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card4 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card4amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card4amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card5 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card5amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card5amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card6 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card6amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card6amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card7 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card7amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card7amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card8 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card8amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card8amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card9 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card9amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card9amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Card10 Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("card10amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("card10amt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    ElseIf ReportFilters(3) = "Cheque Amt" Then
                        ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("chequeamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                            Throw_Total_Footer(ArrPos) = CStr(0)
                        End If
                        Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("chequeamt").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ArrPos = ArrPos + 1
                    End If
                End If

                ' Amount is the voucher total from tran1 and is totalled in the same way as Party
                ' Amt. It is written last, at the position of the final header.
                ColHead(ArrPos) = NumberToWords.FormatAmount(CDbl(VchRs.Fields("amount1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ArrPos))) = 0 Then
                    Throw_Total_Footer(ArrPos) = CStr(0)
                End If
                Throw_Total_Footer(ArrPos) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ArrPos)) + CDbl(VchRs.Fields("amount1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                ArrPos = ArrPos + 1

                ' The first ColHead entry becomes the item text and the rest become subitems, in
                ' header order.
                litem = New Windows.Forms.ListViewItem(ColHead)
                ' The Tag keeps the voucher keys as "vchcode;seriescode;vchtype;" with a trailing
                ' separator, for example "501;12;3;". These keys are not shown in any column.
                litem.Tag = VchRs.Fields("vchcode").Value & ";" & VchRs.Fields("seriescode").Value & ";" & VchRs.Fields("vchtype").Value & ";"
                ' Unapproved rows are coloured maroon only when they were included on purpose, the
                ' same condition that writes the "*" marker.
                If ReportFilters(7) = "Y" And VchRs.Fields("Vchaproval").Value = 0 Then
                    litem.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(litem)

                ' Moves to the next row. The loop ends when EOF becomes True after the last row.
                VchRs.MoveNext()
            Loop
            ' The normal path closes the recordset after the last row; the abort path closes it
            ' inside the loop instead.
            VchRs.Close()

            ' A footnote explains the "*" marker, in the same maroon colour used for unapproved
            ' rows.
            If ReportFilters(7) = "Y" Then
                Lbl_Footer1.Text = "* For Unapproved Vouchers"
                Lbl_Footer1.ForeColor = Color.Maroon
            End If
            ' The totals array is replaced by what ReCalculateFooterValuesM returns for the filled
            ' list, with the running sums passed in.
            Throw_Total_Footer = StockValuationReport.ReCalculateFooterValuesM(MastList, Throw_Total_Footer)
            ' Ends a completed load with the same flag values and progress-bar state as the stop
            ' branch at the top.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub

End Class
