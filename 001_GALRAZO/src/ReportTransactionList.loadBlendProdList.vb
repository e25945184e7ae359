' Builds a ListView report of blend production vouchers, voucher type 8 in the series named Blend,
' between two dates, with flags in ReportFilters switching columns on and off. It adds the
' headers, runs a line count and a main query, then walks the main recordset and writes each line
' into one shared string array in exactly the header order. For each line it may run further
' queries for work-order, serial, batch, parameter and MRP details, which add coloured lines below
' it. Quantity and amount totals build up in Throw_Total_Footer by column index. ReportReload and
' AppGlobals.reportAbort decide whether a run starts at all or stops early.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' All arguments are ByRef; the method writes back to ReportReload, Throw_Total_Footer and the
    ''' labels, list and progress bar. ReportFilters is read by index: 0 and 1 are the inclusive
    ''' start and end dates, 2 is a master1 column name spliced into SQL as the item name source, 3
    ''' adds Material Center, 4 adds Price and Amount pairs, 5 to 8 add serial, batch, parameter and
    ''' MRP detail lines, 9 shows cancelled vouchers, 10 adds W.O. No and Process Group, and 11 adds
    ''' Job Card No. The flags are compared against "Y" or "N".
    ''' </summary>
    Public Sub loadBlendProdList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local shorthands for shared application objects. MasterData supplies every code-to-name
        ' and series lookup below, and InventorySettings supplies the quantity and price decimal
        ' counts used when formatting cells.
        Dim gCurrConAcName As GALRAZO.MasterService = AppGlobals.MasterData
        Dim gCompProfile As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim gCompConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Date cells and header dates go through gFormatDate when the company date type equals
        ' this constant, and through the fixed pattern dd-MM-yyyy otherwise; the same test is
        ' repeated wherever a date is written.
        Const gDtfyyyymmdd As String = CompanyDateTypeAD
        ' Numbers the main-query rows from 1, and the value is read before it is incremented, so
        ' the last row drives the progress bar to exactly 100.
        Dim gTmpEnterCnt As Long
        ' A run is skipped when the refresh box is checked and ReportReload is already True. The
        ' list keeps whatever it showed, the same closing flags as a finished run are set, and the
        ' progress bar is hidden. ReportReload is ByRef and is set to True just below, so while
        ' the box stays checked the caller's next call returns here.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim tSearchGroup As String = -1
        If gCompProfile.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rsTemp As New ADODB.Recordset
            rsTemp.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim tsqlText As String = "select top 1 p1 from master1  where mastertype=51 and code =" & gCompProfile.GeneralDetails.TagSeriesGroup & " "
            rsTemp = QueryExecutor.RunSqlQueryReturn(tsqlText, 1)

            If rsTemp.RecordCount > 0 Then
                tSearchGroup = rsTemp.Fields("p1").Value
            End If
        End If
        ' Set only after the early-exit test has passed, so the first call in a checked-refresh
        ' sequence still builds the report and only later calls are turned away.
        ReportReload = True
        Dim COLONEAMOUNT As Double
        Dim RunSqlString, tEntrySql As String
        LableHading.Text = "List of Blend Production Vouchers"

        ' TrnRefVchcode holds the voucher code of the last non-cancelled line. Each new row is
        ' compared with it to decide whether that row starts a voucher, and so prints date and
        ' number, or continues one.
        Dim TrnRefVchcode As Double
        Dim TrnRefItemcode As Double
        ' Items and columns are both cleared because the column set depends on the filters and can
        ' differ from one run to the next.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' The string is converted implicitly to Double. Because it is set before the loop, the
        ' first non-cancelled row counts as a new voucher unless its code equals this value.
        TrnRefVchcode = "99999999999.99"
        TrnRefItemcode = "99999999999.99"
        ' This header order is the layout every row writer below follows, slot by slot, in
        ' array_cont. Example with filters 11, 10 and 3 off and 4 on: Date 0, Vch No 1, Item Name
        ' 2, Unit 3, Item Generated 4, Price 5, Amount 6, Item Consumed 7, Price 8, Amount 9. With
        ' 11, 10, 3 and 4 all on there are 14 columns, with Item Generated at 8 and Item Consumed
        ' at 11.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        If ReportFilters.Item(11) = "Y" Then MastList.Columns.Add("Job Card No", 80, HorizontalAlignment.Center)
        If ReportFilters.Item(10) = "Y" Then
            MastList.Columns.Add("W.O. No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Center)
        End If
        If ReportFilters.Item(5) = "N" And ReportFilters.Item(6) = "N" And ReportFilters.Item(7) = "N" And ReportFilters.Item(8) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        If ReportFilters.Item(3) = "Y" Then MastList.Columns.Add("Material Center", 110, HorizontalAlignment.Left)

        ' Item Generated and Item Consumed each get their own Price and Amount pair when filter 4
        ' is Y. Each data line fills one of the two groups and blanks the other according to its
        ' srno.
        MastList.Columns.Add("Item Generated", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Item Consumed", 100, HorizontalAlignment.Right)
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' Details view is the ListView mode that shows columns and subitems; full-row and multiple
        ' selection let whole voucher lines be picked together.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Runs after every column has been added, so whatever it does to widths applies to this
        ' run's final column set.
        Call ListColWidth("StkJournalList", MastList)
        ' Shared row buffer reused for every line added to the list, including caption and detail
        ' lines. Since values survive from one line to the next, each writer assigns every slot up
        ' to the column count in header order, so no earlier text appears under a later line's
        ' headers.
        Dim array_cont(200) As String
        ' entryCnt receives the total from the count query and is only carried in each voucher
        ' line's Tag. tReftrnrowcount numbers vouchers in report order and rises once for each new
        ' non-cancelled voucher.
        Dim entryCnt, tReftrnrowcount As Int64
        entryCnt = 0
        tReftrnrowcount = 0

        ' Counts report lines using the same series, voucher type and date filters as the main
        ' query. The inner select gives one row per distinct voucher, series, date, number, item,
        ' srno and material centre from tran2 rows of trantype 1, plus one row per cancelled tran1
        ' voucher; the outer select counts them.
        tEntrySql = " select count(vchcode) as entryno from(select SeriesCode ,dated ,vchcode , vchno ,srno,mastercode1,mastercode2,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel "
        tEntrySql = tEntrySql & " from tran2 "
        tEntrySql = tEntrySql & " where trantype=1  and vchtype=" & 8 & ""
        ' The series code is looked up by name on every use. The same call appears in each query,
        ' so the count and the main query select the same series.
        tEntrySql = tEntrySql & " and seriescode = " & gCurrConAcName.MasterSeriesName2Code("Blend", 8) & "  "
        ' Both bounds are inclusive. Items 0 and 1 go through CDate first, so they must hold
        ' values CDate accepts, or the method throws here before any query runs.
        tEntrySql = tEntrySql & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
        tEntrySql = tEntrySql & "  group by vchcode ,SeriesCode ,dated , vchno,mastercode1,srno,mastercode2 "

        tEntrySql = tEntrySql & " union all"
        ' The second half of the union adds one row per cancelled tran1 voucher in the same series
        ' and date range, with zero srno and item and the material centre taken from v2.
        tEntrySql = tEntrySql & "  select SeriesCode ,dated ,vchcode , vchno ,0 as srno,0 as mastercode1,v2 as mastercode2, cancelled as cancel "
        tEntrySql = tEntrySql & " from tran1 "
        tEntrySql = tEntrySql & " where vchtype=" & 8 & " and cancelled<>0 "

        tEntrySql = tEntrySql & " and seriescode = " & gCurrConAcName.MasterSeriesName2Code("Blend", 8) & "  "
        tEntrySql = tEntrySql & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
        tEntrySql = tEntrySql & "  ) as v "

        Dim rsEntryno As New ADODB.Recordset
        ' With no rows returned, entryCnt stays 0. The RecordCount > 0 tests here and below rely
        ' on the recordset from RunSqlQueryReturn reporting its row count.
        rsEntryno = QueryExecutor.RunSqlQueryReturn(tEntrySql, 1)
        If rsEntryno.RecordCount > 0 Then entryCnt = rsEntryno.Fields("entryno").Value

        ' One row per voucher line: tran2 rows of trantype 1 grouped by voucher, series, date,
        ' number, item, srno, material centre and the v145 and v151 columns, with qty and amt as
        ' the sums of v145 and v151. The job card number and cancelled state come from the
        ' voucher's tran1 row through correlated subqueries.
        RunSqlString = " select SeriesCode ,dated ,vchcode , vchno ,srno,mastercode1,mastercode2,(select jcrdno from tran1 as t where t.vchcode=tran2.vchcode)  as jno,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' itemName reads whichever master1 column filter item 2 names, so that item must be a
        ' valid column name of master1. unit is the item's v1 code, turned into a name later.
        RunSqlString = RunSqlString & " (select " & ReportFilters.Item(2) & " from master1 where code=tran2.mastercode1) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        RunSqlString = RunSqlString & " sum(v145) as qty,sum(v151) as amt"
        RunSqlString = RunSqlString & " from tran2 "
        RunSqlString = RunSqlString & " where trantype=1 and vchtype=" & 8 & ""
        RunSqlString = RunSqlString & " and seriescode = " & gCurrConAcName.MasterSeriesName2Code("Blend", 8) & "  "
        RunSqlString = RunSqlString & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
        RunSqlString = RunSqlString & "  group by vchcode ,SeriesCode ,dated , vchno,mastercode1,srno,mastercode2,v145,v151 "

        RunSqlString = RunSqlString & " union all"
        ' The cancelled rows supply the same column list as the tran2 half, using zero for item,
        ' unit, quantity and amount and the text '0' for the item name, so the union lines up.
        RunSqlString = RunSqlString & "  select SeriesCode ,dated ,vchcode , vchno ,0 as srno,0 as mastercode1,v2 as mastercode2,jcrdno as jno, cancelled as cancel, "
        RunSqlString = RunSqlString & " '0' as itemName ,0 as unit,"
        RunSqlString = RunSqlString & " 0 as qty,0 as amt"
        RunSqlString = RunSqlString & " from tran1 "
        RunSqlString = RunSqlString & " where vchtype=" & 8 & " and cancelled<>0 "
        RunSqlString = RunSqlString & " and seriescode = " & gCurrConAcName.MasterSeriesName2Code("Blend", 8) & "  "
        RunSqlString = RunSqlString & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
        ' Ordering by date, number, voucher code and srno keeps the lines of one voucher together
        ' and places its lines with srno below 1001 before those at 1001 or above. The date and
        ' number blanking for repeat lines depends on this grouping.
        RunSqlString = RunSqlString & "  order by dated,vchno,vchcode,srno  "

        Dim rsvoh As New ADODB.Recordset
        Dim rs_ref As New ADODB.Recordset
        ' rsvoh drives the main loop. rs_ref is replaced on each iteration by the work-order
        ' reference lookup for the current voucher.
        rsvoh = QueryExecutor.RunSqlQueryReturn(RunSqlString, 1)
        Dim tjcrdno As String = ""
        ' The heading helper runs before the two header labels are set, so the series and date
        ' text written next replaces whatever it left in Lbl_Header4 and Lbl_Header5.
        Call LebelDisplayHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The series shown is the fixed name Blend, the same name every query resolves to a series
        ' code.
        Lbl_Header4.Text = "Series Name : " & "Blend"

        If AppGlobals.Comp_CompanyDateType = gDtfyyyymmdd Then
            ' Header dates follow the same date-type rule as the date cells. In the other branch
            ' both filter dates are converted with CDate and shown day first, then month, then a
            ' four-digit year, separated by hyphens.
            Lbl_Header5.Text = "From : " & gFormatDate(ReportFilters.Item(0)) & " To : " & gFormatDate(ReportFilters.Item(1))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
        End If
        ' Hold the W.O. number and process group name taken from the reference lookup; they are
        ' written only into the W.O. No and Process Group cells of a voucher's first line.
        Dim jcno As String = ""
        Dim processGrp As String = ""
        gTmpEnterCnt = 1
        ' Each iteration handles one main-query row and adds one or more list lines: either the
        ' voucher line followed by any serial, batch, parameter and MRP lines for it, or at most
        ' one cancelled line.
        Do While rsvoh.EOF = False
            ' AppGlobals.reportAbort is set to True at the end of every run and nothing in this method
            ' sets it back to False. It must therefore be False on entry, or the loop stops at its
            ' first row. Leaving here keeps the rows added so far and skips the closing steps, so
            ' the progress bar stays visible.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' Example: with 12 rows, the third row sets 3 / 12 * 100 = 25, the first sets about 8
            ' once converted to the bar's integer Value, and the last sets 100.
            PrgressBar.Value = (gTmpEnterCnt / rsvoh.RecordCount) * 100
            gTmpEnterCnt = gTmpEnterCnt + 1
            jcno = ""
            ' Runs once per main row. It finds vchitemref rows with method 1 whose refcode also
            ' appears on method 2 rows for this voucher. Only the first returned row is read: its
            ' vchno becomes the W.O. number, and the parentgrp of the mastertype 206 master named
            ' by its v4 becomes the process group, turned into a name.
            rs_ref = QueryExecutor.RunSqlQueryReturn("select vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchcode=" & rsvoh.Fields("vchcode").Value & ")", 1)
            If rs_ref.RecordCount > 0 Then
                jcno = Trim(rs_ref.Fields("vchno").Value)
                processGrp = gCurrConAcName.MasterCode2Name(rs_ref.Fields("processgrp").Value)
            End If


            ' Clears the first 17 slots before each main row; the row writers below then assign
            ' every slot up to the column count.
            array_cont(0) = ""
            array_cont(1) = ""
            array_cont(2) = ""
            array_cont(3) = ""
            array_cont(4) = ""
            array_cont(5) = ""
            array_cont(6) = ""
            array_cont(7) = ""
            array_cont(8) = ""
            array_cont(9) = ""
            array_cont(10) = ""
            array_cont(11) = ""
            array_cont(12) = ""
            array_cont(13) = ""
            array_cont(14) = ""
            array_cont(15) = ""
            array_cont(16) = ""
            ' COLONEAMOUNT is both the write position in array_cont and the index into
            ' Throw_Total_Footer, so a column's running total sits at that column's index. It is a
            ' Double used as an array index and is converted implicitly each time.
            COLONEAMOUNT = 0
            ' A cancel value of 0 marks a normal line. Any other value goes to the cancelled
            ' branch at the end, which adds a line only when filter 9 is Y.
            If rsvoh.Fields("cancel").Value = 0 Then
                If TrnRefVchcode <> rsvoh.Fields("vchcode").Value Then 'entering
                    ' Counted only when the voucher code changes, so every line of one voucher
                    ' carries the same ordinal in its Tag.
                    tReftrnrowcount = tReftrnrowcount + 1
                    If AppGlobals.Comp_CompanyDateType = gDtfyyyymmdd Then
                        array_cont(COLONEAMOUNT) = gFormatDate(rsvoh.Fields("dated").Value)
                    Else
                        array_cont(COLONEAMOUNT) = Format(rsvoh.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = Trim(rsvoh.Fields("vchno").Value)
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    ' The same flag that added the Job Card No header decides whether this cell is
                    ' written; that keeps the later cells under their headers.
                    If ReportFilters.Item(11) = "Y" Then
                        array_cont(COLONEAMOUNT) = Trim(rsvoh.Fields("jno").Value)
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    ' The W.O. No and Process Group cells take values from the reference lookup
                    ' when it found a number. Otherwise two blanks hold their places so the later
                    ' cells stay aligned.
                    If ReportFilters.Item(10) = "Y" Then
                        If Not IsDBNull(Trim(jcno)) Then
                            If Len(Trim(jcno)) = 0 Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            Else
                                array_cont(COLONEAMOUNT) = Trim(jcno)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = Trim(processGrp)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                    End If
                    ' Item name comes straight from the query; unit holds a master code and is
                    ' turned into its name here.
                    array_cont(COLONEAMOUNT) = rsvoh.Fields("itemName").Value
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    ' When filter 3 is Y, the material centre code in mastercode2 is turned into a
                    ' name for the Material Center column.
                    array_cont(COLONEAMOUNT) = gCurrConAcName.MasterCode2Name(rsvoh.Fields("unit").Value)
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(3) = "Y" Then
                        array_cont(COLONEAMOUNT) = gCurrConAcName.MasterCode2Name(rsvoh.Fields("mastercode2").Value)
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If


                    ' An srno below 1001 puts quantity, price and amount in the Item Generated
                    ' group. At 1001 or above that group is blanked. A null qty blanks the group
                    ' in either case and adds nothing to the footer.
                    If rsvoh.Fields("srno").Value < 1001 Then
                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            ' Footer totals are kept as formatted strings. An empty slot is first
                            ' seeded with 0; then the stored text is parsed with CDbl, the row
                            ' value added, and the sum formatted to 2 decimals. Example with the
                            ' ten-column layout shown at the headers: generated quantities 10.5
                            ' and 4.25 leave slot 4 holding gFormatNumber(14.75, 2).
                            array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value, gCompConfig.QtyDecimal)

                            If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                Throw_Total_Footer(COLONEAMOUNT) = 0
                            End If
                            Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value)), 2)
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then

                                ' Price is derived as amount over quantity, for example amt 500
                                ' and qty 20 give 25, shown to ItemPriceDecimal places. The amount
                                ' cell uses the currency decimal setting, while the footer adds
                                ' the unrounded amount and keeps 2 decimals.
                                array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / rsvoh.Fields("qty").Value, gCompConfig.ItemPriceDecimal)
                                COLONEAMOUNT = COLONEAMOUNT + 1

                                array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If

                    Else

                        ' For lines at srno 1001 or above, the Item Generated group is blank
                        ' whether or not qty is null, so those lines never add to the generated
                        ' totals.
                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If
                    End If

                    ' An srno of 1001 or above fills the Item Consumed group. A negative quantity
                    ' is shown and totalled as positive, and the price divides the amount by that
                    ' positive quantity, while the amount is shown and totalled as stored.
                    ' Example: qty -12 and amt 300 show 12, 25 and 300 and add 12 and 300 to their
                    ' footer slots.
                    If rsvoh.Fields("srno").Value >= 1001 Then

                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            If rsvoh.Fields("qty").Value < 0 Then
                                array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value * (-1), gCompConfig.QtyDecimal)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value * (-1))), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / (rsvoh.Fields("qty").Value * (-1)), gCompConfig.ItemPriceDecimal)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                        Throw_Total_Footer(COLONEAMOUNT) = 0
                                    End If
                                    Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                            Else
                                ' Non-negative consumed quantities are used as they are, with the
                                ' same price, amount and footer steps as the negative case.
                                array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value, gCompConfig.QtyDecimal)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value)), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / rsvoh.Fields("qty").Value, gCompConfig.ItemPriceDecimal)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                        Throw_Total_Footer(COLONEAMOUNT) = 0
                                    End If
                                    Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                            End If
                        End If
                    Else
                        ' Lines with srno below 1001 blank the Item Consumed group, so each data
                        ' line contributes to exactly one of the two groups.
                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If
                    End If
                Else
                    ' Same voucher as the previous line: date, number, job card and W.O. cells are
                    ' blank, so a voucher's header details print once, on its first line. Item,
                    ' unit, material centre and both quantity groups follow the same rules as on
                    ' the first line.
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(11) = "Y" Then
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    If ReportFilters.Item(10) = "Y" Then
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    array_cont(COLONEAMOUNT) = rsvoh.Fields("itemName").Value
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = gCurrConAcName.MasterCode2Name(rsvoh.Fields("unit").Value)
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(3) = "Y" Then
                        array_cont(COLONEAMOUNT) = gCurrConAcName.MasterCode2Name(rsvoh.Fields("mastercode2").Value)
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    ' This repeats the generated and consumed logic of the first-line branch, with
                    ' the same srno split, sign handling and footer updates, so totals include
                    ' every line of a voucher.
                    If rsvoh.Fields("srno").Value < 1001 Then
                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value, gCompConfig.QtyDecimal)

                            If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                Throw_Total_Footer(COLONEAMOUNT) = 0
                            End If
                            Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value)), 2)
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / rsvoh.Fields("qty").Value, gCompConfig.ItemPriceDecimal)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If

                    Else

                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If
                    End If
                    If rsvoh.Fields("srno").Value >= 1001 Then

                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            If rsvoh.Fields("qty").Value < 0 Then
                                array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value * (-1), gCompConfig.QtyDecimal)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value * (-1))), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / (rsvoh.Fields("qty").Value * (-1)), gCompConfig.ItemPriceDecimal)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                        Throw_Total_Footer(COLONEAMOUNT) = 0
                                    End If
                                    Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                            Else
                                array_cont(COLONEAMOUNT) = gFormatQuantity(rsvoh.Fields("qty").Value, gCompConfig.QtyDecimal)
                                If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                    Throw_Total_Footer(COLONEAMOUNT) = 0
                                End If
                                Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("qty").Value)), 2)
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value / rsvoh.Fields("qty").Value, gCompConfig.ItemPriceDecimal)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = gFormatNumber(rsvoh.Fields("amt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If (Len(Trim(Throw_Total_Footer(COLONEAMOUNT))) = 0) Then
                                        Throw_Total_Footer(COLONEAMOUNT) = 0
                                    End If
                                    Throw_Total_Footer(COLONEAMOUNT) = gFormatNumber((CDbl(Throw_Total_Footer(COLONEAMOUNT)) + CDbl(rsvoh.Fields("amt").Value)), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                            End If
                        End If
                    Else
                        If IsDBNull(rsvoh.Fields("qty").Value) Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        Else
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                        End If
                    End If


                End If
                ' Updated after every non-cancelled row. Cancelled rows skip it, so a normal line
                ' that follows a cancelled one is compared with the last normal voucher.
                TrnRefVchcode = rsvoh.Fields("vchcode").Value
                TrnRefItemcode = rsvoh.Fields("mastercode1").Value
                ' The item's subitems are created from the array's current strings, which is why
                ' the same array can be overwritten for the next line.
                Dim ArrColumnContents As New ListViewItem(array_cont)

                ' Tag holds vchcode;seriescode;8;voucher ordinal;entry count; with a trailing
                ' separator. Example: the third voucher, code 501 in series 12, with 40 counted
                ' lines gives "501;12;8;3;40;". Caption, detail and cancelled lines get no Tag.
                ArrColumnContents.Tag = rsvoh.Fields("Vchcode").Value & ";" & rsvoh.Fields("SeriesCode").Value & ";" & 8 & ";" & tReftrnrowcount & ";" & entryCnt & ";"
                MastList.Items.Add(ArrColumnContents)
                ' Serial details for this line's item, material centre and voucher. When any
                ' exist, a green caption line comes first, followed by one chocolate line per
                ' serial, each holding all its text in the Item Name position.
                If ReportFilters.Item(5) = "Y" Then

                    Dim TstockjvSrno As String
                    ' The report date range is applied to the detail table too, so only entries
                    ' inside the range are listed.
                    TstockjvSrno = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsvoh.Fields("mastercode1").Value & " and mccode=" & rsvoh.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rsvoh.Fields("vchcode").Value & " "
                    TstockjvSrno = TstockjvSrno & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
                    Dim rsMrp As New ADODB.Recordset
                    rsMrp = QueryExecutor.RunSqlQueryReturn(TstockjvSrno, 1)
                    If rsMrp.RecordCount > 0 Then
                        ' COLONEAMOUNT restarts at 0 for each caption or detail line because each
                        ' one is written into the shared array from the first column.
                        COLONEAMOUNT = 0

                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(11) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ' The caption sits in the Item Name position because the blanks before it
                        ' follow the same flags as the voucher line's leading cells.
                        array_cont(COLONEAMOUNT) = "***** serial no. wise details *****"
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ArrColumnContents = New ListViewItem(array_cont)
                        ArrColumnContents.ForeColor = Color.Green

                        MastList.Items.Add(ArrColumnContents)
                    End If
                    ' On an empty recordset EOF is already true and the loop body never runs, so
                    ' the RecordCount test above only decides whether the caption appears.
                    Do While rsMrp.EOF = False
                        COLONEAMOUNT = 0

                        array_cont(COLONEAMOUNT) = ""

                        COLONEAMOUNT = COLONEAMOUNT + 1

                        array_cont(COLONEAMOUNT) = ""

                        COLONEAMOUNT = COLONEAMOUNT + 1

                        If ReportFilters.Item(11) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ' Each serial line is a single text: the serial number, five spaces padded
                        ' by single spaces, the quantity to 2 decimals and, when filter 4 is Y,
                        ' v3. Negative quantities are shown as positive; v3 keeps its sign here.
                        If rsMrp.Fields("mainqty").Value >= 0 Then
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = rsMrp.Fields("serialno").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("v3").Value, 2)

                            Else
                                array_cont(COLONEAMOUNT) = rsMrp.Fields("serialno").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value, 2)
                            End If

                        Else
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = rsMrp.Fields("serialno").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("v3").Value, 2)
                            Else
                                array_cont(COLONEAMOUNT) = rsMrp.Fields("serialno").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value * (-1), 2)
                            End If
                        End If
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ArrColumnContents = New ListViewItem(array_cont)
                        ArrColumnContents.ForeColor = Color.Chocolate

                        MastList.Items.Add(ArrColumnContents)
                        rsMrp.MoveNext()
                    Loop
                End If
                If ReportFilters.Item(6) = "Y" Then

                    Dim tbatchSrno As String
                    ' Batch rows are matched with batchdetails.mastercode2 equal to the item and
                    ' mastercode1 equal to the material centre, the reverse of the tran2 field
                    ' names, which is why the two fields appear crossed.
                    tbatchSrno = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsvoh.Fields("mastercode1").Value & " and mastercode1=" & rsvoh.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rsvoh.Fields("vchcode").Value & " "
                    tbatchSrno = tbatchSrno & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
                    Dim rsbatch As New ADODB.Recordset
                    rsbatch = QueryExecutor.RunSqlQueryReturn(tbatchSrno, 1)
                    If rsbatch.RecordCount > 0 Then
                        COLONEAMOUNT = 0
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1

                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(11) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = "***** Batch no. wise details *****"
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ArrColumnContents = New ListViewItem(array_cont)
                        ArrColumnContents.ForeColor = Color.Green

                        MastList.Items.Add(ArrColumnContents)
                    End If
                    Do While rsbatch.EOF = False
                        COLONEAMOUNT = 0
                        ' Only batch rows with a nonzero vchtype produce a line; the recordset
                        ' still advances for every row.
                        If rsbatch.Fields("vchtype").Value <> 0 Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1

                            array_cont(COLONEAMOUNT) = ""

                            COLONEAMOUNT = COLONEAMOUNT + 1

                            If ReportFilters.Item(11) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            ' For a negative batch quantity both the quantity and v3 are shown
                            ' with their sign flipped, unlike the serial lines, where v3 is left
                            ' as stored.
                            If rsbatch.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("v3").Value, 2)

                                Else
                                    array_cont(COLONEAMOUNT) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("mainqty").Value, 2)
                                End If

                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("v3").Value * (-1), 2)
                                Else
                                    array_cont(COLONEAMOUNT) = rsbatch.Fields("batchno").Value & " " & Space(5) & " " & gFormatNumber(rsbatch.Fields("mainqty").Value * (-1), 2)
                                End If
                            End If
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            ArrColumnContents = New ListViewItem(array_cont)
                            ArrColumnContents.ForeColor = Color.Chocolate

                            MastList.Items.Add(ArrColumnContents)

                        End If
                        rsbatch.MoveNext()
                    Loop
                End If
                ' Which parameter configuration applies depends on the item's group, loaded
                ' through LoadItemGrpMaster from the item's parent group code. A
                ' ParameterConfigType of 0 selects the configuration stored under item group -1;
                ' any other value selects the configuration of the item's parent group.
                If ReportFilters.Item(7) = "Y" Then
                    Dim Tstr As String
                    Dim ParaNocode1 As Object
                    Dim ItemGrpMaster As MasterConfig.udtMasterItemGrp
                    ItemGrpMaster = MasterSettings.LoadItemGrpMaster(gCurrConAcName.MasterCode2ParGrpCode(rsvoh.Fields("mastercode1").Value))
                    If ItemGrpMaster.ParameterConfigType = 0 Then
                        Tstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        Tstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsvoh.Fields("mastercode1").Value & ")"
                    End If

                    Dim RSParameterconfig As New ADODB.Recordset
                    RSParameterconfig = QueryExecutor.RunSqlQueryReturn(Tstr, 1)
                    ' The parameter query below does not depend on the configuration row, so each
                    ' configuration row lists the same parameter rows, with its own caption line
                    ' and its own labels.
                    Do While RSParameterconfig.EOF = False

                        array_cont(0) = ""
                        array_cont(1) = ""
                        array_cont(2) = ""
                        array_cont(3) = ""
                        array_cont(4) = ""
                        array_cont(5) = ""
                        array_cont(6) = ""
                        array_cont(7) = ""
                        array_cont(8) = ""
                        ' numberofparameter, from 1 to 5, decides how many parameter labels and
                        ' values appear in each detail text.
                        ParaNocode1 = RSParameterconfig.Fields("numberofparameter").Value

                        Dim TparaSrno As String
                        ' munit turns the item's unit code, its master1 v1, into a name inside the
                        ' query, so each detail text carries the unit without a separate lookup.
                        TparaSrno = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsvoh.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsvoh.Fields("mastercode1").Value & " and mastercode1=" & rsvoh.Fields("mastercode2").Value & ""

                        TparaSrno = TparaSrno & " and vchcode=" & rsvoh.Fields("Vchcode").Value & " and vchtype=" & 8 & ""
                        TparaSrno = TparaSrno & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "

                        Dim rsitmpara As New ADODB.Recordset
                        rsitmpara = QueryExecutor.RunSqlQueryReturn(TparaSrno, 1)
                        ' Reset for each configuration row so that its caption and detail lines
                        ' start at the first column.
                        COLONEAMOUNT = 0

                        If rsitmpara.RecordCount > 0 Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1

                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1

                            If ReportFilters.Item(11) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If

                            ' Like the other captions, this one is written only when the parameter
                            ' query returned rows, so items without parameter entries get no
                            ' caption.
                            array_cont(COLONEAMOUNT) = "***** Parameter wise details *****"
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If

                            ArrColumnContents = New ListViewItem(array_cont)
                            ArrColumnContents.ForeColor = Color.Green
                            MastList.Items.Add(ArrColumnContents)
                            ' One chocolate line per parameter row. All of its text goes in the
                            ' Item Name position and the remaining cells are blank.
                            Do While rsitmpara.EOF = False

                                COLONEAMOUNT = 0

                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1

                                array_cont(COLONEAMOUNT) = ""

                                COLONEAMOUNT = COLONEAMOUNT + 1

                                If ReportFilters.Item(11) = "Y" Then
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                                If ReportFilters.Item(10) = "Y" Then
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If

                                ' Example with two parameters: the text reads P1(label) : name ,
                                ' P2(label) : name , Qty : quantity(unit). Labels come from the
                                ' configuration row, names from MasterParameterCode2Name, and the
                                ' quantity is formatted to 2 decimals.
                                If rsitmpara.Fields("mainqty").Value >= 0 Then
                                    If ParaNocode1 = 1 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value, 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                    ElseIf ParaNocode1 = 2 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value, 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                    ElseIf ParaNocode1 = 3 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value, 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                    ElseIf ParaNocode1 = 4 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , P4(" & RSParameterconfig.Fields("p4").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para4").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value, 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                    ElseIf ParaNocode1 = 5 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , P4(" & RSParameterconfig.Fields("p4").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para4").Value) & " , P5(" & RSParameterconfig.Fields("p5").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para5").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value, 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                    End If
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                Else
                                    ' Negative quantities print as positive; the rest of the text
                                    ' is built the same way as in the non-negative branch.
                                    If ParaNocode1 = 1 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value * (-1), 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                        COLONEAMOUNT = COLONEAMOUNT + 1
                                    ElseIf ParaNocode1 = 2 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value * (-1), 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                        COLONEAMOUNT = COLONEAMOUNT + 1
                                    ElseIf ParaNocode1 = 3 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value * (-1), 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                        COLONEAMOUNT = COLONEAMOUNT + 1
                                    ElseIf ParaNocode1 = 4 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , P4(" & RSParameterconfig.Fields("p4").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para4").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value * (-1), 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                        COLONEAMOUNT = COLONEAMOUNT + 1
                                    ElseIf ParaNocode1 = 5 Then
                                        array_cont(COLONEAMOUNT) = "P1" & "(" & RSParameterconfig.Fields("p1").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para1").Value) & " , P2(" & RSParameterconfig.Fields("p2").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para2").Value) & " , P3(" & RSParameterconfig.Fields("p3").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para3").Value) & " , P4(" & RSParameterconfig.Fields("p4").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para4").Value) & " , P5(" & RSParameterconfig.Fields("p5").Value & ")" & " : " & gCurrConAcName.MasterParameterCode2Name(rsitmpara.Fields("para5").Value) & " , Qty : " & gFormatNumber(rsitmpara.Fields("mainqty").Value * (-1), 2) & "(" & rsitmpara.Fields("munit").Value & ")"
                                        COLONEAMOUNT = COLONEAMOUNT + 1
                                    End If
                                End If

                                ' The blanks after the text fill the remaining cells through the
                                ' Item Consumed group, following the same filter-4 pattern as the
                                ' caption lines.
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                    array_cont(COLONEAMOUNT) = ""
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                                ArrColumnContents = New ListViewItem(array_cont)
                                ArrColumnContents.ForeColor = Color.Chocolate

                                MastList.Items.Add(ArrColumnContents)
                                rsitmpara.MoveNext()
                            Loop
                        End If
                        RSParameterconfig.MoveNext()
                    Loop


                End If
                ' MRP details for this line's item, material centre and voucher within the report
                ' range, with a green caption and one chocolate line per row.
                If ReportFilters.Item(8) = "Y" Then

                    Dim TMRPSrno As String
                    ' itemmrpwisedetails is matched on itemcode for the item and mastercode1 for
                    ' the material centre.
                    TMRPSrno = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsvoh.Fields("mastercode1").Value & " and mastercode1=" & rsvoh.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rsvoh.Fields("vchcode").Value & ""
                    TMRPSrno = TMRPSrno & " and dated >= " & FormatSqlDate(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & " "
                    Dim rsMrp As New ADODB.Recordset
                    rsMrp = QueryExecutor.RunSqlQueryReturn(TMRPSrno, 1)
                    If rsMrp.RecordCount > 0 Then
                        COLONEAMOUNT = 0

                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1

                        array_cont(COLONEAMOUNT) = ""

                        COLONEAMOUNT = COLONEAMOUNT + 1

                        If ReportFilters.Item(11) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        If ReportFilters.Item(10) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = "***** MRP wise details *****"
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        If ReportFilters.Item(4) = "Y" Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                        End If
                        ArrColumnContents = New ListViewItem(array_cont)
                        ArrColumnContents.ForeColor = Color.Green

                        MastList.Items.Add(ArrColumnContents)
                    End If
                    Do While rsMrp.EOF = False
                        COLONEAMOUNT = 0
                        ' As with batches, rows with vchtype 0 are stepped over without adding a
                        ' line.
                        If rsMrp.Fields("vchtype").Value <> 0 Then
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1

                            array_cont(COLONEAMOUNT) = ""

                            COLONEAMOUNT = COLONEAMOUNT + 1

                            If ReportFilters.Item(11) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            If ReportFilters.Item(10) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            ' Each MRP line reads MRP: followed by the mrp value, the quantity
                            ' and, when filter 4 is Y, v3. For a negative quantity both quantity
                            ' and v3 are sign-flipped.
                            If rsMrp.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("v3").Value, 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                Else
                                    array_cont(COLONEAMOUNT) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value, 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If

                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    array_cont(COLONEAMOUNT) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("v3").Value * (-1), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                Else
                                    array_cont(COLONEAMOUNT) = "MRP:" & rsMrp.Fields("mrp").Value & " " & Space(5) & " " & gFormatNumber(rsMrp.Fields("mainqty").Value * (-1), 2)
                                    COLONEAMOUNT = COLONEAMOUNT + 1
                                End If
                            End If

                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            array_cont(COLONEAMOUNT) = ""
                            COLONEAMOUNT = COLONEAMOUNT + 1
                            If ReportFilters.Item(4) = "Y" Then
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                                array_cont(COLONEAMOUNT) = ""
                                COLONEAMOUNT = COLONEAMOUNT + 1
                            End If
                            ArrColumnContents = New ListViewItem(array_cont)
                            ArrColumnContents.ForeColor = Color.Chocolate

                            MastList.Items.Add(ArrColumnContents)
                        End If
                        rsMrp.MoveNext()
                    Loop

                End If
            Else
                ' Cancelled rows add nothing to footer totals or the voucher ordinal, and they
                ' leave TrnRefVchcode unchanged.
                COLONEAMOUNT = 0

                ' Cancelled vouchers appear only when filter 9 is Y, as one chocolate line with
                ' date, number, optional job card, blank W.O. cells and the word Canceled in the
                ' Item Name position.
                If ReportFilters.Item(9) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = gDtfyyyymmdd Then
                        array_cont(COLONEAMOUNT) = gFormatDate(rsvoh.Fields("dated").Value)
                    Else
                        array_cont(COLONEAMOUNT) = Format(rsvoh.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = Trim(rsvoh.Fields("vchno").Value)
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(11) = "Y" Then
                        array_cont(COLONEAMOUNT) = Trim(rsvoh.Fields("jno").Value)
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    If ReportFilters.Item(10) = "Y" Then
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    ' Canceled takes the Item Name position, and every cell after it is blank,
                    ' following the same filter-4 pattern as the other lines.
                    array_cont(COLONEAMOUNT) = "Canceled"
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1

                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(4) = "Y" Then
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    array_cont(COLONEAMOUNT) = ""
                    COLONEAMOUNT = COLONEAMOUNT + 1
                    If ReportFilters.Item(4) = "Y" Then
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                        array_cont(COLONEAMOUNT) = ""
                        COLONEAMOUNT = COLONEAMOUNT + 1
                    End If
                    ' This line has no Tag, unlike normal voucher lines.
                    Dim ArrColumnContents As New ListViewItem(array_cont)
                    ArrColumnContents.ForeColor = Color.Chocolate

                    MastList.Items.Add(ArrColumnContents)
                End If

            End If
            ' Reached on every path through the loop body except the abort exit, so each
            ' main-query row is handled once.
            rsvoh.MoveNext()
        Loop

        ' Closing state matches the early-exit path: tmpentercnt is set alongside reportAbort and
        ' the progress bar is hidden, and DoEvents lets the form repaint before control returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
