' Fills a ListView with a voucher report for voucher type 11 over one series and a date range. It
' shows one row per voucher line plus one row per cancelled voucher, and can expand each line with
' serial, batch, parameter and MRP detail rows. The caller's filter list picks, by fixed position,
' the series, the dates, the master fields for party and item text, and which optional columns and
' detail sections appear. A count query runs first so that each main row's Tag can carry the
' voucher's position and the total voucher count; the main query is then read row by row, and each
' row is built in one shared string array whose slots follow the column order set at the start.
' Column totals are kept in the caller's footer array at the same index as the column they sum,
' and the ReportReload and RefreshReport pair lets a repeated call skip the rebuild.
Imports ADODB
Partial Public Class MixReport


    ''' <summary>
    ''' Every ByRef control and array is changed in place for the caller, including ReportReload and
    ''' the footer totals. ReportFilters is read by position: 0 is the series name, 1 and 2 are the
    ''' from and to dates, 3 and 4 are master1 fields for the party and item text, 5 is the material
    ''' centre column, 6 the price and amount columns, 7 the GST column, and 8 to 11 the serial,
    ''' batch, parameter and MRP detail sections. Each switch is on when it holds "Y".
    ''' </summary>
    Public Sub loadMatIssueListQC(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, _
                                   ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, _
                                   ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                    ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Compared with AppGlobals.Comp_CompanyDateType to choose how dates become text, both in
        ' the header and in each row's date cell.
        Const CmpCmpDateAD As String = CompanyDateTypeAD
        Dim wtoprg As Long

        ' Holds the vchcode of the previous row read, so the loop can tell when a new voucher
        ' starts.
        Dim tmpjk As Double
        Dim sSql As String
        Dim Qry As String
        Dim RsTmp, RsTmp1 As ADODB.Recordset
        ' Ten slots, 0 to 9, match the largest column set: six fixed columns plus the four
        ' optional ones. The array is reused for every row, so slots must be blanked before reuse.
        Dim itArr(9) As String
        Dim newRow As ListViewItem
        ' Index of the next cell to fill; each optional column advances it only when that column
        ' is shown, so each cell lands under its own column.
        Dim XFieldPos As Double
        ' partywisect counts the vouchers met so far and crctnt holds the total voucher count from
        ' the count query; both go into each main row's Tag.
        Dim crctnt, partywisect As Long

        ' When RefreshReport is ticked and an earlier build already set ReportReload to True, the
        ' rebuild is skipped and the list keeps its rows; only the flags are raised and the
        ' progress bar hidden, and these same steps also run again at the end of the method.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before the build, so the next call with RefreshReport ticked takes the skip
            ' branch above.
            ReportReload = True 'Set Report Refresh Status
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LableHading.Text = "List of Delivery Note Vouchers"

            ' The string is converted to Double. The first row's vchcode is compared with this
            ' starting value, so unless a vchcode equals it, the first row is treated as the start
            ' of a voucher.
            tmpjk = "99999999999.99"

            ' The order of the Columns.Add calls fixes the cell positions, and the loop fills
            ' itArr in the same order through XFieldPos, so adding, removing or moving a column
            ' here needs the same change in the loop and in the footer indexes. Example: with
            ' filters 5, 6 and 7 all "Y" the columns are Date 0, Vch No 1, Party 2, GST 3,
            ' Material Centre 4, Item 5, Qty 6, Unit 7, Price 8, Amount 9.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

            If ReportFilters.Item(7) = "Y" Then
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            End If
            If ReportFilters.Item(8) = "N" And ReportFilters.Item(9) = "N" And ReportFilters.Item(10) = "N" And ReportFilters.Item(11) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)

            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If

            ' Details view is what shows the columns and subitems added above.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            fillmasterlistview("MatIssueList", MastList)

            ' Both counters restart on each rebuild, so Tag numbering starts again from voucher 1.
            partywisect = 0
            crctnt = 0
            ' Counts vouchers, not lines. The tran2 half groups line rows by vchcode so each
            ' voucher counts once, and the tran1 half adds one per voucher whose cancelled value
            ' is not 0; both halves are limited to type 11, the chosen series and the date range.
            ' Example: 3 vouchers in tran2 with 2 lines each and 1 cancelled voucher in tran1 give
            ' entryno 4.
            Qry = " select count(vchcode) as entryno" _
                  & " from(select vchcode" _
                  & " from tran2 where trantype=1 " _
                  & " and vchtype=" & 11 & " "
            ' "--All Series--" adds no series condition; any other text is turned into a series
            ' code for type 11 and used as a filter. The same choice is repeated in every query
            ' below, and all of them must stay in step.
            If ReportFilters.Item(0) = "--All Series--" Then
                Qry = Qry & ""
            Else
                Qry = Qry & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 11) & "  "
            End If
            ' Both date bounds are inclusive; the filter values are parsed with CDate, converted
            ' by Date2ISO and spliced into the SQL text.
            Qry = Qry & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
            Qry = Qry & "  group by vchcode "
            Qry = Qry & " union all "
            Qry = Qry & " select vchcode" _
                & " from tran1 where vchtype=" & 11 & " and cancelled<>0" '0-not cancelled
            If ReportFilters.Item(0) = "--All Series--" Then
                Qry = Qry & ""
            Else
                Qry = Qry & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 11) & "  "
            End If
            Qry = Qry & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
            Qry = Qry & "  group by vchcode ) as v  "


            RsTmp = New ADODB.Recordset
            RsTmp = QueryExecutor.RunSqlQueryReturn(Qry, 1)

            ' If the count query returns no row, crctnt stays 0 and the Tags carry 0 as the total.
            If RsTmp.RecordCount > 0 Then
                crctnt = RsTmp.Fields.Item("entryno").Value
            End If

            ' The first half gives one row per voucher line from tran2 with trantype 1. Subqueries
            ' on master1 supply the party name and GST text from the account code in v80, the item
            ' name and unit code from mastercode1, and the material centre name from mastercode2,
            ' while qty, price and amount come from v1, v43 and v11.
            sSql = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            ' ReportFilters(3) and (4) are inserted as the selected column of master1, so they
            ' choose which master field supplies the party and item text.
            sSql = sSql & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.v80)) as partyName,"
            sSql = sSql & " (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            sSql = sSql & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            sSql = sSql & "   (select t10 from master1 where code = tran2.v80) as gstno,"
            sSql = sSql & " v1  as qty , v43 as price,v11  as amount"
            sSql = sSql & " from tran2 "
            sSql = sSql & " where trantype=1  and vchtype = " & 11 & ""
            If ReportFilters.Item(0) = "--All Series--" Then
                sSql = sSql & ""
            Else
                sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 11) & "  "
            End If
            sSql = sSql & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
            sSql = sSql & " union all "
            ' The second half gives one row per cancelled voucher from tran1, with srno 0 and
            ' item, unit, qty, price and amount set to 0, so the voucher shows with its party and
            ' a zero quantity; its party and material centre come from tran1's v1 and v2.
            sSql = sSql & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
            sSql = sSql & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
            sSql = sSql & " '0' as itemName ,0 as unit,"
            sSql = sSql & " (select name from master1 where code=tran1.v2) as MC,"
            sSql = sSql & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            sSql = sSql & " 0 as qty , 0 as price,0  as amount"
            sSql = sSql & " from tran1 "
            sSql = sSql & " where vchtype=" & 11 & " and cancelled<>0 " '0-not cancelled
            If ReportFilters.Item(0) = "--All Series--" Then
                sSql = sSql & ""
            Else
                sSql = sSql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 11) & "  "
            End If
            sSql = sSql & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
            ' Sorting on dated, vchno, vchcode, srno keeps all rows of one voucher next to each
            ' other, which the vchcode change test in the loop depends on; srno orders the lines
            ' inside a voucher.
            sSql = sSql & "  ) as v order by dated,vchno,vchcode,srno "

            RsTmp1 = New ADODB.Recordset
            RsTmp1 = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            Dim pvno As String
            pvno = ""
            ' Headers 4 and 5 are assigned after SetReportHeadFooterText, which receives these
            ' labels, so the series and date texts written here are the last ones set.
            SetReportHeadFooterText(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
            ' In the CmpCmpDateAD case the filter dates go through ISO2Date; otherwise they are
            ' parsed with CDate and shown as day-month-year.
            If AppGlobals.Comp_CompanyDateType = CmpCmpDateAD Then
                Lbl_Header5.Text = "Date From : " & ISO2Date(ReportFilters.Item(1)) & " To : " & ISO2Date(ReportFilters.Item(2))
            Else

                Lbl_Header5.Text = "Date From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")

            End If

            ' Starts at 1 so the progress formula below reaches 100 on the last row.
            wtoprg = 1

            ' One pass per main query row. The detail rows for the serial, batch, parameter and
            ' MRP options are added straight after the main row they belong to, before MoveNext.
            While (RsTmp1.EOF() = False)

                ' The abort flag is checked before each row, so a flag set elsewhere stops the
                ' build between rows and keeps the rows added so far. Because this method leaves
                ' reportAbort True at its end, a later build exits here on its first row unless
                ' the flag is set back to False before the call.
                If AppGlobals.reportAbort = True Then Exit While
                ' Percent of main rows handled. Row 25 of 50 gives 50,
                ' and the last row gives exactly 100 because wtoprg starts at 1. The loop body
                ' runs only when rows exist, so RecordCount is not 0 here.
                PrgressBar.Value = (wtoprg / RsTmp1.RecordCount) * 100
                wtoprg = wtoprg + 1
                ' Blanking every slot clears text left from the previous row, since only the shown
                ' columns are written below; a null material centre, for example, keeps the empty
                ' cell set here.
                itArr(0) = ""
                itArr(1) = ""
                itArr(2) = ""
                itArr(3) = ""
                itArr(4) = ""
                itArr(5) = ""
                itArr(6) = ""
                itArr(7) = ""
                itArr(8) = ""
                itArr(9) = ""
                XFieldPos = 0
                ' A vchcode that differs from the last row's starts a new voucher: the voucher
                ' counter goes up and the date, number, party and optional GST and material centre
                ' cells are filled. Later lines of the same voucher take the Else path and show
                ' those cells blank.
                If tmpjk <> RsTmp1.Fields.Item("vchcode").Value Then
                    partywisect = partywisect + 1
                    If AppGlobals.Comp_CompanyDateType = CmpCmpDateAD Then
                        itArr(0) = ISO2Date(RsTmp1.Fields.Item("dated").Value)

                    Else
                        itArr(0) = Format(RsTmp1.Fields.Item("dated").Value, "dd-MM-yyyy")
                    End If
                    itArr(1) = Trim(RsTmp1.Fields.Item("vchno").Value)
                    XFieldPos = 2
                    ' A null party name gives an empty cell. XFieldPos advances either way, so GST
                    ' stays at index 3.
                    If IsDBNull(RsTmp1.Fields.Item("partyName").Value) = False Then
                        itArr(XFieldPos) = RsTmp1.Fields.Item("partyName").Value
                        XFieldPos = XFieldPos + 1
                    Else
                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1
                    End If

                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(RsTmp1.Fields.Item("gstno").Value) = True Then
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                        Else
                            itArr(XFieldPos) = RsTmp1.Fields.Item("gstno").Value
                            XFieldPos = XFieldPos + 1
                        End If
                    End If

                    ' Only a non-null material centre is copied, but XFieldPos still advances so
                    ' the item text stays in its own column.
                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(RsTmp1.Fields.Item("MC").Value) = False Then itArr(XFieldPos) = RsTmp1.Fields.Item("MC").Value
                        XFieldPos = XFieldPos + 1
                    End If

                Else
                    ' Continuation line: cells 0 to 2 are blank, and the GST and material centre
                    ' cells get a single space, which leaves XFieldPos at the same item position a
                    ' first line reaches.
                    itArr(0) = ""
                    itArr(1) = ""
                    itArr(2) = ""
                    XFieldPos = 3
                    If ReportFilters(7) = "Y" Then
                        itArr(XFieldPos) = " "
                        XFieldPos = XFieldPos + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        itArr(XFieldPos) = " "
                        XFieldPos = XFieldPos + 1
                    End If
                End If
                ' Stored after the test, so the next row is compared against this row's voucher.
                tmpjk = RsTmp1.Fields.Item("vchcode").Value
                ' The item text goes in the column after the optional ones; for cancelled-voucher
                ' rows the query gives '0' here.
                itArr(XFieldPos) = RsTmp1.Fields.Item("itemName").Value
                XFieldPos = XFieldPos + 1
                '  Qty
                If RsTmp1.Fields.Item("qty").Value > 0 Then
                    itArr(XFieldPos) = FormatNumDec(RsTmp1.Fields.Item("qty").Value, InventorySettings.QtyDecimal)
                    ' A blank footer slot is seeded with 0 so CDbl does not fail on empty text.
                    ' The total is rounded to 2 places after each addition: blank, then 2.5 gives
                    ' 2.5, then 1.25 gives 3.75. The footer index equals the column index, so each
                    ' total sits under its column.
                    If Len(Trim(Throw_Total_Footer(XFieldPos))) = 0 Then Throw_Total_Footer(XFieldPos) = 0
                    Throw_Total_Footer(XFieldPos) = RoundNumDec(CDbl(Throw_Total_Footer(XFieldPos)) + RsTmp1.Fields.Item("qty").Value, 2)
                    XFieldPos = XFieldPos + 1
                Else
                    itArr(XFieldPos) = FormatNumDec((RsTmp1.Fields.Item("qty").Value * -1), InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(XFieldPos))) = 0 Then Throw_Total_Footer(XFieldPos) = 0
                    Throw_Total_Footer(XFieldPos) = RoundNumDec(CDbl(Throw_Total_Footer(XFieldPos)) + (RsTmp1.Fields.Item("qty").Value * -1), 2)
                    XFieldPos = XFieldPos + 1
                End If
                ' Unit
                itArr(XFieldPos) = MasterData.MasterCode2Name(RsTmp1.Fields.Item("unit").Value)
                XFieldPos = XFieldPos + 1

                ' Price is rounded to InventorySettings.ItemPriceDecimal and amount to
                ' DefaultInfoSettings.CurrencyDecimalPlace for display, while both footer totals
                ' use 2 places; unlike qty, these values keep their sign.
                If ReportFilters(6) = "Y" Then
                    ' rate
                    itArr(XFieldPos) = RoundNumDec(RsTmp1.Fields.Item("price").Value, InventorySettings.ItemPriceDecimal)
                    If Len(Trim(Throw_Total_Footer(XFieldPos))) = 0 Then Throw_Total_Footer(XFieldPos) = 0
                    Throw_Total_Footer(XFieldPos) = RoundNumDec(CDbl(Throw_Total_Footer(XFieldPos)) + RsTmp1.Fields.Item("price").Value, 2)
                    XFieldPos = XFieldPos + 1

                    ' amt
                    itArr(XFieldPos) = RoundNumDec(RsTmp1.Fields.Item("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(XFieldPos))) = 0 Then Throw_Total_Footer(XFieldPos) = 0
                    Throw_Total_Footer(XFieldPos) = RoundNumDec(CDbl(Throw_Total_Footer(XFieldPos)) + RsTmp1.Fields.Item("amount").Value, 2)
                End If


                ' The row is built from the whole itArr array; any cells beyond the shown columns
                ' are not displayed.
                newRow = New ListViewItem(itArr)
                ' Only main rows get a Tag. It holds the vchcode, the series code, voucher type
                ' 11, the voucher's running number and the total voucher count, each followed by
                ' ";". Example: the third of 40 vouchers, with vchcode 812 and series 2, gives
                ' "812;2;11;3;40;". The detail rows added below carry no Tag.
                newRow.Tag = RsTmp1.Fields.Item("Vchcode").Value & ";" & RsTmp1.Fields.Item("SeriesCode").Value & ";" & 11 & ";" & partywisect & ";" & crctnt & ";"
                MastList.Items.Add(newRow)
                ' Serial detail reads itemserialnumer rows for this line's item and voucher within
                ' the date range. The item code is taken from mastercode1, so cancelled-voucher
                ' rows query item 0.
                If ReportFilters(8) = "Y" Then
                    Qry = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & RsTmp1.Fields.Item("mastercode1").Value & " and vchtype=" & 11 & " and vchcode=" & RsTmp1.Fields.Item("vchcode").Value & ""
                    Qry = Qry & "  and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
                    RsTmp = New ADODB.Recordset
                    RsTmp = QueryExecutor.RunSqlQueryReturn(Qry, 1)

                    ' A green heading row is added only when records exist. It blanks the voucher
                    ' cells, puts the heading in the item column and clears qty, unit and, when
                    ' shown, price and amount, so no text from the main row carries over.
                    If RsTmp.RecordCount > 0 Then

                        itArr(0) = ""
                        itArr(1) = ""
                        itArr(2) = ""
                        XFieldPos = 3
                        If ReportFilters(7) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        itArr(XFieldPos) = "***** serial no. wise details *****"
                        XFieldPos = XFieldPos + 1
                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1

                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1
                        If ReportFilters(6) = "Y" Then
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                        End If
                        newRow = New ListViewItem(itArr)
                        newRow.ForeColor = Color.Green
                        MastList.Items.Add(newRow)
                    End If

                    ' Each record whose vchtype is not 0 gives one chocolate row. Its item column
                    ' holds the serial number, the quantity and, when prices are shown, v3,
                    ' separated by spaces and Space(5) gaps.
                    While (RsTmp.EOF() = False)
                        If RsTmp.Fields.Item("vchtype").Value <> 0 Then
                            itArr(0) = ""
                            itArr(1) = ""
                            itArr(2) = ""
                            XFieldPos = 3
                            If ReportFilters(7) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            ' A negative mainqty is shown as positive and v3 is negated along with
                            ' it; mainqty -2 and v3 -300 show as 2 and 300, each rounded to 2
                            ' places.
                            If RsTmp.Fields.Item("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = RsTmp.Fields.Item("serialno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = RsTmp.Fields.Item("serialno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = RsTmp.Fields.Item("serialno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = RsTmp.Fields.Item("serialno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                End If

                            End If
                            ' The qty and unit cells, and price and amount when shown, are cleared
                            ' so values from the earlier row in these same slots do not show.
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            If ReportFilters(6) = "Y" Then
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                itArr(XFieldPos) = ""
                            End If

                            newRow = New ListViewItem(itArr)
                            newRow.ForeColor = Color.Chocolate
                            MastList.Items.Add(newRow)
                        End If
                        RsTmp.MoveNext()
                    End While
                End If

                ' Batch detail follows the same layout as the serial section, reading batchdetails
                ' rows whose mastercode2 equals the item code.
                If ReportFilters(9) = "Y" Then
                    Qry = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & RsTmp1.Fields.Item("mastercode1").Value & " and vchtype=" & 11 & " and vchcode=" & RsTmp1.Fields.Item("vchcode").Value & " "
                    Qry = Qry & "  and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
                    RsTmp = New ADODB.Recordset
                    RsTmp = QueryExecutor.RunSqlQueryReturn(Qry, 1)

                    If RsTmp.RecordCount > 0 Then

                        itArr(0) = ""
                        itArr(1) = ""
                        itArr(2) = ""
                        XFieldPos = 3
                        If ReportFilters(7) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        itArr(XFieldPos) = "***** Batch no. wise details *****"
                        XFieldPos = XFieldPos + 1
                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1

                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1
                        If ReportFilters(6) = "Y" Then
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                        End If
                        newRow = New ListViewItem(itArr)
                        newRow.ForeColor = Color.Green
                        MastList.Items.Add(newRow)
                    End If

                    While (RsTmp.EOF() = False)
                        If RsTmp.Fields.Item("vchtype").Value <> 0 Then
                            itArr(0) = ""
                            itArr(1) = ""
                            itArr(2) = ""
                            XFieldPos = 3
                            If ReportFilters(7) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            ' Same sign rule as the serial section: a negative mainqty and its v3
                            ' are both shown as positive.
                            If RsTmp.Fields.Item("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = RsTmp.Fields.Item("batchno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = RsTmp.Fields.Item("batchno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = RsTmp.Fields.Item("batchno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = RsTmp.Fields.Item("batchno").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                End If

                            End If
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            If ReportFilters(6) = "Y" Then
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                itArr(XFieldPos) = ""
                            End If

                            newRow = New ListViewItem(itArr)
                            newRow.ForeColor = Color.Chocolate
                            MastList.Items.Add(newRow)
                        End If
                        RsTmp.MoveNext()
                    End While
                End If
                ' Parameter detail uses parameterconfig rows, which supply the labels p1 to p5 and
                ' the count numberofparameter, to label the item's itemparameterdetails rows for
                ' this voucher.
                If ReportFilters(10) = "Y" Then 'param wise details in del Note
                    Dim Qry2 As String
                    Dim parano1 As ADODB.Recordset
                    Dim jkmv As ADODB.Recordset
                    Dim jl As Object
                    Dim ckpin As MasterConfig.udtMasterItemGrp
                    ' The item code goes to MasterData.MasterCode2ParGrpCode, and that result is
                    ' passed to MasterSettings.LoadItemGrpMaster, whose ParameterConfigType picks
                    ' the config query.
                    ckpin = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(RsTmp1.Fields.Item("mastercode1").Value))
                    ' When ParameterConfigType is 0 the query asks for itemgrpcode -1; otherwise
                    ' it uses the parentgrp of the item's master1 record.
                    If ckpin.ParameterConfigType = 0 Then
                        Qry = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        Qry = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RsTmp1.Fields.Item("mastercode1").Value & ")"
                    End If
                    parano1 = New Recordset
                    parano1 = QueryExecutor.RunSqlQueryReturn(Qry, 1)
                    ' The detail query below runs once for each config row returned, so the
                    ' heading and the detail rows repeat for every config row.
                    Do While parano1.EOF = False
                        itArr(0) = ""
                        itArr(1) = ""
                        itArr(2) = ""
                        itArr(3) = ""
                        itArr(4) = ""
                        itArr(5) = ""
                        itArr(6) = ""
                        itArr(7) = ""
                        itArr(8) = ""

                        ' Chooses how many labelled parts each detail row's text has, from 1 to 5;
                        ' for any other value no branch below runs, so the row carries no
                        ' parameter text.
                        jl = parano1.Fields.Item("numberofparameter").Value
                        ' munit is the name of the master1 record whose code is the item's v1
                        ' value. para1 to para5 are codes, and each one is passed through
                        ' MasterData.MasterParameterCode2Name before it is shown.
                        Qry2 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RsTmp1.Fields.Item("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RsTmp1.Fields.Item("mastercode1").Value & ""
                        Qry2 = Qry2 & " and vchcode=" & RsTmp1.Fields.Item("Vchcode").Value & " and vchtype=" & 11 & " "
                        Qry2 = Qry2 & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
                        jkmv = New ADODB.Recordset
                        jkmv = QueryExecutor.RunSqlQueryReturn(Qry2, 1)

                        ' The heading is added only when detail records exist. Unlike the serial,
                        ' batch and MRP sections, every record here becomes a row, with no vchtype
                        ' check.
                        If jkmv.RecordCount > 0 Then


                            itArr(0) = ""
                            itArr(1) = ""
                            itArr(2) = ""
                            XFieldPos = 3
                            If ReportFilters(7) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            itArr(XFieldPos) = "***** Parameters wise details *****"
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1

                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            If ReportFilters(6) = "Y" Then
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                itArr(XFieldPos) = ""
                            End If

                            newRow = New ListViewItem(itArr)
                            newRow.ForeColor = Color.Green
                            MastList.Items.Add(newRow)

                            Do While jkmv.EOF = False
                                itArr(0) = ""
                                itArr(1) = ""
                                itArr(2) = ""
                                XFieldPos = 3
                                If ReportFilters(7) = "Y" Then
                                    itArr(XFieldPos) = " "
                                    XFieldPos = XFieldPos + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    itArr(XFieldPos) = " "
                                    XFieldPos = XFieldPos + 1
                                End If
                                ' The text is built as "P1(label) : name" for each parameter in
                                ' use, then "Qty :" with mainqty rounded to 2 and the unit name in
                                ' brackets; with jl 2 this reads like "P1(Colour) : Red , P2(Size)
                                ' : L , Qty : 4(Pcs)". A negative mainqty is shown as positive in
                                ' the Else branch.
                                If jkmv.Fields.Item("mainqty").Value >= 0 Then
                                    If jl = 1 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 2 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 3 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 4 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , P4(" & parano1.Fields.Item("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para4").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 5 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , P4(" & parano1.Fields.Item("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para4").Value) & " , P5(" & parano1.Fields.Item("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para5").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    End If
                                Else
                                    If jl = 1 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value * -1, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 2 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value * -1, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 3 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value * -1, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 4 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , P4(" & parano1.Fields.Item("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para4").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value * -1, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    ElseIf jl = 5 Then
                                        itArr(XFieldPos) = "P1(" & parano1.Fields.Item("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para1").Value) & " , P2(" & parano1.Fields.Item("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para2").Value) & " , P3(" & parano1.Fields.Item("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para3").Value) & " , P4(" & parano1.Fields.Item("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para4").Value) & " , P5(" & parano1.Fields.Item("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(jkmv.Fields.Item("para5").Value) & " , Qty : " & RoundNumDec(jkmv.Fields.Item("mainqty").Value * -1, 2) & "(" & jkmv.Fields.Item("munit").Value & ")"
                                        XFieldPos = XFieldPos + 1
                                    End If

                                End If
                                ' Clears the qty and unit cells, and price and amount when shown,
                                ' so leftovers from earlier rows in these slots do not show.
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = ""
                                    XFieldPos = XFieldPos + 1
                                    itArr(XFieldPos) = ""
                                End If

                                newRow = New ListViewItem(itArr)
                                newRow.ForeColor = Color.Chocolate
                                MastList.Items.Add(newRow)
                                jkmv.MoveNext()
                            Loop
                        End If
                        ' Moves to the next config row, which reruns the detail query and adds
                        ' another heading if records exist.
                        parano1.MoveNext()
                    Loop


                End If
                ' MRP detail reads itemmrpwisedetails rows for this item and voucher within the
                ' date range, with the same heading and row layout as the serial section.
                If ReportFilters(11) = "Y" Then
                    Qry = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & RsTmp1.Fields.Item("mastercode1").Value & " and vchtype=" & 11 & " and vchcode=" & RsTmp1.Fields.Item("vchcode").Value & " "
                    Qry = Qry & " and dated>= " & Date2ISO(CDate(ReportFilters.Item(1)), 0, False) & " and dated<=" & Date2ISO(CDate(ReportFilters.Item(2)), 0, False)
                    RsTmp = New ADODB.Recordset
                    RsTmp = QueryExecutor.RunSqlQueryReturn(Qry, 1)

                    If RsTmp.RecordCount > 0 Then

                        itArr(0) = ""
                        itArr(1) = ""
                        itArr(2) = ""
                        XFieldPos = 3
                        If ReportFilters(7) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            itArr(XFieldPos) = " "
                            XFieldPos = XFieldPos + 1
                        End If
                        itArr(XFieldPos) = "***** MRP wise details *****"
                        XFieldPos = XFieldPos + 1
                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1

                        itArr(XFieldPos) = ""
                        XFieldPos = XFieldPos + 1
                        If ReportFilters(6) = "Y" Then
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                        End If
                        newRow = New ListViewItem(itArr)
                        newRow.ForeColor = Color.Green
                        MastList.Items.Add(newRow)
                    End If

                    While (RsTmp.EOF() = False)
                        If RsTmp.Fields.Item("vchtype").Value <> 0 Then
                            itArr(0) = ""
                            itArr(1) = ""
                            itArr(2) = ""
                            XFieldPos = 3
                            If ReportFilters(7) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                itArr(XFieldPos) = " "
                                XFieldPos = XFieldPos + 1
                            End If
                            ' Each row shows "MRP:" with the mrp value, then the quantity and,
                            ' when prices are shown, v3; negative values are shown as positive, as
                            ' in the serial section.
                            If RsTmp.Fields.Item("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = "MRP:" & RsTmp.Fields.Item("mrp").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = "MRP:" & RsTmp.Fields.Item("mrp").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value, 2)
                                    XFieldPos = XFieldPos + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    itArr(XFieldPos) = "MRP:" & RsTmp.Fields.Item("mrp").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("v3").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                Else
                                    itArr(XFieldPos) = "MRP:" & RsTmp.Fields.Item("mrp").Value & " " & Space(5) & " " & RoundNumDec(RsTmp.Fields.Item("mainqty").Value * -1, 2)
                                    XFieldPos = XFieldPos + 1
                                End If

                            End If
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            itArr(XFieldPos) = ""
                            XFieldPos = XFieldPos + 1
                            If ReportFilters(6) = "Y" Then
                                itArr(XFieldPos) = ""
                                XFieldPos = XFieldPos + 1
                                itArr(XFieldPos) = ""
                            End If

                            newRow = New ListViewItem(itArr)
                            newRow.ForeColor = Color.Chocolate
                            MastList.Items.Add(newRow)
                        End If
                        RsTmp.MoveNext()
                    End While
                End If


                ' Advances the main recordset only after every detail row for this line has been
                ' added, so the detail rows stay directly under their line.
                RsTmp1.MoveNext()

            End While

        End If

        ' Runs after both paths: tmpentercnt and reportAbort are left True and the progress bar is
        ' hidden. DoEvents processes pending window messages before the method returns.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
