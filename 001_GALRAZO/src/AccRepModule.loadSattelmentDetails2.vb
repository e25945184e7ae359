' Builds a settlement detail report in a ListView. It sets the headings and columns for the chosen
' series and settlement mode, queries the settlement table for the date range, and adds one row
' per settlement with its amount for each mode. The column layout and the row filling are driven
' by the same decisions (the filter values and the series' b36 to b45 flags), so each amount lands
' in the column built for it. Running totals for each numeric column are added into the caller's
' footer array at the same index as the column. ReportOptions.reportAbort and tmpentercnt,
' together with the caller's ReportReload flag, coordinate a call made while a load is already
' running.
Imports ADODB
Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 is the
    ''' settlement mode or "All Settlement Mode", 2 is the caption of the single mode column, 3 and
    ''' 4 are the from and to dates (both inclusive), and 5 is "Y" to show GSTIN. ReportReload is
    ''' passed ByRef so the caller sees it become True once a load starts; SelectedMaster is not
    ''' read here.
    ''' </summary>
    Public Sub loadSattelmentDetails2(ByRef LableHading As Windows.Forms.Label, ByVal PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is ticked and ReportReload is already set, the call only raises the abort
        ' flags, hides the progress bar and returns. A loop already running in this method sees
        ' reportAbort at the top of its next row and stops.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' Lets the hidden progress bar repaint before returning.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' Marks a load as started, so a later call with refresh ticked takes the early exit above
        ' instead of starting a second load.
        ReportReload = True
        Dim i As Integer
        Dim obRec As Recordset
        Dim itmx() As String
        Dim lvitm As Windows.Forms.ListViewItem
        LableHading.Text = "Settelment Detail"
        ' Items and columns are both cleared, so the column set is rebuilt from scratch on every
        ' run and a switch of series or mode leaves no stale columns.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        AddReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Fixed columns 0 to 3 are Series, Date, Vch No and Party. The row builder writes the same
        ' indexes 0 to 3, then starts its counter i at 4.
        MastList.Columns.Add("Series", 90, Windows.Forms.HorizontalAlignment.Left) '0
        MastList.Columns.Add("Date", 100, Windows.Forms.HorizontalAlignment.Center) '1
        MastList.Columns.Add("Vch No", 80, Windows.Forms.HorizontalAlignment.Left) '2
        ' Party is 150 pixels wide when all modes are shown, since up to 13 amount columns follow
        ' it, and 350 when only one mode column follows.
        If ReportFilters(1) = "All Settlement Mode" Then
            MastList.Columns.Add("Party", 150, Windows.Forms.HorizontalAlignment.Left) '3
        Else
            MastList.Columns.Add("Party", 350, Windows.Forms.HorizontalAlignment.Left) '3
        End If
        ' When requested, GSTIN takes index 4 and pushes every amount column one place right; the
        ' row loop mirrors this by advancing i.
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("GSTIN", 100, Windows.Forms.HorizontalAlignment.Left) '4
        End If
        If ReportFilters(1) = "All Settlement Mode" Then
            ' For all series every mode column is shown. Layout without GSTIN: Cash 4, Card1 to
            ' Card10 at 5 to 14, Cheque 15, Amt Dr to Party 16, Amount 17. With GSTIN each index
            ' is one higher.
            If ReportFilters(0) = "--All Series--" Then
                MastList.Columns.Add("Cash Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card1 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card2 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card3 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card4 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card5 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card6 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card7 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card8 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card9 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Card10 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Cheque Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                MastList.Columns.Add("Amt Dr to Party", 139, Windows.Forms.HorizontalAlignment.Right)
            Else
                ' For one series, its seriesconfig row decides which card columns exist. The flags
                ' b36 to b45 map in order to Card1 to Card10, and a non-zero flag adds that
                ' column. Example: b36=1, b37=0, b38=1 and the rest 0 give Cash, Card1, Card3,
                ' Cheque, Amt Dr to Party.
                Dim str As String = "select b36,b37,b38,b39,b40,b41,b42,b43,b44,b45 from seriesconfig where code=" & MasterData.MasterSeriesName2Code(ReportFilters(0), 9) & " "
                Dim goRs As New ADODB.Recordset
                goRs = QueryExecutor.RunSqlQueryReturn(str, 1)
                ' When no seriesconfig row matches the code, none of the mode columns are added
                ' here; only Amount is added below.
                If goRs.RecordCount <> 0 Then
                    MastList.Columns.Add("Cash Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    If goRs.Fields("b36").Value <> 0 Then
                        MastList.Columns.Add("Card1 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b37").Value <> 0 Then
                        MastList.Columns.Add("Card2 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b38").Value <> 0 Then
                        MastList.Columns.Add("Card3 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b39").Value <> 0 Then
                        MastList.Columns.Add("Card4 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b40").Value <> 0 Then
                        MastList.Columns.Add("Card5 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b41").Value <> 0 Then
                        MastList.Columns.Add("Card6 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b42").Value <> 0 Then
                        MastList.Columns.Add("Card7 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b43").Value <> 0 Then
                        MastList.Columns.Add("Card8 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b44").Value <> 0 Then
                        MastList.Columns.Add("Card9 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    If goRs.Fields("b45").Value <> 0 Then
                        MastList.Columns.Add("Card10 Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    End If
                    MastList.Columns.Add("Cheque Amt", 138, Windows.Forms.HorizontalAlignment.Right)
                    MastList.Columns.Add("Amt Dr to Party", 139, Windows.Forms.HorizontalAlignment.Right)
                End If
            End If
        Else
            ' In single-mode reports the caption in ReportFilters(2) becomes the only mode column.
            ' Its text must match one of the captions tested when the query is built and the rows
            ' are filled.
            MastList.Columns.Add(ReportFilters(2), 100, Windows.Forms.HorizontalAlignment.Right)
        End If
        ' Amount is always the last column; its value comes from tran1 through the query below.
        MastList.Columns.Add("Amount", 120, Windows.Forms.HorizontalAlignment.Right)
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' itmx holds the cell texts of one row. ReDim(42) gives 43 slots, more than the widest
        ' layout needs (18 columns, or 19 with GSTIN).
        ReDim itmx(42)
        ' The layout call runs only after the final column set exists and before any rows are
        ' added.
        Call OpenCustomLayoutA2("SattelmentDetails", MastList)
        Lbl_Header2.Text = "Series Name : " & ReportFilters(0)
        ' Dates print in the company's chosen style: DateToStringBs when Comp_CompanyDateType
        ' equals DateFormatTag, otherwise dd-MM-yyyy. The row dates below use the same test.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & DateToStringBs(ReportFilters(3)) & " To : " & DateToStringBs(ReportFilters(4))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The select list always starts with the key fields, then adds either all 13 mode columns
        ' or only the one named by ReportFilters(2). The row code must read only fields selected
        ' here.
        Dim JV As String = "SELECT "
        JV += " seriescode,dated,vchtype,vchcode,partyacc,"
        If ReportFilters(1) = "All Settlement Mode" Then
            JV += "cashamt,card1amt,card2amt,card3amt,card4amt,card5amt,card6amt,card7amt,card8amt,card9amt,card10amt,chequeamt,partyamt  "
        Else
            ' Each caption maps to its column by lower-casing it and dropping spaces; for example
            ' "Card7 Amt" becomes card7amt. The row code relies on this rule for Card4 to Card10.
            If ReportFilters(2) = "Cash Amt" Then
                JV += "cashamt  "
            ElseIf ReportFilters(2) = "Card1 Amt" Then
                JV += "card1amt  "
            ElseIf ReportFilters(2) = "Card2 Amt" Then
                JV += "card2amt  "
            ElseIf ReportFilters(2) = "Card3 Amt" Then
                JV += "card3amt  "
            ElseIf ReportFilters(2) = "Card4 Amt" Then
                JV += "card4amt  "
            ElseIf ReportFilters(2) = "Card5 Amt" Then
                JV += "card5amt  "
            ElseIf ReportFilters(2) = "Card6 Amt" Then
                JV += "card6amt  "
            ElseIf ReportFilters(2) = "Card7 Amt" Then
                JV += "card7amt  "
            ElseIf ReportFilters(2) = "Card8 Amt" Then
                JV += "card8amt  "
            ElseIf ReportFilters(2) = "Card9 Amt" Then
                JV += "card9amt  "
            ElseIf ReportFilters(2) = "Card10 Amt" Then
                JV += "card10amt  "
            ElseIf ReportFilters(2) = "Cheque Amt" Then
                JV += "chequeamt  "
            ElseIf ReportFilters(2) = "Amt Dr to Party" Then
                JV += "partyamt  "
            End If
        End If
        ' Correlated subqueries resolve each settlement row in the same query. They take the
        ' voucher amount and number from tran1 by vchtype plus vchcode, and the party name, series
        ' name and GSTIN (master1.t10) from master1 by code.
        JV += " ,(select amount from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as amount "
        JV += " ,(select name from master1 where code=settlement.partyacc ) as partyname "
        JV += " ,(select name from master1 where code=settlement.seriescode ) as seriesname "
        JV += " ,(select vchno from tran1 where vchtype=settlement.vchtype and vchcode=settlement.vchcode ) as vchno "
        JV += " ,(select t10 from master1 where code=settlement.partyacc ) as gstin "
        JV += " from settlement  where "
        ' Both date bounds are inclusive; FormatDateLiteral converts them from the filter strings
        ' after CDate.
        JV += "  dated >= " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " and dated <= " & FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "  "
        ' For all series no series condition is added. Otherwise MasterSeriesName2Code (with 9 as
        ' its second argument) turns the series name into its code, which is compared with
        ' seriescode.
        If ReportFilters(0) = "--All Series--" Then
            JV = JV & "  "
        Else
            JV = JV & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 9) & " "
        End If
        ' Rows come back ordered by date, then by voucher code, and are shown in that order.
        JV += " order by dated,vchcode"
        obRec = QueryExecutor.RunSqlQueryReturn(JV, 1)
        Dim A As Integer
        A = 1
        ' ProgressCounter is reset here and advanced once per row; it only drives the progress
        ' bar.
        ProgressCounter = 1
        While obRec.EOF = False
            ' reportAbort is checked before each row. This method sets it True at the end and
            ' never back to False, so the caller must clear it before the next load, or the loop
            ' returns on its first row. An exit here also skips the cleanup at the end of the
            ' method.
            If ReportOptions.reportAbort Then Exit Sub
            ' Percentage of rows done: row 1 of 200 gives 0.5, which rounds to 0 when assigned to
            ' the integer Value, and row 200 gives 100.
            PrgressBar.Value = ProgressCounter / obRec.RecordCount * 100
            ProgressCounter = ProgressCounter + 1
            ' Slots 0 to 41 are blanked so that values from the previous row, such as a GSTIN or a
            ' party name that is null on this row, never carry over.
            itmx(0) = ""
            itmx(1) = ""
            itmx(2) = ""
            itmx(3) = ""
            itmx(4) = ""
            itmx(5) = ""
            itmx(6) = ""
            itmx(7) = ""
            itmx(8) = ""
            itmx(9) = ""
            itmx(10) = ""
            itmx(11) = ""
            itmx(12) = ""
            itmx(13) = ""
            itmx(14) = ""
            itmx(15) = ""
            itmx(16) = ""
            itmx(17) = ""
            itmx(18) = ""
            itmx(19) = ""
            itmx(20) = ""
            itmx(21) = ""
            itmx(22) = ""
            itmx(23) = ""
            itmx(24) = ""
            itmx(25) = ""
            itmx(26) = ""
            itmx(27) = ""
            itmx(28) = ""
            itmx(29) = ""
            itmx(30) = ""
            itmx(31) = ""
            itmx(32) = ""
            itmx(33) = ""
            itmx(34) = ""
            itmx(35) = ""
            itmx(36) = ""
            itmx(37) = ""
            itmx(38) = ""
            itmx(39) = ""
            itmx(40) = ""
            itmx(41) = ""
            ' i is the next free column index after Series, Date, Vch No and Party.
            i = 4
            itmx(0) = obRec.Fields("seriesname").Value
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                itmx(1) = DateToStringBs(obRec.Fields("dated").Value)
            Else
                itmx(1) = Format(obRec.Fields("dated").Value, "dd-MM-yyyy")
            End If
            itmx(2) = Trim((obRec.Fields("vchno").Value))
            ' A null party name leaves column 3 blank.
            If Not IsDBNull(obRec.Fields("partyname").Value) Then
                itmx(3) = obRec.Fields("partyname").Value
            End If
            ' The counter advances even when GSTIN is null, so the later amounts still line up
            ' with the column layout that includes GSTIN.
            If ReportFilters(5) = "Y" Then
                If Not IsDBNull(obRec.Fields("gstin").Value) Then
                    itmx(i) = obRec.Fields("gstin").Value
                End If
                i = i + 1
            End If
            If ReportFilters(1) = "All Settlement Mode" Then
                ' Each amount is shown with the configured currency decimals and added into the
                ' footer total at the same index i. A blank footer slot is first seeded with "0"
                ' so the sum starts from zero. Example: a footer of "100.00" plus a cashamt of
                ' 25.5 gives 125.5, stored back through FormatAmount with 2 places.
                itmx(i) = FormatAmount(obRec.Fields("cashamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                ' Totals are always formatted with 2 places whatever CurrencyDecimalPlace is. The
                ' string-plus-number sum relies on VB converting the footer text to a number. This
                ' method does not clear the footer array, so each total starts from whatever its
                ' slot already holds.
                Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("cashamt").Value, 2)
                i = i + 1
                ' For all series every card column exists, so all ten card amounts are written in
                ' order.
                If ReportFilters(0) = "--All Series--" Then
                    itmx(i) = FormatAmount(obRec.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card1amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card2amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card3amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card4amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card4amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card5amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card5amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card6amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card6amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card7amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card7amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card8amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card8amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card9amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card9amt").Value, 2)
                    i = i + 1
                    itmx(i) = FormatAmount(obRec.Fields("card10amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card10amt").Value, 2)
                    i = i + 1
                Else
                    ' The same seriesconfig flags that chose the header columns are queried again
                    ' for each row. Each non-zero flag writes its card amount and advances i,
                    ' which keeps the cells aligned with the columns built above.
                    Dim str As String = "select b36,b37,b38,b39,b40,b41,b42,b43,b44,b45 from seriesconfig where code=" & MasterData.MasterSeriesName2Code(ReportFilters(0), 9) & " "
                    Dim goRs1 As New ADODB.Recordset
                    goRs1 = QueryExecutor.RunSqlQueryReturn(str, 1)
                    If goRs1.RecordCount <> 0 Then
                        If goRs1.Fields("b36").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card1amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b37").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card2amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b38").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card3amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b39").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card4amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card4amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b40").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card5amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card5amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b41").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card6amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card6amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b42").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card7amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card7amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b43").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card8amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card8amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b44").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card9amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card9amt").Value, 2)
                            i = i + 1
                        End If
                        If goRs1.Fields("b45").Value <> 0 Then
                            itmx(i) = FormatAmount(obRec.Fields("card10amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                            Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card10amt").Value, 2)
                            i = i + 1
                        End If
                    End If
                End If

                ' Cheque, party debit and voucher amount follow the cards, in the same order as
                ' their columns.
                itmx(i) = FormatAmount(obRec.Fields("chequeamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("chequeamt").Value, 2)
                i = i + 1
                ' The party debit cell is shown with 2 decimal places rather than
                ' CurrencyDecimalPlace.
                itmx(i) = FormatAmount(obRec.Fields("partyamt").Value, 2)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("partyamt").Value, 2)
                i = i + 1
                ' i is not advanced after Amount because it is the last column.
                itmx(i) = FormatAmount(obRec.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("amount").Value, 2)
            Else
                ' In single mode the query selected only the chosen field, so exactly one branch
                ' reads it; Amount then goes into the next slot.
                If ReportFilters(2) = "Cash Amt" Then
                    itmx(i) = FormatAmount(obRec.Fields("cashamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("cashamt").Value, 2)
                    i = i + 1
                ElseIf ReportFilters(2) = "Card1 Amt" Then
                    itmx(i) = FormatAmount(obRec.Fields("card1amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card1amt").Value, 2)
                    i = i + 1
                ElseIf ReportFilters(2) = "Card2 Amt" Then
                    itmx(i) = FormatAmount(obRec.Fields("card2amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card2amt").Value, 2)
                    i = i + 1
                ElseIf ReportFilters(2) = "Card3 Amt" Then
                    itmx(i) = FormatAmount(obRec.Fields("card3amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("card3amt").Value, 2)
                    i = i + 1
                ElseIf Left(CStr(ReportFilters(2)), 4) = "Card" Then
                    Dim cardField As String = LCase(Replace(CStr(ReportFilters(2)), " ", ""))
                    itmx(i) = FormatAmount(obRec.Fields(cardField).Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields(cardField).Value, 2)
                    i = i + 1
                ElseIf ReportFilters(2) = "Cheque Amt" Then
                    itmx(i) = FormatAmount(obRec.Fields("chequeamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("chequeamt").Value, 2)
                    i = i + 1
                ElseIf ReportFilters(2) = "Amt Dr to Party" Then
                    itmx(i) = FormatAmount(obRec.Fields("partyamt").Value, 2)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                    Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("partyamt").Value, 2)
                    i = i + 1
                End If
                itmx(i) = FormatAmount(obRec.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = "0"
                Throw_Total_Footer(i) = FormatAmount(Throw_Total_Footer(i) + obRec.Fields("amount").Value, 2)
            End If


            ' The list item is built from the whole itmx array, one cell per slot in order, so
            ' slot index equals column index.
            lvitm = New Windows.Forms.ListViewItem(itmx)
            ' The Tag keeps vchcode, seriescode and vchtype joined by semicolons with a trailing
            ' one, for example "15;3;9;". This lets the voucher behind a row be found from the
            ' item alone.
            lvitm.Tag = obRec.Fields("vchcode").Value & ";" & obRec.Fields("seriescode").Value & ";" & obRec.Fields("vchtype").Value & ";"
            MastList.Items.Add(lvitm)
            obRec.MoveNext()
            ' DoEvents between rows keeps the form responsive and lets queued events run, so a
            ' change they make to reportAbort is seen at the next row's check.
            System.Windows.Forms.Application.DoEvents()
        End While
        ' Normal completion leaves the same state as the early exit at the top: both flags True
        ' and the progress bar hidden.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
