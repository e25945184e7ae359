' Builds a settlement summary in a ListView with one row per series and user. It clears the list
' and the header and footer labels, then adds columns based on the report filters and, for a
' single series, on that series' settlement configuration. It runs one grouped SQL query over
' settlement left-joined to tran1 and fills the rows, adding each amount into the running totals
' in Throw_Total_Footer. The arEab flags are set while the columns are built and read again while
' the rows are filled, so values land under the right headers. ReportReload and the RefreshReport
' checkbox stop a repeat load, and ReportOptions.reportAbort can stop the row loop part way.
Imports ADODB
Imports System.Math

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the voucher type name, 1 is a series name or "--All
    ''' Series--", 2 and 3 are the from and to dates, 4 = "Y" adds a Total Bills column, 5 &lt;&gt;
    ''' "Y" limits rows to tran1.v40 &lt;&gt; 0, 6 = "ONE" limits rows to the user named in 7, and 8
    ''' = "Y" widens the voucher types for Sales and Purchase.
    ''' </summary>
    Public Sub loadSattelmentSummaryUser(ByRef LableHading As Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String,
                                    ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label,
                                    ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tvwItem As ListViewItem
        Dim RecDetails As ADODB.Recordset

        ' When the refresh box is ticked and the report has already loaded once, the method only
        ' resets the flags and hides the progress bar. Otherwise ReportReload is set to True, and
        ' because it is ByRef the caller keeps that value for the next call.
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True

        LableHading.Text = "Settelment Detail (User Wise)"

        '###### To Clear the List if already Values are present  
        MastList.Items.Clear()
        ' Columns are cleared as well as items because every column is added again below; without
        ' this a reload would duplicate every header.
        MastList.Columns.Clear()
        MastList.Refresh()

        ' This runs before the row loop, which adds onto whatever Throw_Total_Footer already holds
        ' and treats a blank entry as 0.
        Clear_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim sTypeWhere As String = ""
        '####### Final extract for and linked based on the arraylist
        sTypeWhere = " and  s.vchtype = " & GetVoucherTypeCode(ReportFilters(0)) & " "
        ' With filter 8 set to "Y", Sales covers codes 3 and 9 and Purchase covers 2 and 10,
        ' replacing the single-type condition. Any other type name keeps the single code.
        If ReportFilters(8) = "Y" And ReportFilters(0) = "Sales" Then
            sTypeWhere = " and s.vchtype in (3,9) "
        End If
        If ReportFilters(8) = "Y" And ReportFilters(0) = "Purchase" Then
            sTypeWhere = " and s.vchtype in (2,10) "
        End If
        Dim RowNo As Integer

        ' Indices 0 to 11 are used: 0 for cash, 1 to 10 for card1 to card10, and 11 for cheque. A
        ' True flag means the column exists, and the row loop writes a cell and advances its
        ' column cursor only for flagged modes.
        Dim arEab(13) As Boolean
        ' RowNo counts the payment columns added here, but the row loop resets it to 0 and uses it
        ' as its own column cursor.
        RowNo = 0

        '###### To Add the Columns into the listview
        MastList.Columns.Add("Series", 138, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By", 138, HorizontalAlignment.Left)
        If ReportFilters(4) = "Y" Then '##for total bills
            MastList.Columns.Add("Total Bills", 138, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Party Amt", 139, HorizontalAlignment.Right)

        ' With all series selected there is no single series configuration to read, so all twelve
        ' payment columns are added with fixed captions and every flag from 0 to 11 is set.
        If ReportFilters(1) = "--All Series--" Then

            MastList.Columns.Add("Cash Amt", 138, HorizontalAlignment.Right)
            arEab(0) = True
            MastList.Columns.Add("Card1 Amt", 138, HorizontalAlignment.Right)
            arEab(1) = True
            MastList.Columns.Add("Card2 Amt", 138, HorizontalAlignment.Right)
            arEab(2) = True
            MastList.Columns.Add("Card3 Amt", 138, HorizontalAlignment.Right)
            arEab(3) = True
            MastList.Columns.Add("Card4 Amt", 138, HorizontalAlignment.Right)
            arEab(4) = True
            MastList.Columns.Add("Card5 Amt", 138, HorizontalAlignment.Right)
            arEab(5) = True
            MastList.Columns.Add("Card6 Amt", 138, HorizontalAlignment.Right)
            arEab(6) = True
            MastList.Columns.Add("Card7 Amt", 138, HorizontalAlignment.Right)
            arEab(7) = True
            MastList.Columns.Add("Card8 Amt", 138, HorizontalAlignment.Right)
            arEab(8) = True
            MastList.Columns.Add("Card9 Amt", 138, HorizontalAlignment.Right)
            arEab(9) = True
            MastList.Columns.Add("Card10 Amt", 138, HorizontalAlignment.Right)
            arEab(10) = True
            MastList.Columns.Add("Cheque Amt", 138, HorizontalAlignment.Right)
            arEab(11) = True
        Else
            ' Loads the configuration of the chosen series into the class-level
            ' _voucherSeriesConfig. The series code comes from the series name plus the voucher
            ' type code. Only the payment modes that this configuration enables get a column.
            _voucherSeriesConfig = AppGlobals.Configuration.LoadVoucherSeriesConfig(AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(1), CInt(GetVoucherTypeCode(ReportFilters(0)))), "", 0)
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCash = True Then
                ' A blank caption falls back to the name of the mode's account, found from its
                ' code. This pattern repeats for each card mode and for cheque below.
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCash) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCash & "", 138, HorizontalAlignment.Right)
                End If
                arEab(0) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard1 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard1) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard1 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(1) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard2 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard2) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard2 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(2) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard3 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard3) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard3 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(3) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard4 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard4) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard4 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(4) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard5 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard5) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard5 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(5) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard6 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard6) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard6 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(6) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard7 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard7) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard7 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(7) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard8 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard8) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard8 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(8) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard9 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard9) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard9 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(9) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCard10 = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCard10) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCard10 & "", 138, HorizontalAlignment.Right)
                End If
                arEab(10) = True
                RowNo = RowNo + 1
            End If
            If _voucherSeriesConfig.udtConfigEnaSettle.EnableCheque = True Then
                If _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque = "" Then
                    MastList.Columns.Add("" & AppGlobals.MasterData.MasterCode2Name(_voucherSeriesConfig.udtConfigEnaSettle.AccountCheque) & "", 138, HorizontalAlignment.Right)
                Else
                    MastList.Columns.Add("" & _voucherSeriesConfig.udtConfigEnaSettle.CaptionCheque & "", 138, HorizontalAlignment.Right)
                End If
                arEab(11) = True
                RowNo = RowNo + 1
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Header 2 shows the series filter text as entered, including "--All Series--".
        Lbl_Header2.Text = "Series Name : " & ReportFilters(1)
        ' Dates use the shared display formatter when the company date type matches DateFormatTag,
        ' and the fixed dd-MM-yyyy pattern otherwise.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & FormatDisplayDate(CDate(ReportFilters(2))) & " To : " & FormatDisplayDate(CDate(ReportFilters(3)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        Dim arrval() As String
        ' There are 21 cells, indices 0 to 20. The widest row uses 16 of them: series, user, total
        ' bills, party, and twelve payment columns, so the cursor never passes index 15.
        ReDim arrval(20)

        '###### Filling the Layouts
        fillRepLayout("SattelmentSummary", MastList)

        Dim qur As String
        ' Each result row is one series and user group. It holds the voucher count, the summed
        ' amount of each payment mode, the party amount, and the series name, which a correlated
        ' subquery on master1 reads using the grouped seriescode.
        qur = "select "
        qur = qur & " s.seriescode,count(s.vchcode) as totalbil,sum(s.cashamt) as cash,sum(s.card1amt) as card1,sum(s.card2amt) as card2,sum(s.card3amt) as card3 "
        qur = qur & " ,sum(s.card4amt) as card4,sum(s.card5amt) as card5,sum(s.card6amt) as card6,sum(s.card7amt) as card7,sum(s.card8amt) as card8,sum(s.card9amt) as card9 "
        qur = qur & " ,sum(s.card10amt) as card10,sum(s.chequeamt) as cheque,sum(s.partyamt) as party,(select name from master1 where code=s.seriescode ) as seriesname "
        qur = qur & ",tran1.username "
        qur = qur & " from settlement as s  "
        ' The left join keeps settlement rows with no tran1 match; for those, username is NULL,
        ' which is why the loop tests username with IsDBNull. Conditions on tran1 columns added to
        ' the WHERE clause exclude such rows, because a comparison with NULL is not true.
        qur = qur & " left join tran1 on tran1.vchcode = s.vchcode"
        qur = qur & " where  "
        ' Both date bounds are inclusive, and the voucher type condition built above is appended
        ' directly after them.
        qur = qur & " s.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " and s.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & sTypeWhere
        If ReportFilters(5) <> "Y" Then
            ' Filter 5 not being "Y" keeps only rows whose tran1.v40 is non-zero.
            qur = qur & " and tran1.v40 <> 0"
        End If
        If ReportFilters(6) = "ONE" Then
            ' Single quotes in the user name are doubled so the name stays a single SQL string
            ' literal.
            qur = qur & " and tran1.username = '" & Replace(CStr(ReportFilters(7)), "'", "''") & "'"
        End If
        If ReportFilters(1) = "--All Series--" Then
            qur = qur & "  "
        Else
            ' The series code is looked up the same way as for the configuration above, so the
            ' query and the columns describe the same series.
            qur = qur & " and s.seriescode = " & AppGlobals.MasterData.MasterSeriesName2Code(ReportFilters(1), CInt(GetVoucherTypeCode(ReportFilters(0)))) & " "
        End If
        ' Ordering by username places all of one user's series rows next to each other in the
        ' list.
        qur = qur & " group by s.seriescode,tran1.username order by tran1.username"


        Dim RecLayout As ADODB.Recordset = New ADODB.Recordset

        RecDetails = AppGlobals.QueryExecutor.RunSqlQueryReturn(qur, 1)

        ' ProgressCounter is not declared here, so it belongs to the class. The bar shows the
        ' position as a percentage of RecordCount; for example, record 3 of 4 gives 75.
        ProgressCounter = 1
        Do While Not RecDetails.EOF
            ' An abort leaves early without writing footer totals or hiding the progress bar. The
            ' rows added so far stay in the list.
            If ReportOptions.reportAbort Then Exit Sub
            PrgressBar.Value = (ProgressCounter / RecDetails.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' The array is reused for every row, and a null or zero amount skips its assignment.
            ' Blanking every cell first stops a previous row's value from showing under an empty
            ' amount.
            arrval(0) = ""
            arrval(1) = ""
            arrval(2) = ""
            arrval(3) = ""
            arrval(4) = ""
            arrval(5) = ""
            arrval(6) = ""
            arrval(7) = ""
            arrval(8) = ""
            arrval(9) = ""
            arrval(10) = ""
            arrval(11) = ""
            arrval(12) = ""
            arrval(13) = ""
            arrval(14) = ""
            arrval(15) = ""
            arrval(16) = ""
            arrval(17) = ""
            arrval(18) = ""
            arrval(19) = ""
            arrval(20) = ""

            ' Each enabled column advances RowNo exactly once, whether or not a value is written,
            ' so the cells stay aligned with the headers and with the matching footer slots.
            RowNo = 0

            arrval(RowNo) = RecDetails.Fields("seriesname").Value
            RowNo = RowNo + 1
            ' A NULL username, from a settlement row with no tran1 match, shows as an empty cell.
            arrval(RowNo) = If(IsDBNull(RecDetails.Fields("username").Value), "", CStr(RecDetails.Fields("username").Value))
            RowNo = RowNo + 1
            If ReportFilters(4) = "Y" Then '##for total bills
                arrval(RowNo) = RecDetails.Fields("totalbil").Value
                ' A blank footer slot is seeded with 0 before adding. The bill count total is kept
                ' as a string formatted to 2 decimals and parsed back with CDbl on the next row.
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("totalbil").Value), 2)
                RowNo = RowNo + 1
            End If

            ' A NULL party amount, or one that formats to 0 at the currency decimal places, jumps
            ' to the label. There the cursor still advances, but the cell stays blank and the
            ' total is untouched.
            If IsDBNull(RecDetails.Fields("party").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("party").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go1
            arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("party").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
            ' The raw field value is added to the parsed running total, and the sum is formatted
            ' again to the currency decimal places. For example, a slot holding 100 with a party
            ' amount of 25.5 becomes 125.5, formatted.
            Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("party").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go1:
            RowNo = RowNo + 1
            ' Cash and each card and cheque block below follow the party pattern, but only when
            ' its flag shows the column was created. A disabled mode neither uses a cell nor moves
            ' the cursor.
            If arEab(0) = True Then
                If IsDBNull(RecDetails.Fields("cash").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("cash").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go2
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("cash").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("cash").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go2:
                RowNo = RowNo + 1
            End If
            ' card1 is summed from s.card1amt in the query. Each following block reads the alias
            ' of the same name.
            If arEab(1) = True Then
                If IsDBNull(RecDetails.Fields("card1").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go3
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go3:
                RowNo = RowNo + 1
            End If
            If arEab(2) = True Then
                If IsDBNull(RecDetails.Fields("card2").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go4
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card2").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card2").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go4:
                RowNo = RowNo + 1
            End If
            If arEab(3) = True Then
                If IsDBNull(RecDetails.Fields("card3").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card3").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go5
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card3").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card3").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go5:
                RowNo = RowNo + 1
            End If
            If arEab(4) = True Then
                If IsDBNull(RecDetails.Fields("card4").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card4").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go6
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card4").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card4").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go6:
                RowNo = RowNo + 1
            End If
            If arEab(5) = True Then
                If IsDBNull(RecDetails.Fields("card5").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go7
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card5").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card5").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go7:
                RowNo = RowNo + 1
            End If
            If arEab(6) = True Then
                If IsDBNull(RecDetails.Fields("card6").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card6").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go8
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card6").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card6").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go8:
                RowNo = RowNo + 1
            End If
            If arEab(7) = True Then
                ' This block's skip label is named go22 rather than following the numbering, but
                ' it behaves the same as the others.
                If IsDBNull(RecDetails.Fields("card7").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card7").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go22
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card7").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card7").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go22:
                RowNo = RowNo + 1
            End If
            If arEab(8) = True Then
                If IsDBNull(RecDetails.Fields("card8").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card8").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go9
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card8").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card8").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go9:
                RowNo = RowNo + 1
            End If
            If arEab(9) = True Then
                If IsDBNull(RecDetails.Fields("card9").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card9").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go10
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card9").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card9").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

go10:
                RowNo = RowNo + 1
            End If
            If arEab(10) = True Then
                If IsDBNull(RecDetails.Fields("card10").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("card10").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go11
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("card10").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("card10").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
go11:
                RowNo = RowNo + 1
            End If
            ' Cheque is the last column, so when every column exists the cursor ends at 16 after
            ' this block.
            If arEab(11) = True Then
                If IsDBNull(RecDetails.Fields("cheque").Value) OrElse NumberToWords.FormatAmount(RecDetails.Fields("cheque").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) = 0 Then GoTo go12
                arrval(RowNo) = NumberToWords.FormatAmount(RecDetails.Fields("cheque").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(RowNo))) = 0 Then Throw_Total_Footer(RowNo) = 0
                Throw_Total_Footer(RowNo) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(RowNo)) + CDbl(RecDetails.Fields("cheque").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

go12:
                RowNo = RowNo + 1
            End If
            ' The item takes every cell in the array. Cells past the last column stay blank and
            ' are not shown.
            tvwItem = New ListViewItem(arrval)
            ' The tag is a semicolon-separated string: a fixed report key, the voucher type, this
            ' row's series name, both dates, filter 5, a fixed "ONE" with this row's user name,
            ' then filters 7 and 8. Each row's tag therefore names its own series and user.
            tvwItem.Tag = "SattelmentDetailsUser;" & ReportFilters(0) & ";" & RecDetails.Fields("seriesname").Value & ";" & ReportFilters(2) & _
                        ";" & ReportFilters(3) & ";" & ReportFilters(5) & ";" & "ONE" & ";" & RecDetails.Fields("Username").Value & _
                        ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";"
            MastList.Items.Add(tvwItem)
            ' Without this step the loop would keep reading the same record.
            RecDetails.MoveNext()

        Loop

        '###### To Show the Footer Values
        Throw_Total_Footer = set_Footer_Total_List(MastList, Throw_Total_Footer)

        ' On normal completion the flags and the progress bar end in the same state as the early
        ' refresh exit above.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
