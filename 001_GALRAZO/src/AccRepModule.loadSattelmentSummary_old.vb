' Builds a settlement summary report in a ListView. It lays out one column per enabled payment
' mode, runs a two-level grouped SQL query over the settlement table, and adds one row per series
' and user, keeping running footer totals as it goes. When all series are shown, the column set
' comes from the shared VoucherSeries settlement config. For a single chosen series it comes from
' that series' seriesconfig switches b35 to b46. The row-filling code must test the same switches
' in the same order so each value lands under its heading. ReportOptions.reportAbort and the ByRef
' ReportReload flag carry state between calls and decide whether a call rebuilds the report or
' just stops.
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the voucher type name tested against "Sales" and
    ''' "Purchase", 1 a series name or "--All Series--", 2 and 3 the from and to dates, 4 "Y" to add
    ''' a bill-count column, 5 anything but "Y" to keep only vouchers whose tran1.v40 is non-zero,
    ''' and 6 "Y" to widen the voucher-type filter. Throw_Total_Footer is indexed by list column and
    ''' receives running totals, so it needs at least as many slots as columns added.
    ''' </summary>
    Public Sub loadSattelmentSummary_old(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' One-based count of rows processed so far, used only to work out the progress percentage.
        Dim ToOffsetLed As Long
        ' Cell texts of one list row, indexed by column position and filled left to right through
        ' TotalColm.
        Dim ItmVal() As String
        Dim MastItm As ListViewItem
        Dim rs As ADODB.Recordset
        Dim condstr As String
        Dim newsubqri As String
        ' Holds the seriesconfig switch row that decides which payment columns exist for a single
        ' chosen series.
        Dim CardRs As ADODB.Recordset
        ' Next free column index in the current row; it must advance exactly as the
        ' header-building code added columns, or cells and footer totals shift under the wrong
        ' headings.
        Dim TotalColm As Integer

        ' When the refresh box is ticked and a load has already been started through this flag,
        ' the call only sets the abort flag the row loop checks, hides the bar and returns,
        ' leaving the list as it is. Otherwise the report is rebuilt from scratch.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' Lets pending window messages run so the hidden progress bar is repainted before
            ' returning.
            Application.DoEvents()
            Exit Sub
        Else
            ' Set at the start of a rebuild, so a later call with the refresh box ticked takes the
            ' early-exit branch above; the parameter is ByRef, so the caller sees the change.
            ReportReload = True
            LableHading.Text = "Settelment Summary"
            ' Both items and columns are cleared because the code below adds columns from index 0
            ' and relies on their order matching the cell order of each row.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Called before any column is built, and given the same footer array this method then
            ' adds totals into.
            set_TtlHdngFtrSalesman(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            condstr = ""
            ' Default voucher-type filter: just the code DecideVchType gives for the type name in
            ' filter 0. Every condstr starts with " and " because it is appended straight after
            ' the date range in the WHERE clause.
            condstr = " and  vchtype = " & DecideVchType(ReportFilters.Item(0)) & " "


            ' With filter 6 set to "Y" the single-type clause is replaced, not extended; for
            ' "Sales" the query then matches voucher types 3 and 9 instead of the one decided
            ' above. Other type names keep the default clause.
            If ReportFilters.Item(6) = "Y" And ReportFilters.Item(0) = "Sales" Then
                condstr = " and vchtype in (3,9) "
            End If
            ' Same widening for "Purchase", matching voucher types 2 and 10.
            If ReportFilters.Item(6) = "Y" And ReportFilters.Item(0) = "Purchase" Then
                condstr = " and vchtype in (2,10) "
            End If
            ' All-series mode: the payment columns come from the settlement switches in the shared
            ' VoucherSeries config as it stands at this point, and that one set of columns is used
            ' for the rows of every series.
            If ReportFilters.Item(1) = "--All Series--" Then
                ' Series and Added By are always columns 0 and 1; the row loop writes seriesname
                ' and usname into them.
                MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)

                MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)
                ' The optional bill-count column shifts every later column by one, which the row
                ' loop mirrors with the same filter test.
                If ReportFilters.Item(4) = "Y" Then
                    MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
                End If

                ' Each payment column is headed by its configured caption, or by the name of its
                ' linked account when the caption is blank. Cash comes first, then cards 1 to 10,
                ' cheque and the party column, and this order must match the row loop.
                If VoucherSeries.udtConfigEnaSettle.EnableCash = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCash = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                    End If
                End If


                ' Card columns follow the same caption-or-account-name rule; each is added only if
                ' its own Enable switch is set, so a disabled card leaves no gap.
                If VoucherSeries.udtConfigEnaSettle.EnableCard1 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard1 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                    End If
                End If

                If VoucherSeries.udtConfigEnaSettle.EnableCard2 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard2 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard3 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard3 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard4 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard4 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard5 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard5 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard6 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard6 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard7 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard7 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard8 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard8 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard9 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard9 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                If VoucherSeries.udtConfigEnaSettle.EnableCard10 = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCard10 = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' Cheque column sits after all ten card columns.
                If VoucherSeries.udtConfigEnaSettle.EnableCheque = True Then
                    If VoucherSeries.udtConfigEnaSettle.CaptionCheque = "" Then
                        MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                    End If
                End If
                ' Last column, with a fixed heading, present only when the party settlement
                ' account is enabled.
                If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                    MastList.Columns.Add("Amt Dr to Party", 138, HorizontalAlignment.Right)
                End If

            Else


                ' Single-series mode: the shared VoucherSeries is overwritten with the chosen
                ' series' config, so the caption, account and party switch reads below, and any
                ' later code reading VoucherSeries, see this series rather than whatever was
                ' loaded before.
                VoucherSeries = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(1), DecideVchType(ReportFilters.Item(0))), "", 0)

                ' Reads the twelve per-series switches: b35 drives cash, b36 to b45 cards 1 to 10,
                ' and b46 cheque, in the same order as the all-series branch.
                newsubqri = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & MasterData.MasterSeriesName2Code((ReportFilters.Item(1)), DecideVchType(ReportFilters.Item(0))) & " "

                CardRs = New ADODB.Recordset

                CardRs = QueryExecutor.RunSqlQueryReturn(newsubqri, 1)

                ' If the series has no seriesconfig row, no columns at all are added, not even
                ' Series or Added By.
                If CardRs.RecordCount <> 0 Then
                    MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)

                    MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)
                    If ReportFilters.Item(4) = "Y" Then
                        MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
                    End If
                    ' A switch value of 0 hides its column and any other value shows it; captions
                    ' and account names still come from VoucherSeries.
                    If CardRs.Fields.Item("b35").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCash = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    ' b36 maps to card 1, and the mapping continues one-to-one up to b45 for card
                    ' 10.
                    If CardRs.Fields.Item("b36").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard1 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b37").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard2 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b38").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard3 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b39").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard4 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b40").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard5 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b41").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard6 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b42").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard7 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b43").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard8 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If

                    If CardRs.Fields.Item("b44").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard9 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    If CardRs.Fields.Item("b45").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCard10 = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                        End If
                    End If

                    ' b46 is the cheque switch.
                    If CardRs.Fields.Item("b46").Value <> 0 Then
                        If VoucherSeries.udtConfigEnaSettle.CaptionCheque = "" Then
                            MastList.Columns.Add("" & MasterData.MasterCode2Name(VoucherSeries.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                        Else
                            MastList.Columns.Add("" & VoucherSeries.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                        End If
                    End If
                    ' The party column is still decided by the VoucherSeries switch rather than a
                    ' seriesconfig flag, and here gets a width of 139 instead of 138.
                    If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                        MastList.Columns.Add("Amt Dr to Party", 139, HorizontalAlignment.Right)
                    End If

                End If

            End If


            ' Detail view is needed for the column headers to show; grid lines and full-row
            ' selection only affect display.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Shows the series filter text as given, so all-series mode prints "--All Series--".
            Lbl_Header2.Text = "Series Name : " & ReportFilters.Item(1)

            ' Date range heading: with the British date type the filters go through BritishDate;
            ' any other setting parses them with CDate and prints them as dd-MM-yyyy.
            If ReportOptions.Comp_CompanyDateType = BritishDateType Then
                Lbl_Header3.Text = "From : " & BritishDate(ReportFilters.Item(2)) & " To : " & BritishDate(ReportFilters.Item(3))
            Else
                Lbl_Header3.Text = "From : " & (Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")) & " To : " & (Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy"))
            End If

            ' Gives 21 cell slots, 0 to 20. The most columns either branch can add is 16 (Series,
            ' Added By, bill count, cash, ten cards, cheque and party), so every index TotalColm
            ' reaches fits.
            ReDim ItmVal(20)

            ' Called once the columns exist and before any row is added, with the report key and
            ' the list.
            MatchListtoTable("SattelmentSummary", MastList)
            Dim query As String
            ' Two-level query: the inner select groups settlement rows by series and voucher, and
            ' the outer one adds those per-voucher sums up again grouped by series name and user
            ' name, giving one result row per series and user.
            query = "select  "
            query = query & " sum( totalbil_1) as totalbil,sum(cash_1) as cash,sum(card_1) as card1,sum(card_2) as card2,sum(card_3) as card3,sum(card_4) as card4,sum(card_5) as card5 "
            query = query & " ,sum(card_6) as card6,sum(card_7) as card7,sum(card_8) as card8,sum(card_9) as card9,sum(card_10) as card10 ,sum(cheque_1) as cheque,sum(party_1) as party,seriesname,usname "
            query = query & "  from ("
            ' Per voucher, count(vchcode) is that voucher's number of settlement rows, so the
            ' outer totalbil is a sum of row counts; for example, two vouchers with one and two
            ' settlement rows give 3. The amount columns are per-voucher sums of each payment
            ' mode.
            query = query & "select seriescode,count(vchcode) as totalbil_1 ,sum(cashamt) as cash_1,sum(card1amt) as card_1,sum(card2amt) as card_2,sum(card3amt) as card_3,sum(card4amt) as card_4,sum(card5amt) as card_5,sum(card6amt) as card_6,sum(card7amt) as card_7,sum(card8amt) as card_8,sum(card9amt) as card_9,sum(card10amt) as card_10,sum(chequeamt) as cheque_1,sum(partyamt) as party_1 "
            ' Series name is looked up from master1 by seriescode and the user from tran1 by
            ' voucher code; these two values become the outer grouping keys.
            query = query & " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
            query = query & " ,(select username from tran1 where vchcode = settlement.vchcode) as usname"
            query = query & " from settlement "
            query = query & " where "
            ' Both date bounds are inclusive, and condstr adds the voucher-type clause built
            ' above. The filter values go through CDate, so a date string that cannot be parsed
            ' raises an error here.
            query = query & "  dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(3)), 0, False) & condstr
            ' Unless filter 5 is "Y", vouchers whose tran1 row has v40 equal to 0 are left out.
            If ReportFilters.Item(5) <> "Y" Then
                query = query & " and vchcode in (select vchcode from tran1 where v40 <> 0)"
            End If
            ' All-series mode adds no series condition; otherwise the series name in filter 1 is
            ' turned into a code for the chosen voucher type.
            If ReportFilters.Item(1) = "--All Series--" Then
                query = query & "  "
            Else
                query = query & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(1), DecideVchType(ReportFilters.Item(0))) & " "
            End If
            ' Grouping by voucher here is what makes count(vchcode) a per-voucher count.
            query = query & " group by seriescode,vchcode "
            query = query & " ) as v"
            ' Outer grouping uses the looked-up names, so two series sharing a name, or users
            ' sharing a user name, merge into one row.
            query = query & "  group by seriesname,usname"

            rs = New ADODB.Recordset

            ' rs.RecordCount is used below as the progress denominator, so this recordset has to
            ' report its row count.
            rs = QueryExecutor.RunSqlQueryReturn(query, 1)

            ' ToOffsetLed starts at 1 so the first row already shows progress.
            ToOffsetLed = 1
            TotalColm = 0
            While rs.EOF = False
                ' Checked before each row. reportAbort must be False on entry, since this method
                ' sets it True at the end and never clears it; if it is still True the loop stops
                ' at the first row, leaving headers without rows and the progress bar visible.
                If ReportOptions.reportAbort = True Then
                    Exit Sub
                End If
                ' For example, with 4 result rows the bar shows 25, 50, 75 and 100 as rows 1 to 4
                ' are processed.
                PrgressBar.Value = (ToOffsetLed / rs.RecordCount) * 100
                ToOffsetLed += 1
                ' All 21 cells are blanked for each row so values from a previous row with more
                ' cells cannot show through.
                ItmVal(0) = ""
                ItmVal(1) = ""
                ItmVal(2) = ""
                ItmVal(3) = ""
                ItmVal(4) = ""
                ItmVal(5) = ""
                ItmVal(6) = ""
                ItmVal(7) = ""
                ItmVal(8) = ""
                ItmVal(9) = ""
                ItmVal(10) = ""
                ItmVal(11) = ""
                ItmVal(12) = ""
                ItmVal(13) = ""
                ItmVal(14) = ""
                ItmVal(15) = ""
                ItmVal(16) = ""
                ItmVal(17) = ""
                ItmVal(18) = ""
                ItmVal(19) = ""
                ItmVal(20) = ""
                ' Back to column 0 for this row.
                TotalColm = 0
                ' Takes the same branch as the header code, keyed on the same filter 1 test, so
                ' cells line up with headings.
                If ReportFilters.Item(1) = "--All Series--" Then
                    ' Series name and user name fill cells 0 and 1 and are not totalled.
                    ItmVal(TotalColm) = rs.Fields.Item("seriesname").Value
                    TotalColm = TotalColm + 1
                    ItmVal(TotalColm) = rs.Fields.Item("usname").Value
                    TotalColm = TotalColm + 1
                    ' Bill count goes into its cell unformatted but is added to the footer like
                    ' the amounts.
                    If ReportFilters.Item(4) = "Y" Then
                        ItmVal(TotalColm) = rs.Fields.Item("totalbil").Value
                        ' A blank footer slot is seeded with 0 so CDbl below does not fail on an
                        ' empty string.
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        ' Running footer total, passed to FormatAmount with 2 decimal places
                        ' whatever the currency setting; for example, a slot holding 3 and a row
                        ' count of 2 become FormatAmount(5, 2).
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("totalbil").Value), 2)
                        TotalColm = TotalColm + 1
                    End If

                    ' The cell uses the configured currency decimal places while the footer uses
                    ' 2, so cell and footer precision can differ.
                    If VoucherSeries.udtConfigEnaSettle.EnableCash = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("cash").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("cash").Value), 2)
                        TotalColm = TotalColm + 1
                    End If

                    ' Cards 1 to 10 follow the cash pattern, each tested with the same Enable
                    ' switch that added its header, so TotalColm stays in step with the columns.
                    If VoucherSeries.udtConfigEnaSettle.EnableCard1 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card1").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard2 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card2").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard3 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card3").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard4 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card4").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card4").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard5 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card5").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard6 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card6").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card6").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard7 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card7").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard8 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card8").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card8").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard9 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card9").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card9").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    If VoucherSeries.udtConfigEnaSettle.EnableCard10 = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card10").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card10").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                    ' Cheque amount, after the card cells.
                    If VoucherSeries.udtConfigEnaSettle.EnableCheque = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("cheque").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("cheque").Value), 2)
                        TotalColm = TotalColm + 1
                    End If

                    ' Party amount is the last cell when enabled.
                    If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                        ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("party").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                            Throw_Total_Footer(TotalColm) = 0
                        End If
                        Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("party").Value), 2)
                        TotalColm = TotalColm + 1
                    End If
                Else
                    ' Single-series mode reruns the same seriesconfig query for every result row;
                    ' the series code does not change inside the loop, so each run returns the
                    ' switches the headers were built from.
                    newsubqri = "select b35,b36,b37,b38,b39,b40,b41,b42,b43,b44,b45,b46 from seriesconfig where code=" & MasterData.MasterSeriesName2Code((ReportFilters.Item(1)), DecideVchType(ReportFilters.Item(0))) & " "


                    CardRs = New ADODB.Recordset

                    CardRs = QueryExecutor.RunSqlQueryReturn(newsubqri, 1)
                    ' With no seriesconfig row nothing is written and the row is still added with
                    ' all cells blank, matching the empty column set above.
                    If CardRs.RecordCount <> 0 Then

                        ' Same cell order as the all-series branch: series, user, optional bill
                        ' count, then payment modes.
                        ItmVal(TotalColm) = rs.Fields.Item("seriesname").Value
                        TotalColm = TotalColm + 1
                        ItmVal(TotalColm) = rs.Fields.Item("usname").Value
                        TotalColm = TotalColm + 1
                        If ReportFilters.Item(4) = "Y" Then
                            ItmVal(TotalColm) = rs.Fields.Item("totalbil").Value
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("totalbil").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        ' Each b-switch test repeats the header test for the same column, so a
                        ' switched-off mode gets neither a heading nor a cell.
                        If CardRs.Fields.Item("b35").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("cash").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("cash").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b36").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card1").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card1").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b37").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card2").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card2").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b38").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card3").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card3").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b39").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card4").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card4").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b40").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card5").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card5").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b41").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card6").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card6").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b42").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card7").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card7").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b43").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card8").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card8").Value), 2)
                            TotalColm = TotalColm + 1
                        End If

                        ' b44 and b45 feed the card 9 and card 10 cells.
                        If CardRs.Fields.Item("b44").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card9").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card9").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        If CardRs.Fields.Item("b45").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("card10").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("card10").Value), 2)
                            TotalColm = TotalColm + 1
                        End If

                        ' b46 feeds the cheque cell.
                        If CardRs.Fields.Item("b46").Value <> 0 Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("cheque").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("cheque").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                        ' As in the headers, the party cell follows the VoucherSeries switch of
                        ' the chosen series.
                        If VoucherSeries.udtConfigEnaSettle.EnableSettlementPartyAccount = True Then
                            ItmVal(TotalColm) = FormatAmount(rs.Fields.Item("party").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(TotalColm))) = 0 Then
                                Throw_Total_Footer(TotalColm) = 0
                            End If
                            Throw_Total_Footer(TotalColm) = FormatAmount(CDbl(Throw_Total_Footer(TotalColm)) + CDbl(rs.Fields.Item("party").Value), 2)
                            TotalColm = TotalColm + 1
                        End If
                    End If
                End If
                ' The item takes all 21 strings; slots past the last column hold blanks and have
                ' no column to show in.
                MastItm = New ListViewItem(ItmVal)
                ' Semicolon-separated tag: a fixed "SattelmentDetails" key, then the voucher type,
                ' this row's series name, the from and to dates, and filters 5 and 6, each
                ' followed by a semicolon. Code that reads it must split on ";" in this order.
                MastItm.Tag = "SattelmentDetails;" & ReportFilters.Item(0) & ";" & rs.Fields.Item("seriesname").Value & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(5) & ";" & ReportFilters.Item(6) & ";"
                MastList.Items.Add(MastItm)
                ' Advances the cursor; without it the loop would never reach EOF.
                rs.MoveNext()
            End While

            ' Finishing sets the same flags as the early-exit path, which is why a later load
            ' needs reportAbort reset before its loop can run.
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub
End Class
