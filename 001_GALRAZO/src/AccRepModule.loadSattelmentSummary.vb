' Builds a settlement summary report in a ListView, with one row per series name and user name and
' one column per settlement mode. It first decides whether to run at all, then sets up the
' columns, the header labels and an SQL query. The column set depends on whether all series are
' chosen or one series whose configuration enables particular modes. Each result row is written
' into a fixed string array whose positions must match the column order. Running totals for the
' footer are added into the caller's array in place, and a total row is appended at the end.
Partial Public Class AccRepModule

    '#############################################################################
    '################ Sattelment Summary ###########################################
    '#############################################################################
    Public Sub loadSattelmentSummary(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        'Column Configuration And Check defalut values
        Dim strline() As String
        Dim UserTypeWhere As String

        ' This is a reload guard. When ReportReload is False the method runs and sets it to True.
        ' Any later call made with the refresh box checked while the flag is still True only sets
        ' the finished flags, hides the progress bar and returns, leaving the list as it is.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marking the flag here means the next call with RefreshReport checked takes the
            ' early-exit branch above, unless the caller clears ReportReload first.
            ReportReload = True
        End If


        'Set Label Header Row Data Here 
        LableHading.Text = "Settelment Summary"

        ' Both items and columns are cleared because the column set is rebuilt from the filters on
        ' every run. Stale columns would shift every cell index written later.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' This runs before the loop, which treats a blank footer slot as zero and adds each row's
        ' amount to it.
        Call BankBookPrintingReseting(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim BranchWhere As String
        Dim BranchName As String

        BranchWhere = ""

        ' A branch name of "ALL" adds no branch condition. So does any group mode other than ONE
        ' or GROUP. Those two modes differ only in the flag passed to ProprareGroupName, and each
        ' restricts seriescode to the list it returns.
        If ReportOptions.ReportBranchName <> "ALL" Then
            If ReportOptions.ReportBranchGroup = "ONE" Then
                BranchWhere = BranchWhere & " and seriescode in (" & ProprareGroupName(ReportOptions.ReportBranchName, False) & " ) "
            ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                BranchWhere = BranchWhere & " and seriescode in (" & ProprareGroupName(ReportOptions.ReportBranchName, True) & " ) "
            End If
        End If

        '###############################       For Vouvher Type 
        Dim SeriesNamewhere As String
        SeriesNamewhere = ""
        ' By default the query matches only the single voucher type named in ReportFilters(0). The
        ' two checks below replace that condition with a pair of types when ReportFilters(6) is
        ' "Y".
        SeriesNamewhere = " and  vchtype = " & ConvertVouchertypeForSQL(ReportFilters(0)) & " "

        ' Both conditions must hold. A "Y" flag with any other voucher type name keeps the
        ' single-type condition set above.
        If ReportFilters(6) = "Y" And ReportFilters(0) = "Sales" Then
            SeriesNamewhere = " and vchtype in (3,9) "
        End If
        If ReportFilters(6) = "Y" And ReportFilters(0) = "Purchase" Then
            SeriesNamewhere = " and vchtype in (2,10) "   '############# The VoucherType in pback and qouta
        End If

        ' These leading columns fix the first cell positions. Series is 0 and Added By is 1. Total
        ' Bills is 2 only when ReportFilters(4) is "Y", and that pushes Party Amt and every
        ' settlement column one place to the right.
        MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
        End If
        '#############################       For Cash
        '####################    Description Column 
        Dim SettlementEnable(13) As Boolean
        Dim indexSettle As Integer
        indexSettle = 0
        '/////////////////////// REad sattelment colum value 
        MastList.Columns.Add("Party Amt", 139, HorizontalAlignment.Right)
        ' With all series selected, all twelve settlement columns are shown with fixed captions,
        ' and SettlementEnable(0) to (11) are all set. These flags later decide which amounts the
        ' loop reads, so their order must match the order the columns are added.
        If ReportFilters(1) = "--All Series--" Then
            MastList.Columns.Add("Cash Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(0) = True

            MastList.Columns.Add("Card1 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(1) = True

            MastList.Columns.Add("Card2 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(2) = True

            MastList.Columns.Add("Card3 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(3) = True

            MastList.Columns.Add("Card4 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(4) = True

            MastList.Columns.Add("Card5 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(5) = True

            MastList.Columns.Add("Card6 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(6) = True

            MastList.Columns.Add("Card7 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(7) = True

            MastList.Columns.Add("Card8 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(8) = True

            MastList.Columns.Add("Card9 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(9) = True

            MastList.Columns.Add("Card10 Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(10) = True


            MastList.Columns.Add("Cheque Amt", 138, HorizontalAlignment.Right)
            SettlementEnable(11) = True


        Else
            ' For a single series, the voucher series configuration is loaded for the code found
            ' from the series name and voucher type. Only the modes it enables get a column and a
            ' flag.
            _voucherSeriesConfig = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(1), CInt(ConvertVouchertypeForSQL(ReportFilters(0)))), "", 0)


            ' Each mode follows the same pattern: a non-empty caption from the configuration is
            ' used as the header, otherwise the name of the mode's configured account is used.
            ' Skipping a disabled mode leaves no gap, so later columns move left.
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCash = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(0) = True
                indexSettle += 1
            End If

            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard1 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(1) = True
                indexSettle += 1
            End If

            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard2 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(2) = True
                indexSettle += 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard3 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(3) = True
                indexSettle += 1
            End If


            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard4 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(4) = True
                indexSettle += 1
            End If

            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard5 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(5) = True
                indexSettle += 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard6 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(6) = True
                indexSettle += 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard7 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(7) = True
                indexSettle += 1
            End If

            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard8 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(8) = True
                indexSettle += 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard9 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(9) = True
                indexSettle += 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard10 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(10) = True
                indexSettle += 1
            End If

            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCheque = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                    MastList.Columns.Add("" & MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                End If
                SettlementEnable(11) = True
                indexSettle += 1
            End If
        End If


        ' Details view is required for the columns and subitems to be shown at all.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        ' The series filter is shown as given, so the all-series choice appears here as its
        ' literal text.
        Lbl_Header2.Text = "Series Name : " & ReportFilters(1)

        ' The period header uses the full-text date format when the company date type matches
        ' DateFormatTag. Otherwise it uses day-month-year with dashes, for example From :
        ' 01-04-2023 To : 31-03-2024.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & GetDateInFullStringFormat(CDate(ReportFilters(2))) & " To : " & GetDateInFullStringFormat(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CType(ReportFilters(2), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy")
        End If

        ' There are 21 slots, and the widest row needs 16: series, user, total bills, party and
        ' twelve settlement modes, at indexes 0 to 15.
        ReDim strline(20)


        ' This is called once the columns exist and before any rows are added.
        Call GrapReportFront("SattelmentSummary", MastList)

        Dim dbLoad As ADODB.Recordset
        Dim qrystr As String
        Dim i As Integer


        ' The outer query sums the per-voucher figures from the inner query and groups them by
        ' series name and user name. That is why a row is keyed by name rather than by series
        ' code.
        qrystr = "select  "
        qrystr &= " sum( totalbil_1) as totalbil,sum(cash_1) as cash,sum(card_1) as card1,sum(card_2) as card2,sum(card_3) as card3,sum(card_4) as card4,sum(card_5) as card5 "
        qrystr &= " ,sum(card_6) as card6,sum(card_7) as card7,sum(card_8) as card8,sum(card_9) as card9,sum(card_10) as card10 ,sum(cheque_1) as cheque,sum(party_1) as party,seriesname,usname "
        qrystr &= "  from ("
        ' The inner query groups by seriescode and vchcode, so it yields one row per voucher. Its
        ' count is that voucher's number of settlement rows, so totalbil matches the voucher count
        ' only when each voucher has one settlement row. The series name and user name are looked
        ' up per voucher through correlated subqueries.
        qrystr &= "select seriescode,count(vchcode) as totalbil_1 ,sum(cashamt) as cash_1,sum(card1amt) as card_1,sum(card2amt) as card_2,sum(card3amt) as card_3,sum(card4amt) as card_4,sum(card5amt) as card_5,sum(card6amt) as card_6,sum(card7amt) as card_7,sum(card8amt) as card_8,sum(card9amt) as card_9,sum(card10amt) as card_10,sum(chequeamt) as cheque_1,sum(partyamt) as party_1 "
        qrystr &= " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
        qrystr &= " ,(select username from tran1 where vchcode = settlement.vchcode) as usname"
        qrystr &= " from settlement "
        qrystr &= " where "
        ' The date range is inclusive at both ends. The voucher type and branch conditions built
        ' earlier are added directly after it.
        qrystr = qrystr & "  dated >= " & FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & SeriesNamewhere & BranchWhere

        ' Unless ReportFilters(5) is "Y", only vouchers whose tran1 row has a non-zero v40 are
        ' included.
        If ReportFilters(5) <> "Y" Then
            qrystr &= " and vchcode in (select vchcode from tran1 where v40 <> 0)"
        End If
        ' The all-series case adds nothing. A single series is limited by the same name-to-code
        ' lookup used to load its configuration, so the rows and the columns describe the same
        ' series.
        If ReportFilters(1) = "--All Series--" Then
            qrystr &= "  "
        Else
            qrystr &= " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(1), CInt(ConvertVouchertypeForSQL(ReportFilters(0)))) & " "
        End If

        ' The inner grouping must include vchcode so that the user-name subquery, which is keyed
        ' on vchcode, has a single value per group.
        qrystr &= " group by seriescode,vchcode "
        qrystr &= " ) as v"
        ' Rows with the same series name and user are merged even if they come from different
        ' series codes.
        qrystr &= "  group by seriesname,usname"


        dbLoad = New ADODB.Recordset

        ' The recordset assigned on the line above is replaced at once by the one this call
        ' returns.
        dbLoad = QueryExecutor.RunSqlQueryReturn(qrystr, 1)

        Dim itmdata As ListViewItem

        ''''''''''''''          'Set Column Footer Value As per Column
        ProgressCounter = 1
        i = 0
        ' An empty result skips the loop, adds no rows and leaves the footer array as it was
        ' reset.
        Do While Not dbLoad.EOF

            ' The loop stops at any row while reportAbort is True, and that includes the case
            ' where it is already True on entry, because this method sets it to True when it
            ' finishes. An aborted run closes the recordset but does not add the total row or hide
            ' the progress bar.
            If ReportOptions.reportAbort = True Then
                dbLoad.Close()
                Exit Sub
            End If


            ' The percentage is the 1-based row number over the record count. For example, with 4
            ' rows the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (ProgressCounter / dbLoad.RecordCount) * 100

            ProgressCounter = ProgressCounter + 1


            ' Every slot is blanked for each row, because a zero or null amount leaves its cell
            ' untouched. Without this the previous row's value would show through.
            strline(0) = ""
            strline(1) = ""
            strline(2) = ""
            strline(3) = ""
            strline(4) = ""
            strline(5) = ""
            strline(6) = ""
            strline(7) = ""
            strline(8) = ""
            strline(9) = ""
            strline(10) = ""
            strline(11) = ""
            strline(12) = ""
            strline(13) = ""
            strline(14) = ""
            strline(15) = ""
            strline(16) = ""
            strline(17) = ""
            strline(18) = ""
            strline(19) = ""
            strline(20) = ""
            ' The index i is rebuilt per row in column order. Every cell and footer slot below is
            ' addressed by it, so adding or removing a column means keeping this sequence in step.
            i = 0

            strline(i) = dbLoad.Fields("seriesname").Value

            i = i + 1

            strline(i) = dbLoad.Fields("usname").Value

            i = i + 1
            ' The bill count goes into the footer with 2 decimals, unlike the amounts, which use
            ' the currency decimal setting. A blank footer slot is first set to 0 so that CDbl can
            ' add to it.
            If ReportFilters(4) = "Y" Then
                strline(i) = dbLoad.Fields("totalbil").Value
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("totalbil").Value), 2)
                i = i + 1
            End If

            ' Null or zero amounts leave the cell empty and add nothing to the footer. The zero
            ' test compares the formatted value, so an amount that rounds to zero at the currency
            ' precision is also treated as empty.
            If IsDBNull(dbLoad.Fields("party").Value) = True OrElse FormatAmount(dbLoad.Fields("party").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
            Else
                strline(i) = FormatAmount(dbLoad.Fields("party").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("party").Value), DefaultInfoSettings.CurrencyDecimalPlace)
            End If

            ' The index moves on even when the cell stays empty, so the next value still lands
            ' under its own column.
            i = i + 1


            ' Each settlement block reads its field only when its flag is set, and only then moves
            ' i on. Without Total Bills, party is at 2 and cash at 3. If cash is disabled, card1
            ' moves up from 4 to 3.
            If SettlementEnable(0) = True Then
                If IsDBNull(dbLoad.Fields("cash").Value) = True OrElse FormatAmount(dbLoad.Fields("cash").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("cash").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("cash").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '###############################################################################################################################

            If SettlementEnable(1) = True Then
                ' The pattern is the same as cash. The field name is the alias from the outer
                ' query, and the flag index follows the order in which the columns were added.
                If IsDBNull(dbLoad.Fields("card1").Value) = True OrElse FormatAmount(dbLoad.Fields("card1").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card1").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If

            '##########################################################################################################################

            If SettlementEnable(2) = True Then
                If IsDBNull(dbLoad.Fields("card2").Value) = True OrElse FormatAmount(dbLoad.Fields("card2").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card2").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '###########################################################################################################################

            If SettlementEnable(3) = True Then
                If IsDBNull(dbLoad.Fields("card3").Value) = True OrElse FormatAmount(dbLoad.Fields("card3").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card3").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If

            '#########################################################################################################################
            If SettlementEnable(4) = True Then
                If IsDBNull(dbLoad.Fields("card4").Value) = True OrElse FormatAmount(dbLoad.Fields("card4").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card4").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card4").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '#########################################################################################################################################

            If SettlementEnable(5) = True Then
                If IsDBNull(dbLoad.Fields("card5").Value) = True OrElse FormatAmount(dbLoad.Fields("card5").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card5").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '#########################################################################################################################################
            If SettlementEnable(6) = True Then
                If IsDBNull(dbLoad.Fields("card6").Value) = True OrElse FormatAmount(dbLoad.Fields("card6").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card6").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card6").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '#########################################################################################################################################

            If SettlementEnable(7) = True Then
                If IsDBNull(dbLoad.Fields("card7").Value) = True OrElse FormatAmount(dbLoad.Fields("card7").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card7").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '#########################################################################################################################################

            If SettlementEnable(8) = True Then
                If IsDBNull(dbLoad.Fields("card8").Value) = True OrElse FormatAmount(dbLoad.Fields("card8").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card8").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card8").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If
            '#####################################################################################################################################################3


            If SettlementEnable(9) = True Then
                If IsDBNull(dbLoad.Fields("card9").Value) = True OrElse FormatAmount(dbLoad.Fields("card9").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card9").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card9").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If

            '#####################################################################################################################################################3
            If SettlementEnable(10) = True Then
                If IsDBNull(dbLoad.Fields("card10").Value) = True OrElse FormatAmount(dbLoad.Fields("card10").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("card10").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("card10").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If

            '########################################################################################################################################3
            If SettlementEnable(11) = True Then
                If IsDBNull(dbLoad.Fields("cheque").Value) = True OrElse FormatAmount(dbLoad.Fields("cheque").Value, DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then
                Else
                    strline(i) = FormatAmount(dbLoad.Fields("cheque").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = FormatAmount(CDbl(Throw_Total_Footer(i)) + CDbl(dbLoad.Fields("cheque").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                End If
                i = i + 1
            End If

            ' All 21 slots are passed to the ListViewItem, not just those that have columns.
            itmdata = New ListViewItem(strline)

            ' The tag holds a semicolon-separated record: a fixed report key, the voucher type,
            ' this row's series name, both dates and the filter flags 5 and 6, each followed by a
            ' semicolon. The user name and the branch are not included.
            itmdata.Tag = "SattelmentDetails" & ";" & ReportFilters(0) & ";" & dbLoad.Fields("seriesname").Value & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";"
            MastList.Items.Add(itmdata)

            dbLoad.MoveNext()

        Loop
        ' The recordset is closed only after the last row is read, so it is not reused.
        dbLoad.Close()

        ' The total row is built from the accumulated footer, and the result replaces the caller's
        ' array through the ByRef parameter.
        Throw_Total_Footer = AddTotalColumn(MastList, Throw_Total_Footer)
        ' These flags are set on normal completion just as in the early-exit path. A caller must
        ' reset reportAbort before the next full run, or the loop above stops at its first row.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
