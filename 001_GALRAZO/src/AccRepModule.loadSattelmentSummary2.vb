' Builds the settlement summary report in a ListView, with one row per series holding the bill
' count, cash, up to ten card amounts, cheque and party totals from the settlement table within a
' date range. ReportFilters supplies the series name at index 0, the from and to dates at 1 and 2,
' and at index 3 a "Y" flag that turns on the bill count column. The columns are laid out first,
' and the row loop must then fill MasterListItems in exactly the same order, so that cell index
' and column index agree. When one series is chosen, the seriesconfig flags b36 to b45 decide
' which card columns exist, both in the column layout and in the row loop. Each cell is also added
' into the caller's Throw_Total_Footer slot with the same index, which gives running column
' totals. ReportReload and the shared ReportOptions flags tmpentercnt and reportAbort carry the
' load state between calls.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' The ByRef labels and arrays are written for the caller: the headers get the series and date
    ''' range, and Throw_Total_Footer receives the per-column totals as text. PrgressBar is passed
    ''' ByVal, but because it is a reference type its Value and Visible changes still reach the
    ''' control passed in.
    ''' </summary>
    Public Sub loadSattelmentSummary2(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar,
                       ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList,
                       ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label,
                       ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label,
                       ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        '*************************************************************
        '*******************Sales Invoice Details Report **********
        '*************************************************************
        Dim mender, mcount, M_Table_Insert_Reccount, Mcmp_CompanyCode As Integer, MTranTyp As Integer

        Dim mEndday As Double, Mthrowdiff As Double

        Dim mcolumnwidth As Integer
        Dim s As String, Mprevious_bank As String
        Dim Mvar As String, Mvar1 As String
        ' MasterListItems holds one row's cell texts; index 0 is the series name and the later
        ' indexes follow the column order built below.
        Dim MasterListItems() As String
        Dim MLitems As ListViewItem
        Dim Mrs As ADODB.Recordset
        Dim Mrs1 As ADODB.Recordset
        Dim M_Cmp_CityCode As String
        Dim M_Percent As Double
        Dim MtotalRec As Integer
        ' Mrecptnocol is the next cell index to fill in the current row, and it also selects the
        ' matching Throw_Total_Footer slot.
        Dim Mrecptnocol As Integer
        Dim mstr As String
        Dim Mcom As String
        Dim MRs2 As ADODB.Recordset
        Dim MRs29 As ADODB.Recordset
        Dim Mrs3 As ADODB.Recordset
        Dim Mrs4 As ADODB.Recordset
        Dim msqlstring As String
        ' When the refresh box is checked and a load has already set ReportReload, the report is
        ' not rebuilt. The method sets the same completion flags as the normal end, hides the
        ' progress bar and returns with the ListView as it was.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Marks that a load has run, so a later call with RefreshReport checked takes the
            ' early-exit branch above.
            ReportReload = True
            LableHading.Text = "Settelment Summary"
            ' Both rows and columns are cleared because the column set differs between series and
            ' between the layouts with and without the bill count.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Headers, footers and the totals array are prepared before any column or row is
            ' added. The loop below adds into Throw_Total_Footer by column index, so the array
            ' must have a slot for the highest index used.
            StockValuationReport.PrepareHeadersFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)



            ' All-series mode shows all ten card columns, matching the row loop, which in this
            ' mode fills all ten card cells without reading any series configuration.
            If ReportFilters(0) = "--All Series--" Then
                If ReportFilters(3) = "Y" Then
                    ' Each column is 17.25 * 8 = 138 pixels wide. With the bill count shown there
                    ' are 15 columns: series, bills, cash, ten cards, cheque and party, at cell
                    ' indexes 0 to 14.
                    MastList.Columns.Add("Series", CInt(17.25 * 8), HorizontalAlignment.Left)
                    MastList.Columns.Add("Total Bills", CInt(17.25 * 8), HorizontalAlignment.Left)
                    MastList.Columns.Add("Cash Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card1 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card2 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card3 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card4 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card5 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card6 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card7 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card8 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card9 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card10 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Cheque Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    ' (17.25 * 8) + 1 = 139, one pixel wider than the other columns.
                    MastList.Columns.Add("Amt Dr to Party", CInt((17.25 * 8) + 1), HorizontalAlignment.Right)
                Else
                    ' Without the bill count there are 14 columns at indexes 0 to 13. Series,
                    ' cash, Card1 to Card3 and cheque are 19.75 * 8 = 158 pixels wide, while Card4
                    ' to Card10 keep 138.
                    MastList.Columns.Add("Series", CInt(19.75 * 8), HorizontalAlignment.Left)
                    MastList.Columns.Add("Cash Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card1 Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card2 Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card3 Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card4 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card5 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card6 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card7 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card8 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card9 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Card10 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                    MastList.Columns.Add("Cheque Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                    ' 20 * 8 is integer arithmetic giving 160 pixels, so no CInt is needed here.
                    MastList.Columns.Add("Amt Dr to Party", 20 * 8, HorizontalAlignment.Right)

                End If
            Else

                Dim msqlstringmac As String, rsmac As Recordset, moption As Boolean
                ' For a single series, MasterSeriesName2Code turns the name into its code and that
                ' series' seriesconfig row is read. Fields b36 to b45 each enable one card column,
                ' Card1 to Card10 in order, when they are not zero.
                msqlstringmac = "select b36,b37,b38,b39,b40,b41,b42,b43,b44,b45 from seriesconfig where code=" & AppGlobals.MasterData.MasterSeriesName2Code((ReportFilters(0)), 9) & " "
                rsmac = New Recordset
                rsmac = AppGlobals.QueryExecutor.RunSqlQueryReturn(msqlstringmac, 1)
                ' Card columns are added only when the series has a seriesconfig row. The order of
                ' columns must match the order in which the row loop fills MasterListItems.
                If rsmac.RecordCount <> 0 Then
                    If ReportFilters(3) = "Y" Then
                        MastList.Columns.Add("Series", CInt(17.25 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Total Bills", CInt(17.25 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Cash Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        ' Each nonzero flag adds its card column in turn, so disabled cards leave
                        ' no gap. Example: with the bill count on and only b36 and b38 set, Card1
                        ' is at index 3, Card3 at 4, Cheque at 5 and party at 6.
                        If rsmac.Fields("b36").Value <> 0 Then MastList.Columns.Add("Card1 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b37").Value <> 0 Then MastList.Columns.Add("Card2 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b38").Value <> 0 Then MastList.Columns.Add("Card3 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b39").Value <> 0 Then MastList.Columns.Add("Card4 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b40").Value <> 0 Then MastList.Columns.Add("Card5 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b41").Value <> 0 Then MastList.Columns.Add("Card6 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b42").Value <> 0 Then MastList.Columns.Add("Card7 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b43").Value <> 0 Then MastList.Columns.Add("Card8 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b44").Value <> 0 Then MastList.Columns.Add("Card9 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b45").Value <> 0 Then MastList.Columns.Add("Card10 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Cheque Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt Dr to Party", CInt((17.25 * 8) + 1), HorizontalAlignment.Right)
                    Else

                        MastList.Columns.Add("Series", CInt(19.75 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Cash Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b36").Value <> 0 Then MastList.Columns.Add("Card1 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b37").Value <> 0 Then MastList.Columns.Add("Card2 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b38").Value <> 0 Then MastList.Columns.Add("Card3 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b39").Value <> 0 Then MastList.Columns.Add("Card4 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b40").Value <> 0 Then MastList.Columns.Add("Card5 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b41").Value <> 0 Then MastList.Columns.Add("Card6 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b42").Value <> 0 Then MastList.Columns.Add("Card7 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b43").Value <> 0 Then MastList.Columns.Add("Card8 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b44").Value <> 0 Then MastList.Columns.Add("Card9 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        If rsmac.Fields("b45").Value <> 0 Then MastList.Columns.Add("Card10 Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Cheque Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt Dr to Party", 20 * 8, HorizontalAlignment.Right)

                    End If

                Else
                    ' With no seriesconfig row no card columns are added. The row loop likewise
                    ' skips every card cell, because its own lookup of the same row also finds
                    ' nothing.
                    If ReportFilters(3) = "Y" Then
                        MastList.Columns.Add("Series", CInt(17.25 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Total Bills", CInt(17.25 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Cash Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Cheque Amt", CInt(17.25 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt Dr to Party", CInt((17.25 * 8) + 1), HorizontalAlignment.Right)
                    Else
                        MastList.Columns.Add("Series", CInt(19.75 * 8), HorizontalAlignment.Left)
                        MastList.Columns.Add("Cash Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Cheque Amt", CInt(19.75 * 8), HorizontalAlignment.Right)
                        MastList.Columns.Add("Amt Dr to Party", 20 * 8, HorizontalAlignment.Right)
                    End If
                End If
            End If
            ' Details view is needed for the column headers and subitems to show, and full-row
            ' select highlights the whole series row.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            ' Header2 shows the filter text as given, so all-series mode prints "--All Series--".
            Lbl_Header2.Text = "Series Name : " & ReportFilters(0)
            ' Dates go through FormatCompanyDate when the company date type equals DateFormatTag,
            ' and otherwise use a fixed day-month-year pattern. Both paths parse ReportFilters(1)
            ' and (2) with CDate, which throws if the text is not a valid date.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header3.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
            Else
                Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If


            ' The 21 slots, 0 to 20, cover the widest layout, which uses indexes 0 to 14.
            ReDim MasterListItems(0 To 20)
            ' Column settings are applied under the "SattelmentSummary" key after all columns
            ' exist and before any row is added.
            StockValuationReport.FillColumnSetting("SattelmentSummary", MastList)
            ' Aggregates settlement rows per series: a count of vouchers plus sums of the cash,
            ' ten card, cheque and party amounts. The series name comes from master1 through a
            ' correlated subquery on the series code.
            s = "select seriescode,count(vchcode) as totalbil ,sum(cashamt) as cash,sum(card1amt) as card1,sum(card2amt) as card2,sum(card3amt) as card3,sum(card4amt) as card4,sum(card5amt) as card5,sum(card6amt) as card6,sum(card7amt) as card7,sum(card8amt) as card8,sum(card9amt) as card9,sum(card10amt) as card10,sum(chequeamt) as cheque,sum(partyamt) as party "
            s += " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
            s += " from settlement "
            ' Only vchtype 9 settlements count. Any voucher whose code appears in tran1 with
            ' adjrectype 25 or 8 and vchtype 2 or 9 is left out.
            s += " where vchtype=9  and vchcode not in(select vchcode from tran1 as t where t.adjrectype in(25,8) and t.vchtype in(2,9)) "
            ' Both date bounds are inclusive, and each is built with FormatDateLiteral from the
            ' filter text.
            s += "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
            ' All-series mode adds no series condition. Otherwise the query is restricted to one
            ' series code, so the grouped result then has at most one row.
            If ReportFilters(0) = "--All Series--" Then
                s += "  "
            Else
                s += " and seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code((ReportFilters(0)), 9) & " "
            End If
            ' Grouping by seriescode yields one result row, and so one ListView row, per series.
            s += " group by seriescode "

            Mrs = New Recordset
            Mrs = AppGlobals.QueryExecutor.RunSqlQueryReturn(s, 1)
            ' ProgressCounter counts the row being processed, starting at 1, so the last row sets
            ' the bar to 100.
            ProgressCounter = 1
            Mrecptnocol = 1
            ' A recordset with no rows is at EOF at once, so the list keeps only its columns and
            ' no footer slot is added to.
            While Not Mrs.EOF
                ' The shared abort flag is checked before each row, so the load can be stopped
                ' between rows; rows already added stay in the list.
                If StockValuationReport.ReportOptions.reportAbort Then Exit Sub
                ' Example with 3 rows: CInt(1 / 3 * 100) = 33, CInt(2 / 3 * 100) = 67, and CInt(3
                ' / 3 * 100) = 100.
                PrgressBar.Value = CInt(ProgressCounter / Mrs.RecordCount * 100)
                ProgressCounter = ProgressCounter + 1
                ' The array is reused across rows, so blanking every slot gives each index past
                ' the last filled cell a known empty value.
                MasterListItems(0) = ""
                MasterListItems(1) = ""
                MasterListItems(2) = ""
                MasterListItems(3) = ""
                MasterListItems(4) = ""
                MasterListItems(5) = ""
                MasterListItems(6) = ""
                MasterListItems(7) = ""
                MasterListItems(8) = ""
                MasterListItems(9) = ""
                MasterListItems(10) = ""
                MasterListItems(11) = ""
                MasterListItems(12) = ""
                MasterListItems(13) = ""
                MasterListItems(14) = ""
                MasterListItems(15) = ""
                MasterListItems(16) = ""
                MasterListItems(17) = ""
                MasterListItems(18) = ""
                MasterListItems(19) = ""
                MasterListItems(20) = ""

                ' Filling restarts at index 1 for each row, after the series name at index 0.
                Mrecptnocol = 1
                MasterListItems(0) = Mrs.Fields("seriesname").Value
                If ReportFilters(3) = "Y" Then
                    ' The bill count is shown as the query returns it, but its footer slot is
                    ' formatted with 2 decimals like the amounts.
                    MasterListItems(Mrecptnocol) = Mrs.Fields("totalbil").Value
                    ' A blank footer slot is first set to 0 so the addition has a number to start
                    ' from. The array is String, so the running total is held as text and
                    ' converted back to a number on each addition.
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    ' Example: for a blank slot, a first row with 12 bills gives FormatAmount(0 +
                    ' 12, 2). A second row with 5 adds 5 to that text read back as a number,
                    ' giving the formatted 17.
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("totalbil").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                End If
                ' The cash cell uses the currency decimal setting, while its footer total uses 2
                ' decimals.
                MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("cash").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                    Throw_Total_Footer(Mrecptnocol) = 0
                End If
                Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("cash").Value), 2)
                ' Each cell advances Mrecptnocol by one, which keeps cell index, column index and
                ' footer slot in step.
                Mrecptnocol = Mrecptnocol + 1
                ' All-series mode fills all ten card cells in order, matching the ten card columns
                ' added for this mode.
                If ReportFilters(0) = "--All Series--" Then
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card1").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    ' The same pattern repeats for cards 2 to 10: fill the cell at the current
                    ' index, add to the footer slot at the same index, then advance the index.
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card2").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card3").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card3").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card4").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card4").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card5").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card6").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card6").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card7").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card7").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card8").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card8").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card9").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card9").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                    MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card10").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                        Throw_Total_Footer(Mrecptnocol) = 0
                    End If
                    Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card10").Value), 2)
                    Mrecptnocol = Mrecptnocol + 1
                Else

                    ' Single-series mode reads the same seriesconfig row again so that the cells
                    ' follow the same flags used to build the columns. Because the grouped query
                    ' returns at most one row here, this lookup runs at most once per load.
                    Dim msqlstringmac As String, rsmac As Recordset, moption As Boolean
                    msqlstringmac = "select b36,b37,b38,b39,b40,b41,b42,b43,b44,b45 from seriesconfig where code=" & AppGlobals.MasterData.MasterSeriesName2Code((ReportFilters(0)), 9) & " "
                    rsmac = New Recordset
                    rsmac = AppGlobals.QueryExecutor.RunSqlQueryReturn(msqlstringmac, 1)
                    ' No seriesconfig row means no card cells, which matches the layout that then
                    ' has no card columns.
                    If rsmac.RecordCount <> 0 Then
                        ' Each enabled card takes the next free index. A card whose flag is zero
                        ' gets no cell and adds nothing to any footer slot.
                        If rsmac.Fields("b36").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card1").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1

                        End If
                        If rsmac.Fields("b37").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card2").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b38").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card3").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card3").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b39").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card4").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card4").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b40").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card5").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b41").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card6").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card6").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b42").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card7").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card7").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b43").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card8").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card8").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b44").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card9").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card9").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                        If rsmac.Fields("b45").Value <> 0 Then
                            MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("card10").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                                Throw_Total_Footer(Mrecptnocol) = 0
                            End If
                            Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("card10").Value), 2)
                            Mrecptnocol = Mrecptnocol + 1
                        End If
                    End If

                End If

                ' Cheque and party cells use the currency decimal setting, as cash and cards do.
                MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("cheque").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                    Throw_Total_Footer(Mrecptnocol) = 0
                End If
                ' The cheque cell follows the last card cell. It lands at index 13 with the bill
                ' count on and all ten cards, or at 5 in the single-series example with only Card1
                ' and Card3.
                Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("cheque").Value), 2)
                Mrecptnocol = Mrecptnocol + 1
                ' Party is the last cell, and Mrecptnocol is not advanced after it because no
                ' column follows.
                MasterListItems(Mrecptnocol) = NumberToWords.FormatAmount(Mrs.Fields("party").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Mrecptnocol))) = 0 Then
                    Throw_Total_Footer(Mrecptnocol) = 0
                End If
                Throw_Total_Footer(Mrecptnocol) = NumberToWords.FormatAmount(Throw_Total_Footer(Mrecptnocol) + CDbl(Mrs.Fields("party").Value), 2)
                ' The ListViewItem takes index 0 as its text and each later slot as a subitem;
                ' only subitems with a matching column are shown.
                MLitems = New ListViewItem(MasterListItems)
                ' The tag holds the key "SattelmentDetails", the series name and the two filter
                ' dates, separated by semicolons and ending in one. Splitting it on ";" therefore
                ' gives five parts, the last one empty.
                MLitems.Tag = "SattelmentDetails;" & Mrs.Fields("seriesname").Value & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";"
                MastList.Items.Add(MLitems)
                ' MoveNext is the only advance in the loop, so the loop ends at EOF after the last
                ' grouped row.
                Mrs.MoveNext()

            End While

            ' Normal completion sets the same flags as the early-exit branch and hides the
            ' progress bar. DoEvents lets the form repaint before control returns.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If


    End Sub

End Class
