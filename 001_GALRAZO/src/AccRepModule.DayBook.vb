' Builds a day book listing in a ListView. One query pulls every account line of the vouchers
' dated in the chosen range, ordered by date, voucher code and serial number, and one pass over
' those rows writes one list row per line. The pass breaks on the voucher code: when the code
' changes, optional trailing lines for the voucher just finished (narrations, trantype 1 and 2
' lines with a quantity summary, masteropening references, optional field values) are fetched by
' separate queries keyed on the remembered code, date and series. The same blocks run once more
' after the loop for the last voucher. ReportFilters switches each block on, and its item 8 shifts
' every column right by one so column 0 can carry an unapproved marker. A call made while
' ReportReload is True and RefreshReport is checked only raises the abort flags that the row loop
' polls.
Partial Public Class AccRepModule

#Region "Day Book - Full Voucher"
    ''' <summary>Day Book - Full Voucher Reporting procedure.</summary>
    ''' <param name="LableHading">Not Used.</param>
    ''' <param name="PrgressBar">Progress Bar for the Report Generation Process.(Visible)</param>
    ''' <param name="MastList">Name of ListView in which the report need to be generated</param>
    ''' <param name="ReportFilters">Report Setting Filters as Dates,SE,A/c Name Options and for other Settings.</param>
    ''' <param name="Throw_Total_Footer">Debit and Credit column totals.</param>
    ''' <param name="Lbl_Header2">Dates Filters</param>
    ''' <param name="Lbl_Header3">Not Used.</param>
    ''' <param name="Lbl_Header4">Not Used.</param>
    ''' <param name="Lbl_Header5">Not Used.</param>
    ''' <param name="Lbl_Footer1">Note on red coloured vouchers.</param>
    ''' <param name="Lbl_Footer2">Not Used.</param>
    ''' <param name="Lbl_Footer3">Unapproved voucher note.</param>
    ''' <param name="Lbl_Footer4">Not Used</param>
    ''' <param name="SelectedMaster">Not Used.</param>
    ''' <param name="RefreshReport">CheckedBox</param>
    ''' <param name="ReportReload">Used for the Abort Process if the Report is in between of Generation.</param>
    ''' <remarks>Dated - Voucher, Narrations, A/c Names on Particular Vouchers, Optional Fields Field Values.</remarks>
    Public Sub Load_Day_Book_FullVoucher(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' A call that arrives with the box checked and ReportReload already True produces no
        ' report. It only raises the abort and enter flags that the row loop polls, hides the
        ' progress bar and lets pending window messages run. If the box is unchecked, a new run
        ' always starts, even when ReportReload is True.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so that a later call sees a run as started and takes the abort
            ' branch above; nothing in this method sets it back to False.
            ReportReload = True
            ' The header and footer labels and the totals array are handed over before any row is
            ' added, and the totals below are added onto whatever Throw_Total_Footer holds after
            ' this call.
            StockValuationReport.ReportComnSetup(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim TmpTran2 As ADODB.Recordset
            Dim SqlTran2 As String
            Dim SqlMasterConString As String = ""

            ' The branch restriction goes into the main query only; the detail queries further
            ' down filter by voucher code and date instead. With the branch name ALL no series
            ' filter is added, and a branch group other than ONE or GROUP adds none either.
            If StockValuationReport.ReportOptions.ReportBranchName <> "ALL" Then
                If StockValuationReport.ReportOptions.ReportBranchGroup = "ONE" Then
                    ' CVar8 is given False here and True for GROUP, and its text is spliced
                    ' unchanged between the parentheses of the IN list.
                    SqlMasterConString = SqlMasterConString & " and seriescode in (" & StockValuationReport.CVar8(StockValuationReport.ReportOptions.ReportBranchName, False) & " ) "
                ElseIf StockValuationReport.ReportOptions.ReportBranchGroup = "GROUP" Then
                    SqlMasterConString = SqlMasterConString & " and seriescode in (" & StockValuationReport.CVar8(StockValuationReport.ReportOptions.ReportBranchName, True) & " ) "
                End If
            End If

            Dim LineValue() As String
            Dim LineItem As System.Windows.Forms.ListViewItem
            Dim CurrentVchNo As String
            Dim RefNoFrom As String
            Dim RefNoLast As String

            Dim TmpTran1 As ADODB.Recordset
            Dim SqlTran1 As String
            ' Starting value compared with the first row's voucher code, so the first row counts
            ' as the start of a new voucher unless a voucher really has this code. The string is
            ' converted to Double on assignment.
            Dim CurrentVchCode As Double = "99999999999.99"
            ' False until the first voucher heading has been written. Every trailing block is
            ' gated on it, so nothing is emitted for a voucher before the first row, and nothing
            ' at all after the loop when the query returned no rows.
            Dim BlnFirstPass As Boolean
            Dim CurOptVal As String

            Dim tmpRecSet3 As ADODB.Recordset
            Dim SqlRecSet3 As String
            Dim tmpRecSet As ADODB.Recordset
            Dim SqlRecSet As String
            Dim tmpRecSet4 As ADODB.Recordset
            Dim SqlRecSet4 As String
            Dim tmpRecSet5 As ADODB.Recordset
            Dim SqlRecSet5 As String
            Dim tmpRecSet1 As ADODB.Recordset
            Dim SqlRecSet1 As String
            ' Declared as Object because it holds either the number 0 or the formatted amount text
            ' with a Dr. or Cr. suffix.
            Dim RefAmt As Object
            Dim tmpRecSet2 As ADODB.Recordset
            Dim SqlRecSet2 As String
            Dim CurrentVchDate As String
            Dim Amount As Double
            Dim CurrentSeriesCode As Integer
            Dim CurrentSeriesType As Integer
            ' Column offset. When ReportFilters(8) is Y, every column index below moves right by
            ' one and LineValue(0) is left for the unapproved marker. For example, with KeyCode 1
            ' the date lands in column 1, the account in column 4 and the short narration in
            ' column 7.
            Dim KeyCode As Integer = 0
            If ReportFilters(8) = "Y" Then KeyCode = 1

            StockValuationReport.ReportHeaderSub("DayBook", MastList)
            ' Eleven slots, 0 to 10. With KeyCode 1 the highest index written is 6 + 1 = 7, so the
            ' array always has room.
            ReDim LineValue(10)
            Amount = 0
            ' The date range text uses CVarDate when the company date type matches DateFormatTag,
            ' and a fixed day-month-year pattern otherwise. ReportFilters(0) and (1) are the start
            ' and end dates and must convert with CDate.
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                Lbl_Header2.Text = "From : " & StockValuationReport.CVarDate(ReportFilters(0)) & " To : " & StockValuationReport.CVarDate(ReportFilters(1))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
            End If

            ' The footer width follows the list width so the note spans the report.
            Lbl_Footer1.Text = "Note: If You Found Any Red Coloured Vouchers Then Use 'Regenerate Vouchers' Option From Housekeeping."
            Lbl_Footer1.Width = MastList.Width

            ' val (sum of v8) decides which amount column a line goes to and feeds the totals;
            ' valu and valu1 are fetched for the red-line test further down. The account text
            ' comes from whichever master1 column ReportFilters(2) names, spliced into the SQL as
            ' is.
            SqlTran2 = "select dated,vchcode,vchno,sum(v8) as val,sum(v1) as valu,sum(v1) as valu1 ," _
                & "(select " & ReportFilters(2) & " from master1 where code=tran2.mastercode1) as Account,seriescode ,vchtype "
            SqlTran2 = SqlTran2 & ",(select Alias from master1 where code=tran2.seriescode) as seriescode1,T1 as ShorNar"

            ' Each correlated subquery reads one field of the Tran1 row with the same voucher code
            ' and date. Narr1 and Narr2 feed the narration lines written at the next voucher
            ' break, and vchaproval and vchaproval1 (v40 and approvalstatus) drive the unapproved
            ' marker and colour.
            SqlTran2 = SqlTran2 & ",(select narration1 from Tran1 where vchcode = Tran2.vchcode   and Dated = tran2.Dated ) as Narr1" _
            & ",(select narration2 from Tran1 where vchcode = Tran2.vchcode   and Dated = tran2.Dated ) as Narr2" _
            & ",(select v40 from tran1 where vchcode = Tran2.vchcode and SeriesCode = tran2.SeriesCode  and Dated = tran2.Dated) as vchaproval" _
                & ",(select approvalstatus from tran1 where vchcode = Tran2.vchcode and SeriesCode = tran2.SeriesCode  and Dated = tran2.Dated) as vchaproval1"

            SqlTran2 = SqlTran2 & ",(select narration1 from tran1 where vchcode = tran2.vchcode  and Dated = tran2.Dated) as nar1 "

            SqlTran2 = SqlTran2 & " from tran2 "
            ' Only trantype 0 and 1000 rows are listed as account lines. Trantype 1 and 2 rows are
            ' fetched separately by the trailing item block.
            SqlTran2 = SqlTran2 & " where trantype in (0,1000)" & SqlMasterConString
            ' When ReportFilters(9) is N, rows whose t3 is PDC are dropped. The explicit IS NULL
            ' test is needed because NOT LIKE on a NULL t3 yields unknown in SQL, which would drop
            ' those rows too.
            If ReportFilters(9) = "N" Then SqlTran2 = SqlTran2 & "  and  ( t3 not like  'PDC'  or t3 is null )   "
            ' Both ends are inclusive. The dates become SQL literals through the same helper used
            ' for CurrentVchDate, so the main query and the detail queries compare dates the same
            ' way.
            SqlTran2 = SqlTran2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(0)), 0, False) _
                & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  "

            ' Unless unapproved vouchers are requested, only vouchers whose Tran1 row has
            ' approvalstatus 0 or a non-zero v40 are kept. With Y every voucher is listed, and
            ' those failing this test (v40 is 0 and approvalstatus is not 0) are marked instead,
            ' by the inverse test used below.
            If ReportFilters(8) <> "Y" Then
                SqlTran2 = SqlTran2 & " and vchcode in (select vchcode from Tran1 where (Approvalstatus = 0 or v40 <> 0)) "
            End If
            ' Grouping includes srno and mastercode1, so each account line of a voucher stays a
            ' separate row; the sums only merge rows that agree on every grouped column.
            SqlTran2 = SqlTran2 & " group by dated,vchcode,vchno,seriescode ,vchtype,mastercode1,srno,T1 "

            ' The voucher break relies on this order: all rows of one voucher must arrive together
            ' and in serial order. A voucher whose rows were split apart would start a new break
            ' at each part and get its trailing blocks more than once.
            SqlTran2 = SqlTran2 & " order by dated,vchcode,vchno,srno"
            TmpTran2 = New ADODB.Recordset
            ' The Recordset created on the line above is replaced by the one the executor returns;
            ' every detail query below follows the same pattern.
            TmpTran2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlTran2, 1)
            CurrentVchNo = ""
            RefNoFrom = ""
            RefNoLast = ""
            ' Placeholder series code and type. Both are overwritten before any trailing block can
            ' read them, because those blocks run only once BlnFirstPass is True.
            CurrentSeriesCode = 9999999
            CurrentVchDate = ""
            CurrentSeriesType = 9999999
            ' ProgressCounter restarts at 1 for each run and counts the main rows read so far.
            ProgressCounter = 1

            ' Repainting is suspended while rows are added. Both the abort exit inside the loop
            ' and the normal end of the loop call EndUpdate.
            MastList.BeginUpdate()
            Do While TmpTran2.EOF = False
                ' Checked once per main row. An abort stops the listing at once and closes the
                ' main recordset. It skips the trailing blocks for the current voucher, the
                ' unapproved footer note and the flag setting at the end.
                If StockValuationReport.ReportOptions.reportAbort Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    TmpTran2.Close()
                    Exit Sub
                End If
                ' Percentage of rows read, computed before the counter advances. With 200 rows the
                ' first row gives 1 / 200 * 100 = 0.5 and the hundredth gives 50. This relies on
                ' RecordCount holding the real row count.
                PrgressBar.Value = ProgressCounter / TmpTran2.RecordCount * 100
                ProgressCounter = ProgressCounter + 1
                ' LineValue is reused for every row, so the cells are cleared to keep the previous
                ' row's texts out of this one.
                LineValue(0) = ""
                LineValue(0 + KeyCode) = ""
                LineValue(1 + KeyCode) = ""
                LineValue(2 + KeyCode) = ""
                LineValue(3 + KeyCode) = ""
                LineValue(4 + KeyCode) = ""
                LineValue(5 + KeyCode) = ""
                LineValue(6 + KeyCode) = ""

                ' The asterisk is set only on the first row of an unapproved voucher, so only its
                ' heading line carries it. Every line of such a voucher is also coloured maroon
                ' when it is added below.
                If ReportFilters(8) = "Y" Then
                    LineValue(0) = ""

                    ' This runs before CurrentVchCode is updated, so it sees the same break as the
                    ' test below.
                    If CurrentVchCode <> TmpTran2.Fields("vchcode").Value Then

                        If TmpTran2.Fields("Vchaproval").Value = 0 And TmpTran2.Fields("Vchaproval1").Value <> 0 Then LineValue(0) = "*"
                    End If
                End If

                ' Voucher break: the code differs from the one kept from the previous row. The
                ' previous voucher's trailing lines are written before this row's heading cells
                ' are filled. That is why CurrentVchCode, CurrentVchDate, CurrentSeriesCode and
                ' CurrentSeriesType still hold that voucher's values here.
                If CurrentVchCode <> TmpTran2.Fields("vchcode").Value Then
                    ' The marker belongs to the new voucher. It is put aside, and column 0 is
                    ' cleared while the previous voucher's trailing lines are written, then
                    ' restored before this row is added.
                    Dim VchMarker As String = LineValue(0)
                    LineValue(0) = ""

                    ' RefNoFrom and RefNoLast hold Narr1 and Narr2 from the last row of the
                    ' previous voucher. Each non-empty one becomes a blue line with the text in
                    ' the account column; these lines are given no Tag.
                    If ReportFilters(3) = "Y" Then
                        If BlnFirstPass Then

                            LineValue(0 + KeyCode) = ""
                            LineValue(1 + KeyCode) = ""
                            LineValue(2 + KeyCode) = ""
                            LineValue(3 + KeyCode) = ""
                            LineValue(4 + KeyCode) = ""
                            LineValue(5 + KeyCode) = ""
                            LineValue(6 + KeyCode) = ""
                            ' Len of a non-empty string is non-zero and so counts as True; an
                            ' empty narration adds no line.
                            If Len(RefNoFrom) Then
                                LineValue(3 + KeyCode) = RefNoFrom
                                LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                LineItem.ForeColor = Drawing.Color.Blue
                                MastList.Items.Add(LineItem)
                            End If
                            If Len(RefNoLast) Then
                                LineValue(3 + KeyCode) = RefNoLast
                                LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                LineItem.ForeColor = Drawing.Color.Blue
                                MastList.Items.Add(LineItem)
                            End If
                        End If
                    End If

                    ' Item block for the previous voucher: its trantype 1 rows, then its trantype
                    ' 2 rows, each by serial number. Each row becomes a chocolate line with its
                    ' text in the account column.
                    If ReportFilters(5) = "Y" Then
                        If BlnFirstPass Then

                            tmpRecSet4 = New ADODB.Recordset
                            ' The name is looked up in master1 through mastercode1. The filter
                            ' uses the previous voucher's code and its date literal.
                            SqlRecSet4 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "

                            SqlRecSet4 = SqlRecSet4 & " where trantype in (1 , 2) and vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                            SqlRecSet4 = SqlRecSet4 & " order by trantype,srno"
                            tmpRecSet4 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet4, 1)

                            Do While tmpRecSet4.EOF = False
                                LineValue(0 + KeyCode) = ""
                                LineValue(1 + KeyCode) = ""
                                LineValue(2 + KeyCode) = ""
                                LineValue(3 + KeyCode) = ""
                                LineValue(4 + KeyCode) = ""
                                LineValue(5 + KeyCode) = ""
                                LineValue(6 + KeyCode) = ""
                                ' A trantype 1 row reads as name : v145 @ v2 = v11, each formatted
                                ' with 2 decimals passed. A negative v145 is negated, so a v145 of
                                ' -4 is shown as 4.
                                If tmpRecSet4("trantype").Value = 1 Then

                                    If tmpRecSet4("v145").Value < 0 Then
                                        LineValue(3 + KeyCode) = tmpRecSet4("ItemName").Value & " :       " & NumberToWords.FormatAmount(tmpRecSet4("v145").Value * -1, 2) & "      @        " & NumberToWords.FormatAmount(tmpRecSet4("v2").Value, 2) & "        =    " & NumberToWords.FormatAmount(tmpRecSet4("v11").Value, 2)
                                    Else
                                        LineValue(3 + KeyCode) = tmpRecSet4("ItemName").Value & " :       " & NumberToWords.FormatAmount((tmpRecSet4("v145").Value), 2) & "      @        " & NumberToWords.FormatAmount((tmpRecSet4("v2").Value), 2) & "        =    " & NumberToWords.FormatAmount((tmpRecSet4("v11").Value), 2)
                                    End If
                                ElseIf tmpRecSet4("trantype").Value = 2 Then
                                    ' A trantype 2 row shows v1 + v2, with v7 shown as a
                                    ' percentage first when it is non-zero. When v7 is non-zero
                                    ' and the sum is not positive, v2 is negated: v1 = 10, v2 = -4
                                    ' gives 6, while v1 = 0, v2 = -18 gives 0 + 18 = 18.
                                    If tmpRecSet4("v7").Value = 0 Then
                                        LineValue(3 + KeyCode) = tmpRecSet4("ItemName").Value & "  =  " & NumberToWords.FormatAmount(tmpRecSet4("v1").Value + tmpRecSet4("v2").Value, 2)
                                    ElseIf tmpRecSet4("v7").Value <> 0 Then
                                        If tmpRecSet4("v1").Value + tmpRecSet4("v2").Value > 0 Then
                                            LineValue(3 + KeyCode) = tmpRecSet4("ItemName").Value & "       @   " & NumberToWords.FormatAmount(tmpRecSet4("v7").Value, 2) & "  %     =  " & NumberToWords.FormatAmount(tmpRecSet4("v1").Value + tmpRecSet4("v2").Value, 2)
                                        Else
                                            LineValue(3 + KeyCode) = tmpRecSet4("ItemName").Value & "       @   " & NumberToWords.FormatAmount(tmpRecSet4("v7").Value, 2) & "  %     =  " & NumberToWords.FormatAmount((tmpRecSet4("v1").Value + (tmpRecSet4("v2").Value * -1)), 2)
                                        End If
                                    End If
                                End If
                                LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                LineItem.ForeColor = Drawing.Color.Chocolate
                                ' The Tag has the form vchcode;seriescode;vchtype; so a trailing
                                ' line identifies the same voucher as its account lines. At a
                                ' break these values are still the previous voucher's.
                                LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType & ";"
                                MastList.Items.Add(LineItem)
                                tmpRecSet4.MoveNext()
                            Loop
                        End If

                        ' Quantity summary: the sum of v145 over the trantype 1 rows, grouped by
                        ' voucher and date. At most one row comes back, and none when the voucher
                        ' has no such rows. The amount shown is the amount column of the voucher's
                        ' Tran1 row.
                        If BlnFirstPass Then
                            tmpRecSet5 = New ADODB.Recordset
                            SqlRecSet5 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode  and Dated = tran2.Dated) as amount from tran2 "
                            SqlRecSet5 = SqlRecSet5 & " where trantype = 1 and vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                            SqlRecSet5 = SqlRecSet5 & " group by vchcode,dated"
                            tmpRecSet5 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet5, 1)

                            Do While tmpRecSet5.EOF = False
                                LineValue(0 + KeyCode) = ""
                                LineValue(1 + KeyCode) = ""
                                LineValue(2 + KeyCode) = ""
                                LineValue(3 + KeyCode) = ""
                                LineValue(4 + KeyCode) = ""
                                LineValue(5 + KeyCode) = ""
                                LineValue(6 + KeyCode) = ""
                                ' The total is shown as a non-negative figure: a sum of -12 is
                                ' negated to 12, and a sum of exactly 0 takes the negation branch
                                ' and stays 0.
                                If tmpRecSet5("totalqty").Value > 0 Then
                                    LineValue(3 + KeyCode) = "**** Total Qty = " & StockValuationReport.ItemQty(CStr(tmpRecSet5("totalqty").Value), AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(tmpRecSet5("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                Else
                                    LineValue(3 + KeyCode) = "**** Total Qty = " & StockValuationReport.ItemQty(CStr(tmpRecSet5("totalqty").Value * -1), AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(tmpRecSet5("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                                End If
                                LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                LineItem.ForeColor = Drawing.Color.Chocolate
                                LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType & ";"
                                MastList.Items.Add(LineItem)
                                tmpRecSet5.MoveNext()
                            Loop
                        End If
                    End If

                    ' Reference block: one cornflower blue line per masteropening row of the
                    ' previous voucher, showing method, reference number, amount with its suffix,
                    ' and due date.
                    If ReportFilters(6) = "Y" Then
                        If BlnFirstPass Then
                            tmpRecSet1 = New ADODB.Recordset
                            SqlRecSet1 = "select method,refno,amount,duedate,dc from masteropening "
                            SqlRecSet1 = SqlRecSet1 & " where  vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                            tmpRecSet1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet1, 1)
                            Do While tmpRecSet1.EOF = False
                                LineValue(0 + KeyCode) = ""
                                LineValue(1 + KeyCode) = ""
                                LineValue(2 + KeyCode) = ""
                                LineValue(3 + KeyCode) = ""
                                LineValue(4 + KeyCode) = ""
                                LineValue(5 + KeyCode) = ""
                                LineValue(6 + KeyCode) = ""
                                RefAmt = 0
                                ' dc 1 shows the amount as stored, with Dr. dc 2 negates it and
                                ' adds Cr. Any other dc leaves RefAmt at 0, which prints as 0 with
                                ' no suffix.
                                If tmpRecSet1("dc").Value = 1 Then
                                    RefAmt = NumberToWords.FormatAmount(tmpRecSet1("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                                ElseIf tmpRecSet1("dc").Value = 2 Then
                                    RefAmt = NumberToWords.FormatAmount(tmpRecSet1("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                                End If
                                LineValue(3 + KeyCode) = tmpRecSet1("method").Value & " :" & tmpRecSet1("refno").Value & "     Amt. " & RefAmt & "     Due Date : " & tmpRecSet1("duedate").Value
                                LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                LineItem.ForeColor = Drawing.Color.CornflowerBlue
                                LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType & ";"
                                MastList.Items.Add(LineItem)
                                tmpRecSet1.MoveNext()
                            Loop
                        End If
                    End If

                    ' Optional fields: the captions come from the masteroptional rows of the
                    ' voucher's series. Each caption's srno names the vchotherinfo column that
                    ' holds the value; srno 3, for example, reads column op3.
                    ' MasterOptFldCode2Name turns the stored value into display text.
                    If ReportFilters(4) = "Y" Then ' Optional view
                        If BlnFirstPass Then
                            tmpRecSet2 = New ADODB.Recordset
                            SqlRecSet2 = "select srno,caption  from  masteroptional"
                            ' Keyed by series code, so every voucher of one series lists the same
                            ' captions.
                            SqlRecSet2 = SqlRecSet2 & " where  mastercode=" & CStr(CurrentSeriesCode) & "  "

                            tmpRecSet2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet2, 1)
                            ' This text is never used; it is replaced from srno before the first
                            ' query.
                            CurOptVal = "aaaaaaaaaa"
                            Do While tmpRecSet2.EOF = False
                                LineValue(0 + KeyCode) = ""
                                LineValue(1 + KeyCode) = ""
                                LineValue(2 + KeyCode) = ""
                                LineValue(3 + KeyCode) = ""
                                LineValue(4 + KeyCode) = ""
                                LineValue(5 + KeyCode) = ""
                                LineValue(6 + KeyCode) = ""
                                CurOptVal = "op" & tmpRecSet2("srno").Value
                                tmpRecSet3 = New ADODB.Recordset
                                ' The column name built from srno is spliced directly into the
                                ' select list.
                                SqlRecSet3 = "select " & CurOptVal & " as opt from  vchotherinfo"
                                ' vchotherinfo is filtered by voucher code only, unlike the other
                                ' detail queries, which also match the date. Each row returned
                                ' adds one brown line.
                                SqlRecSet3 = SqlRecSet3 & " where  vchcode=" & CurrentVchCode
                                tmpRecSet3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet3, 1)
                                Do While tmpRecSet3.EOF = False
                                    LineValue(3 + KeyCode) = tmpRecSet2("caption").Value & " : " & AppGlobals.MasterData.MasterOptFldCode2Name(tmpRecSet3("opt").Value)
                                    LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                                    LineItem.ForeColor = Drawing.Color.Brown
                                    LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType & ";"
                                    MastList.Items.Add(LineItem)
                                    tmpRecSet3.MoveNext()
                                Loop
                                tmpRecSet2.MoveNext()
                            Loop
                        End If
                    End If
                    ' From here on the trailing blocks may run at each break. The heading cells
                    ' (date, series alias, trimmed voucher number) are filled only on the first
                    ' row of a voucher.
                    BlnFirstPass = True
                    LineValue(0) = VchMarker
                    ' Series code and type switch to the new voucher only after the trailing
                    ' blocks have used the old ones.
                    CurrentSeriesCode = TmpTran2.Fields("seriescode").Value
                    CurrentSeriesType = TmpTran2.Fields("vchtype").Value
                    ' The line date always goes through CVarDate, whichever date format the header
                    ' chose.
                    LineValue(0 + KeyCode) = StockValuationReport.CVarDate(TmpTran2.Fields("dated").Value)
                    LineValue(1 + KeyCode) = TmpTran2.Fields("seriescode1").Value
                    LineValue(2 + KeyCode) = Trim(TmpTran2.Fields("vchno").Value)
                Else
                    ' Later rows of the same voucher leave the date, series and number cells
                    ' blank, so the voucher reads as one group.
                    LineValue(0 + KeyCode) = ""
                    LineValue(1 + KeyCode) = ""
                    LineValue(2 + KeyCode) = ""
                End If

                ' Updated only after the trailing-line blocks above, so at a voucher break those
                ' blocks still query with the previous voucher's code and date.
                CurrentVchCode = CDbl(TmpTran2.Fields("vchcode").Value)
                ' Kept as an SQL date literal because it is only spliced into the detail queries.
                CurrentVchDate = SqlFormatter.FormatDateLiteral(CDate(TmpTran2("Dated").Value), 0, False)
                ' Refreshed on every row. It only changes at a voucher break, where it has already
                ' been set above.
                CurrentSeriesCode = TmpTran2.Fields("seriescode").Value
                ' When the account lookup yields NULL, a single space is written instead.
                If IsDBNull(TmpTran2.Fields("account").Value) Then
                    LineValue(3 + KeyCode) = " "
                Else
                    LineValue(3 + KeyCode) = TmpTran2.Fields("account").Value
                End If

                ' Column choice: a val of -250 goes to the first amount column as 250, and a val
                ' of 250 goes to the second. Each footer total is kept as formatted text: an empty
                ' slot is set to 0, read back with CDbl, the amount is added, and the sum is
                ' formatted again. So a slot holding 100 plus a line of 250 stores 350 formatted.
                If TmpTran2.Fields("val").Value <= 0 Then

                    LineValue(4 + KeyCode) = NumberToWords.FormatAmount(TmpTran2.Fields("val").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(4 + KeyCode))) = 0 Then Throw_Total_Footer(4 + KeyCode) = 0
                    Throw_Total_Footer(4 + KeyCode) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(4 + KeyCode)) + CDbl(TmpTran2.Fields("val").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    LineValue(5 + KeyCode) = NumberToWords.FormatAmount(TmpTran2.Fields("val").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(5 + KeyCode))) = 0 Then Throw_Total_Footer(5 + KeyCode) = 0
                    Throw_Total_Footer(5 + KeyCode) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(5 + KeyCode)) + CDbl(TmpTran2.Fields("val").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                If Not IsDBNull(TmpTran2.Fields("ShorNar").Value) Then
                    LineValue(6 + KeyCode) = CStr(TmpTran2.Fields("ShorNar").Value)
                End If

                ' Amount is the formatted difference of valu and valu1, converted back to Double.
                ' A non-zero result puts the line in red; a DBNull valu leaves it at 0.
                Amount = 0
                If Not IsDBNull(TmpTran2.Fields("valu").Value) Then Amount = NumberToWords.FormatAmount(TmpTran2.Fields("valu").Value - TmpTran2.Fields("valu1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                If Amount <> 0 Then
                    ' In both branches a line whose val is exactly 0 is left out of the list,
                    ' though its zero has already gone through the first total.
                    If CDbl(TmpTran2.Fields("val").Value) <> 0 Then
                        LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                        LineItem.ForeColor = Drawing.Color.Red
                        ' This Tag is built from the current row's fields rather than the
                        ' remembered ones.
                        LineItem.Tag = TmpTran2.Fields("vchcode").Value & ";" & TmpTran2.Fields("seriescode").Value & ";" & TmpTran2.Fields("vchtype").Value & ";"
                        MastList.Items.Add(LineItem)
                    End If
                Else
                    If CDbl(TmpTran2.Fields("val").Value) <> 0 Then
                        LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                        ' When unapproved vouchers are shown, each line of a voucher with v40 of 0
                        ' and a non-zero approvalstatus is maroon. The red branch above takes
                        ' precedence over this colour.
                        If ReportFilters(8) = "Y" Then
                            If TmpTran2.Fields("Vchaproval").Value = 0 And TmpTran2.Fields("Vchaproval1").Value <> 0 Then LineItem.ForeColor = Drawing.Color.Maroon
                        End If
                        LineItem.Tag = TmpTran2.Fields("vchcode").Value & ";" & TmpTran2.Fields("seriescode").Value & ";" & TmpTran2.Fields("vchtype").Value & ";"
                        MastList.Items.Add(LineItem)
                    End If
                End If
                ' Kept for the narration lines written at the next voucher break, so only the
                ' values from a voucher's last row are used.
                RefNoFrom = TmpTran2.Fields("Narr1").Value

                RefNoLast = TmpTran2.Fields("Narr2").Value
                TmpTran2.MoveNext()
            Loop

            ' EndUpdate is called before the last voucher's trailing blocks, so those rows are
            ' added with repainting active.
            MastList.EndUpdate()

            ' Trailing blocks for the final voucher, which has no later break to trigger them.
            ' They mirror the blocks in the loop, except that the narrations are read afresh from
            ' Tran1 here instead of from RefNoFrom and RefNoLast.
            If ReportFilters(3) = "Y" Then
                If BlnFirstPass Then
                    tmpRecSet = New ADODB.Recordset
                    SqlRecSet = "select narration1,narration2 from tran1"
                    SqlRecSet = SqlRecSet & " where  vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                    tmpRecSet = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet, 1)

                    Do While tmpRecSet.EOF = False
                        LineValue(0 + KeyCode) = ""
                        LineValue(1 + KeyCode) = ""
                        LineValue(2 + KeyCode) = ""
                        LineValue(3 + KeyCode) = ""
                        LineValue(4 + KeyCode) = ""
                        LineValue(5 + KeyCode) = ""
                        LineValue(6 + KeyCode) = ""
                        ' Only non-empty narrations add a line; each goes in the account column in
                        ' blue.
                        If Len(tmpRecSet("narration1").Value) Then
                            LineValue(3 + KeyCode) = CStr(tmpRecSet("narration1").Value)
                            LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                            LineItem.ForeColor = Drawing.Color.Blue
                            LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                            MastList.Items.Add(LineItem)
                        End If
                        If Len(tmpRecSet("narration2").Value) Then
                            LineValue(3 + KeyCode) = CStr(tmpRecSet("narration2").Value)
                            LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                            LineItem.ForeColor = Drawing.Color.Blue
                            LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                            MastList.Items.Add(LineItem)
                        End If
                        tmpRecSet.MoveNext()
                    Loop
                End If
            End If

            ' Same item lines as inside the loop, here for the last voucher, whose code, date and
            ' series are still held in the Current variables.
            If ReportFilters(5) = "Y" Then
                If BlnFirstPass Then
                    SqlTran1 = "select (select name from master1 where code=tran2.mastercode1) as ItemName ,v145,  v1, v2, v11,v3,trantype,v7 from tran2 "
                    SqlTran1 = SqlTran1 & " where trantype in (1 , 2) and vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                    SqlTran1 = SqlTran1 & " order by trantype,srno"
                    TmpTran1 = New ADODB.Recordset
                    TmpTran1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlTran1, 1)
                    Do While TmpTran1.EOF = False
                        LineValue(0 + KeyCode) = ""
                        LineValue(1 + KeyCode) = ""
                        LineValue(2 + KeyCode) = ""
                        LineValue(3 + KeyCode) = ""
                        LineValue(4 + KeyCode) = ""
                        LineValue(5 + KeyCode) = ""
                        LineValue(6 + KeyCode) = ""

                        If TmpTran1("trantype").Value = 1 Then
                            If TmpTran1("v145").Value < 0 Then
                                LineValue(3 + KeyCode) = TmpTran1("ItemName").Value & " :       " & NumberToWords.FormatAmount(TmpTran1("v145").Value * -1, 2) & "      @        " & NumberToWords.FormatAmount(TmpTran1("v2").Value, 2) & "        =    " & NumberToWords.FormatAmount(TmpTran1("v11").Value, 2)
                            Else
                                LineValue(3 + KeyCode) = TmpTran1("ItemName").Value & " :       " & NumberToWords.FormatAmount((TmpTran1("v145").Value), 2) & "      @        " & NumberToWords.FormatAmount((TmpTran1("v2").Value), 2) & "        =    " & NumberToWords.FormatAmount((TmpTran1("v11").Value), 2)
                            End If
                        ElseIf TmpTran1("trantype").Value = 2 Then
                            If TmpTran1("v7").Value = 0 Then
                                LineValue(3 + KeyCode) = TmpTran1("ItemName").Value & "  =  " & NumberToWords.FormatAmount(TmpTran1("v1").Value + TmpTran1("v2").Value, 2)
                            ElseIf TmpTran1("v7").Value <> 0 Then
                                If TmpTran1("v1").Value + TmpTran1("v2").Value > 0 Then
                                    LineValue(3 + KeyCode) = TmpTran1("ItemName").Value & "       @   " & NumberToWords.FormatAmount(TmpTran1("v7").Value, 2) & "  %     =  " & NumberToWords.FormatAmount(TmpTran1("v1").Value + TmpTran1("v2").Value, 2)
                                Else
                                    LineValue(3 + KeyCode) = TmpTran1("ItemName").Value & "       @   " & NumberToWords.FormatAmount(TmpTran1("v7").Value, 2) & "  %     =  " & NumberToWords.FormatAmount((TmpTran1("v1").Value + (TmpTran1("v2").Value * -1)), 2)
                                End If
                            End If
                        End If

                        LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                        LineItem.ForeColor = Drawing.Color.Chocolate
                        LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                        MastList.Items.Add(LineItem)
                        TmpTran1.MoveNext()
                    Loop
                End If
                ' Same quantity summary as inside the loop, and likewise only when
                ' ReportFilters(5) is Y.
                If BlnFirstPass Then
                    tmpRecSet5 = New ADODB.Recordset
                    SqlRecSet5 = "select sum(v145) as totalqty ,(select amount from tran1 where vchcode= tran2.vchcode  and Dated = tran2.Dated) as amount from tran2 "
                    SqlRecSet5 = SqlRecSet5 & " where trantype = 1 and vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                    SqlRecSet5 = SqlRecSet5 & " group by vchcode,dated"
                    tmpRecSet5 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet5, 1)

                    Do While tmpRecSet5.EOF = False
                        LineValue(0 + KeyCode) = ""
                        LineValue(1 + KeyCode) = ""
                        LineValue(2 + KeyCode) = ""
                        LineValue(3 + KeyCode) = ""
                        LineValue(4 + KeyCode) = ""
                        LineValue(5 + KeyCode) = ""
                        LineValue(6 + KeyCode) = ""
                        If tmpRecSet5("totalqty").Value > 0 Then
                            LineValue(3 + KeyCode) = "**** Total Qty = " & StockValuationReport.ItemQty(CStr(tmpRecSet5("totalqty").Value), AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(tmpRecSet5("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                        Else
                            LineValue(3 + KeyCode) = "**** Total Qty = " & StockValuationReport.ItemQty(CStr(tmpRecSet5("totalqty").Value * -1), AppGlobals.InventorySettings.QtyDecimal) & " Unit : Amt. = " & NumberToWords.FormatAmount(tmpRecSet5("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " **** "
                        End If
                        LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                        LineItem.ForeColor = Drawing.Color.Chocolate
                        LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                        MastList.Items.Add(LineItem)
                        tmpRecSet5.MoveNext()
                    Loop
                End If

            End If

            ' Reference lines for the last voucher, with the same layout and dc handling as inside
            ' the loop.
            If ReportFilters(6) = "Y" Then
                If BlnFirstPass Then

                    tmpRecSet1 = New ADODB.Recordset
                    SqlRecSet1 = "select method,refno,amount,duedate,dc from masteropening "
                    SqlRecSet1 = SqlRecSet1 & " where  vchcode=" & CurrentVchCode & " and dated =  " & CurrentVchDate
                    tmpRecSet1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet1, 1)
                    Do While tmpRecSet1.EOF = False
                        LineValue(0 + KeyCode) = ""
                        LineValue(1 + KeyCode) = ""
                        LineValue(2 + KeyCode) = ""
                        LineValue(3 + KeyCode) = ""
                        LineValue(4 + KeyCode) = ""
                        LineValue(5 + KeyCode) = ""
                        LineValue(6 + KeyCode) = ""
                        RefAmt = 0
                        If tmpRecSet1("dc").Value = 1 Then
                            RefAmt = NumberToWords.FormatAmount(tmpRecSet1("amount").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Dr."
                        ElseIf tmpRecSet1("dc").Value = 2 Then
                            RefAmt = NumberToWords.FormatAmount(tmpRecSet1("amount").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace) & " Cr."
                        End If

                        LineValue(3 + KeyCode) = tmpRecSet1("method").Value & " :" & tmpRecSet1("refno").Value & "     Amt. " & RefAmt & "     Due Date : " & tmpRecSet1("duedate").Value
                        LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                        LineItem.ForeColor = Drawing.Color.CornflowerBlue

                        LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                        MastList.Items.Add(LineItem)
                        tmpRecSet1.MoveNext()
                    Loop
                End If
            End If


            ' Optional field lines for the last voucher. CurrentSeriesCode holds its series
            ' because it is set on every row.
            If ReportFilters(4) = "Y" Then ' Optional view
                If BlnFirstPass Then
                    tmpRecSet4 = New ADODB.Recordset
                    SqlRecSet4 = "select srno,caption  from  masteroptional"
                    SqlRecSet4 = SqlRecSet4 & " where  mastercode=" & CStr(CurrentSeriesCode)

                    tmpRecSet4 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet4, 1)
                    CurOptVal = "aaaaaaaaaa"
                    Do While tmpRecSet4.EOF = False
                        LineValue(0 + KeyCode) = ""
                        LineValue(1 + KeyCode) = ""
                        LineValue(2 + KeyCode) = ""
                        LineValue(3 + KeyCode) = ""
                        LineValue(4 + KeyCode) = ""
                        LineValue(5 + KeyCode) = ""
                        LineValue(6 + KeyCode) = ""
                        CurOptVal = "op" & tmpRecSet4("srno").Value
                        tmpRecSet3 = New ADODB.Recordset
                        SqlRecSet3 = "select " & CurOptVal & " as opt from  vchotherinfo"
                        SqlRecSet3 = SqlRecSet3 & " where  vchcode=" & CurrentVchCode
                        tmpRecSet3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(SqlRecSet3, 1)
                        Do While tmpRecSet3.EOF = False
                            LineValue(3 + KeyCode) = tmpRecSet4("caption").Value & " : " & AppGlobals.MasterData.MasterOptFldCode2Name(tmpRecSet3("opt").Value)
                            LineItem = New System.Windows.Forms.ListViewItem(LineValue)
                            LineItem.ForeColor = Drawing.Color.Brown
                            LineItem.Tag = CurrentVchCode & ";" & CurrentSeriesCode & ";" & CurrentSeriesType
                            MastList.Items.Add(LineItem)
                            tmpRecSet3.MoveNext()
                        Loop
                        tmpRecSet4.MoveNext()
                    Loop
                End If
            End If

            ' The note explaining the asterisk and maroon lines is set only when unapproved
            ' vouchers were included.
            If ReportFilters(8) = "Y" Then Lbl_Footer3.Text = " * Unapproved Voucher" : Lbl_Footer3.ForeColor = Drawing.Color.Maroon
            ' On normal completion the same flags are raised as in the abort branch at the top,
            ' and the progress bar is hidden.
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If
    End Sub

#End Region


End Class
