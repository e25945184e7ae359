' Builds a ListView report of material receipt voucher lines in a date range, and adds one
' placeholder row for each cancelled voucher. Under each line it can add serial, batch, parameter
' and MRP detail rows. The column layout is chosen first from flags in ReportFilters. Every row is
' then built in one reused string array whose index i must follow that same column order, so each
' flag that adds a column also decides how far i moves. Quantity and amount are added into
' Throw_Total_Footer at their column index as rows are added. AppGlobals.reportAbort is checked
' once per voucher line, and ReportReload with the RefreshReport box decides whether a call builds
' the report or only stops one.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by position. Items 0 and 1 are the from and to dates. Items 2 and 3
    ''' are column names put into the SQL to pick the party and item name. "Y" at 4, 5, 6 and 11
    ''' adds the material centre, price and amount, tax number, and work order plus process group
    ''' columns. "Y" at 7 to 10 adds serial, batch, parameter and MRP detail rows. ReportReload and
    ''' Throw_Total_Footer are ByRef, so changes to them reach the caller.
    ''' </summary>
    Sub loadMatRetListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim SysCompanyObj As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim SysItemObj As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim SysCurrentCurrencies As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between Format_GreToGre and a
        ' plain dd-MM-yyyy format, both for the header range and for each row's date.
        Const DateTypeGregorian As String = CompanyDateTypeAD
        ' Counts voucher lines from 1 upward and drives the progress bar.
        Dim tmpcount As Long
        ' When the refresh box is checked and a report is already loaded, this call does not
        ' reload. It sets the abort flag that the row loop below checks, hides the progress bar
        ' and lets the UI handle pending messages. ReportReload becomes True on every build, so
        ' this branch is taken on any later call while the box stays checked.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            Dim Sgrp As String = -1
            If SysCompanyObj.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim rtsinlist As ADODB.Recordset
                Dim sqlstrgGrp As String
                rtsinlist = New ADODB.Recordset
                rtsinlist.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                sqlstrgGrp = "select top 1 p1 from master1  where mastertype=51 and code =" & SysCompanyObj.GeneralDetails.TagSeriesGroup & " "
                rtsinlist = QueryExecutor.RunSqlQueryReturn(sqlstrgGrp, 1)
                If rtsinlist.RecordCount > 0 Then Sgrp = rtsinlist.Fields("p1").Value
            End If
            ' Set before loading so the caller sees through the ByRef argument that a report has
            ' been built.
            ReportReload = True
            Dim rowItemsAdd() As String
            LableHading.Text = "List of Material Receipt Vouchers Open"
            ' Columns and items are both cleared because the column set changes with the filters,
            ' and old rows would not line up with new headers.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            ' Set to a value larger than expected voucher codes, so the first row always compares
            ' unequal and starts a voucher. After each row it holds the vchcode just shown.
            Dim lasttrancode As Double = "99999999999.99"
            ' Rows below are filled in this column order. For example, with flags 11, 6 and 4 off
            ' and 5 on, the indexes are Date 0, Vch No 1, Party Name 2, Item Name 3, Qty 4, Unit
            ' 5, Price 6, Amount 7.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            ' Flag 11 adds two columns ahead of Party Name, which is why every detail row below
            ' starts at index 5 instead of 3 when it is on.
            If ReportFilters.Item(11) = "Y" Then
                MastList.Columns.Add("W.O. No", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            If ReportFilters.Item(6) = "Y" Then
                ' Both headings label the same value, the t10 field of the party's master record.
                ' Only the heading text and width depend on the company country.
                If AppGlobals.Comp_Country <> "India" Then
                    MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                Else : MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            End If
            If ReportFilters.Item(4) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            If ReportFilters.Item(7) = "N" And ReportFilters.Item(8) = "N" And ReportFilters.Item(9) = "N" And ReportFilters.Item(10) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Price and Amount share flag 5, so they always appear or vanish together, and the row
            ' and footer code adds or skips both cells as a pair.
            If ReportFilters.Item(5) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            Sort_ListView("MatRetListOpen", MastList)
            Dim i As Double
            ' Gives 201 cells, but only indexes 0 to 19 are reset per row. The widest layout has
            ' 12 columns, so every index written below stays within 0 to 11, inside the reset
            ' range.
            ReDim rowItemsAdd(200)
            ' Running number of vouchers shown. It goes up only when vchcode changes, and each
            ' row's Tag carries the value for its voucher.
            Dim VoucherCount As Long = 0
            Dim sqlstrg As String
            Dim entryno As Long = 0
            ' Counts the vouchers in range. It takes vchcode values grouped from the line table
            ' and cancelled vouchers from the header table, joins them with UNION ALL and counts
            ' them in the outer select. The total is stored in every main row's Tag beside
            ' VoucherCount.
            sqlstrg = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 "
            sqlstrg = sqlstrg & " and vchtype=" & 4 & " "
            sqlstrg = sqlstrg & " and seriescode = 1374  "
            ' Both date bounds are inclusive. The same range expression appears in all four date
            ' clauses of the two queries, so a change to the range must be made in each.
            sqlstrg = sqlstrg & " and dated >= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(1)), 0, False) & " "
            sqlstrg = sqlstrg & "  group by vchcode "
            sqlstrg = sqlstrg & " union all "
            sqlstrg = sqlstrg & " select vchcode from tran1 where vchtype=" & 4 & " and cancelled<>0"
            sqlstrg = sqlstrg & " and seriescode = 1374  "
            sqlstrg = sqlstrg & " and dated >= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(1)), 0, False) & " "
            sqlstrg = sqlstrg & "  group by vchcode) as v  "
            Dim rscount As New ADODB.Recordset
            rscount = QueryExecutor.RunSqlQueryReturn(sqlstrg, 1)
            ' entryno stays 0 if the count query returns no row.
            If rscount.RecordCount > 0 Then entryno = rscount.Fields("entryno").Value
            ' The first select returns one row per voucher line, with party, item name, unit code,
            ' material centre and tax number looked up in master1 by subqueries. The cancel column
            ' is read from the matching header row.
            Dim qrytext As String = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            ' The filter value is placed in the SQL as the column read from master1, so items 2
            ' and 3 must name columns of that table.
            qrytext = qrytext & " (select " & ReportFilters.Item(2) & " from master1 where code in (tran2.v80)) as partyName,"
            qrytext = qrytext & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            qrytext = qrytext & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            qrytext = qrytext & "   (select t10 from master1 where code = tran2.v80) as gstno,"
            qrytext = qrytext & " v1  as qty , v43 as price,v151  as amount"
            qrytext = qrytext & " from tran2 "
            qrytext = qrytext & " where trantype=1 "
            qrytext = qrytext & " and vchtype=" & 4 & ""
            qrytext = qrytext & " and seriescode = 1374  "
            qrytext = qrytext & " and dated >= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(1)), 0, False) & " "
            qrytext = qrytext & " union all "
            qrytext = qrytext & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
            qrytext = qrytext & " (select " & ReportFilters.Item(2) & " from master1 where code=tran1.v1) as partyName,"
            ' itemName is the literal '0' here, and unit, qty, price and amount are all 0, so a
            ' cancelled voucher shows once with zero figures.
            qrytext = qrytext & " '0' as itemName ,0 as unit,"
            qrytext = qrytext & " (select name from master1 where code=tran1.v2) as MC,"
            qrytext = qrytext & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            qrytext = qrytext & " 0 as qty , 0 as price,0  as amount"
            qrytext = qrytext & " from tran1 "
            qrytext = qrytext & " where vchtype=" & 4 & " and cancelled<>0 "
            qrytext = qrytext & " and seriescode = 1374  "
            qrytext = qrytext & " and dated >= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(0)), 0, False) & "  and dated <= " & StringConvertDateConcatenated(CDate(ReportFilters.Item(1)), 0, False) & " "
            ' Sorting by dated, vchno, vchcode, srno keeps all lines of a voucher together and in
            ' line order, which the lasttrancode comparison depends on. If a voucher's lines were
            ' split, its date and number would print again and VoucherCount would count it twice.
            qrytext = qrytext & "  ) as v order by dated,vchno,vchcode,srno "
            Dim rsEntry As New ADODB.Recordset
            rsEntry = QueryExecutor.RunSqlQueryReturn(qrytext, 1)
            Dim rsPname As ADODB.Recordset
            Dim vchno As String
            Dim procgrp As String
            ReportField_Position(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The header shows the filter range, not the dates actually found. The non-Gregorian
            ' branch parses both filter strings with CDate and prints them as dd-MM-yyyy.
            If AppGlobals.Comp_CompanyDateType = DateTypeGregorian Then Lbl_Header5.Text = "From : " & Format_GreToGre(ReportFilters.Item(0)) & " To : " & Format_GreToGre(ReportFilters.Item(1)) Else Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy")
            ' Starts at 1 so the bar reaches 100 on the last row. With 200 rows, the first shows
            ' CInt(0.5) = 0 and the last shows 200/200*100 = 100.
            tmpcount = 1
            rsPname = New ADODB.Recordset
            ' Each pass handles one voucher line: its main row, then any enabled detail blocks in
            ' the order serial, batch, parameter, MRP.
            While rsEntry.EOF = False
                ' Checked once per line, before any row for it is added. Returning here keeps the
                ' rows already added and skips the closing steps after the loop.
                If AppGlobals.reportAbort = True Then Exit Sub
                ' The loop body runs only while rsEntry has a current row.
                PrgressBar.Value = CInt((tmpcount / rsEntry.RecordCount) * 100)
                tmpcount = tmpcount + 1
                ' Work order numbers and process groups are rebuilt for every line, although only
                ' the first line of a voucher prints them.
                vchno = ""
                procgrp = ""
                If ReportFilters.Item(11) = "Y" Then
                    ' Finds method 1 vchitemref rows whose refcode is among this voucher's method
                    ' 2 references. It returns each distinct vchno with the parentgrp of the
                    ' master of type 206 named by that row's v4.
                    rsPname = QueryExecutor.RunSqlQueryReturn("select distinct vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchtype=" & 4 & " and vchcode=" & rsEntry.Fields("vchcode").Value & ")", 1)
                    If rsPname.RecordCount > 0 Then
                        While rsPname.EOF = False
                            ' Each value gets a leading space and a trailing ' ; ', so references
                            ' WO1 and WO2 give ' WO1 ;  WO2 ; '. A null process group adds
                            ' nothing, so the two lists can differ in length.
                            vchno = vchno & " " & Trim(rsPname.Fields("vchno").Value) & " ; "
                            If Not IsDBNull(rsPname.Fields("processgrp").Value) Then procgrp = procgrp & " " & MasterData.MasterCode2Name(rsPname.Fields("processgrp").Value) & " ; "
                            rsPname.MoveNext()
                        End While
                    End If
                End If
                ' The first 20 cells are reset for every line. Later steps rely on this: a null
                ' material centre leaves its cell as this empty string while i still moves on.
                rowItemsAdd(0) = ""
                rowItemsAdd(1) = ""
                rowItemsAdd(2) = ""
                rowItemsAdd(3) = ""
                rowItemsAdd(4) = ""
                rowItemsAdd(5) = ""
                rowItemsAdd(6) = ""
                rowItemsAdd(7) = ""
                rowItemsAdd(8) = ""
                rowItemsAdd(9) = ""
                rowItemsAdd(10) = ""
                rowItemsAdd(11) = ""
                rowItemsAdd(12) = ""
                rowItemsAdd(13) = ""
                rowItemsAdd(14) = ""
                rowItemsAdd(15) = ""
                rowItemsAdd(16) = ""
                rowItemsAdd(17) = ""
                rowItemsAdd(18) = ""
                rowItemsAdd(19) = ""
                ' i points to the next cell to fill and must follow the column order set above.
                ' Each optional cell advances it only under the same flag that added that column.
                i = 0
                ' A new vchcode starts a voucher. Date, number, work order, process group, party,
                ' tax number and material centre are filled only on its first line, and later
                ' lines of the same voucher leave those cells blank.
                If lasttrancode <> rsEntry.Fields("vchcode").Value Then
                    VoucherCount = VoucherCount + 1
                    If AppGlobals.Comp_CompanyDateType = DateTypeGregorian Then rowItemsAdd(i) = Format_GreToGre(rsEntry.Fields("dated").Value) Else rowItemsAdd(i) = Format(rsEntry.Fields("dated").Value, "dd-MM-yyyy")
                    i = i + 1
                    rowItemsAdd(i) = Trim(rsEntry.Fields("vchno").Value)
                    i = i + 1
                    If ReportFilters.Item(11) = "Y" Then
                        rowItemsAdd(i) = vchno
                        i = i + 1
                        rowItemsAdd(i) = procgrp
                        i = i + 1
                    End If
                    ' A null party name, as when the subquery finds no master, becomes empty text
                    ' so the cell is still used and later cells stay aligned.
                    If Not IsDBNull(rsEntry.Fields("partyName").Value) Then
                        rowItemsAdd(i) = rsEntry.Fields("partyName").Value
                        i = i + 1
                    Else
                        rowItemsAdd(i) = ""
                        i = i + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        If IsDBNull(rsEntry.Fields("gstno").Value) = True Then
                            rowItemsAdd(i) = ""
                            i = i + 1
                        Else
                            rowItemsAdd(i) = rsEntry.Fields("gstno").Value
                            i = i + 1
                        End If
                    End If
                    If ReportFilters.Item(4) = "Y" Then
                        ' With a null name the cell keeps the reset empty string, but i still
                        ' advances.
                        If Not IsDBNull(rsEntry.Fields("MC").Value) Then rowItemsAdd(i) = rsEntry.Fields("MC").Value
                        i = i + 1
                    End If
                Else
                    ' Continuation line: it blanks the same number of cells as the branch above,
                    ' so Item Name lands in the same column.
                    rowItemsAdd(i) = ""
                    i = i + 1
                    rowItemsAdd(i) = ""
                    i = i + 1
                    If ReportFilters.Item(11) = "Y" Then
                        rowItemsAdd(i) = ""
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                    End If
                    rowItemsAdd(i) = ""
                    i = i + 1
                    If ReportFilters.Item(6) = "Y" Then
                        rowItemsAdd(i) = " "
                        i = i + 1
                    End If
                    If ReportFilters.Item(4) = "Y" Then
                        rowItemsAdd(i) = " "
                        i = i + 1
                    End If
                End If
                ' Updated after both branches so the next line is compared with this one.
                lasttrancode = rsEntry.Fields("vchcode").Value
                rowItemsAdd(i) = rsEntry.Fields("itemName").Value
                i = i + 1
                ' Quantity is always shown and totalled as positive: 5 stays 5, -3 becomes 3, and
                ' 0 from a cancelled voucher takes the else branch and gives 0. The Qty total is
                ' therefore the sum of sizes; lines of 5 and -3 total 8.
                If rsEntry.Fields("qty").Value > 0 Then
                    rowItemsAdd(i) = FormatQuantity(rsEntry.Fields("qty").Value, SysItemObj.QtyDecimal)
                    ' The footer uses the same index i as the row, so the sum sits under the Qty
                    ' column. An empty or blank slot is set to 0 first so CDbl does not fail on an
                    ' empty string.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = DblVal(CDbl(Throw_Total_Footer(i)) + CDbl(rsEntry.Fields("qty").Value), 2)
                    i = i + 1
                Else
                    rowItemsAdd(i) = FormatQuantity(rsEntry.Fields("qty").Value * -1, SysItemObj.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = DblVal(CDbl(Throw_Total_Footer(i)) + CDbl(rsEntry.Fields("qty").Value * -1), 2)
                    i = i + 1
                End If
                ' The unit cell is the name for the item master's v1 code. For a cancelled
                ' voucher's row that code is 0.
                rowItemsAdd(i) = MasterData.MasterCode2Name(rsEntry.Fields("unit").Value)
                i = i + 1
                If ReportFilters.Item(5) = "Y" Then
                    ' Price uses the inventory price decimal setting and Amount the currency
                    ' decimal setting, while the footer total for Amount is passed through DblVal
                    ' with 2.
                    rowItemsAdd(i) = DblVal(rsEntry.Fields("price").Value, SysItemObj.ItemPriceDecimal)
                    i = i + 1
                    rowItemsAdd(i) = DblVal(rsEntry.Fields("amount").Value, SysCurrentCurrencies.CurrencyDecimalPlace)
                    ' Only Amount is totalled, at its own column index. Price is shown but never
                    ' summed.
                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then
                        Throw_Total_Footer(i) = 0
                    End If
                    Throw_Total_Footer(i) = DblVal(CDbl(Throw_Total_Footer(i)) + CDbl(rsEntry.Fields("amount").Value), 2)
                    i = i + 1
                End If
                ' The item is built from the shared array as it stands now, so the array can be
                ' overwritten for the next row.
                Dim ListIt As New ListViewItem(rowItemsAdd)
                ' The Tag has the form 'vchcode;seriescode;4;VoucherCount;entryno;' with a
                ' trailing semicolon, for example '512;1374;4;3;40;' for the third of 40 vouchers.
                ' Only main rows get a Tag; detail rows added below have none.
                ListIt.Tag = rsEntry.Fields("Vchcode").Value & ";" & rsEntry.Fields("SeriesCode").Value & ";" & 4 & ";" & VoucherCount & ";" & entryno & ";"
                MastList.Items.Add(ListIt)
                ' Serial records are matched on item code, line number (VchItemSN), voucher type
                ' and voucher code of this line.
                If ReportFilters.Item(7) = "Y" Then
                    Dim rsBatchNo As ADODB.Recordset
                    Dim qrytext1 As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsEntry.Fields("mastercode1").Value & "  and VchItemSN=" & rsEntry.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rsEntry.Fields("vchcode").Value & " "
                    rsBatchNo = New ADODB.Recordset
                    rsBatchNo = QueryExecutor.RunSqlQueryReturn(qrytext1, 1)
                    ' The green heading row is added whenever any serial record exists, before the
                    ' records are checked for vchtype 0, so a heading can appear with no rows
                    ' under it.
                    If rsBatchNo.RecordCount > 0 Then
                        rowItemsAdd(0) = ""
                        rowItemsAdd(1) = ""
                        rowItemsAdd(2) = ""
                        ' Detail rows blank the first three cells and start at 3, or at 5 with the
                        ' work order columns. They then skip the tax and material centre cells, so
                        ' their text lands in the Item Name column.
                        i = 3
                        If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                        If ReportFilters.Item(6) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters.Item(4) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        rowItemsAdd(i) = "***** serial no. wise details *****"
                        i = i + 1
                        ' The remaining cells (Qty, Unit and, with flag 5, Price and Amount) are
                        ' blanked so the main row's values above do not carry into this row.
                        rowItemsAdd(i) = ""
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                        If ReportFilters.Item(5) = "Y" Then
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                        End If
                        Dim ListIt1 As New ListViewItem(rowItemsAdd)
                        ' Across the detail blocks, green marks heading rows and chocolate marks
                        ' record rows.
                        ListIt1.ForeColor = Color.Green
                        MastList.Items.Add(ListIt1)
                    End If
                    While rsBatchNo.EOF = False
                        ' Records with vchtype 0 are skipped and give no row.
                        If rsBatchNo.Fields("vchtype").Value <> 0 Then
                            rowItemsAdd(0) = ""
                            rowItemsAdd(1) = ""
                            rowItemsAdd(2) = ""
                            i = 3
                            If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                            If ReportFilters.Item(6) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            ' Negative quantities and v3 values are shown with the sign flipped,
                            ' as for the main quantity. The text is the serial, a space, five
                            ' spaces and another space before the quantity, so serial A1 is
                            ' followed by seven spaces. The v3 value is added the same way only
                            ' when flag 5 is on.
                            If rsBatchNo.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = rsBatchNo.Fields("serialno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = rsBatchNo.Fields("serialno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = rsBatchNo.Fields("serialno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = rsBatchNo.Fields("serialno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                            If ReportFilters.Item(5) = "Y" Then
                                rowItemsAdd(i) = ""
                                i = i + 1
                                rowItemsAdd(i) = ""
                                i = i + 1
                            End If
                            Dim ListIt1 As New ListViewItem(rowItemsAdd)
                            ListIt1.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListIt1)
                        End If
                        rsBatchNo.MoveNext()
                    End While
                End If
                ' Same layout as the serial block, read from batchdetails, where the item code is
                ' in mastercode2 and the line number in itemsrno.
                If ReportFilters.Item(8) = "Y" Then
                    Dim rsBatchNo As ADODB.Recordset
                    Dim qrytext1 As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsEntry.Fields("mastercode1").Value & " and itemsrno=" & rsEntry.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rsEntry.Fields("vchcode").Value & " "
                    rsBatchNo = New ADODB.Recordset
                    rsBatchNo = QueryExecutor.RunSqlQueryReturn(qrytext1, 1)
                    ' As with serials, the heading depends only on the record count, not on
                    ' vchtype.
                    If rsBatchNo.RecordCount > 0 Then
                        rowItemsAdd(0) = ""
                        rowItemsAdd(1) = ""
                        rowItemsAdd(2) = ""
                        i = 3
                        If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                        If ReportFilters.Item(6) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters.Item(4) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        rowItemsAdd(i) = "***** Batch no. wise details *****"
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                        If ReportFilters.Item(5) = "Y" Then
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                        End If
                        Dim ListIt1 As New ListViewItem(rowItemsAdd)
                        ListIt1.ForeColor = Color.Green
                        MastList.Items.Add(ListIt1)
                    End If
                    While rsBatchNo.EOF = False
                        If rsBatchNo.Fields("vchtype").Value <> 0 Then
                            rowItemsAdd(0) = ""
                            rowItemsAdd(1) = ""
                            rowItemsAdd(2) = ""
                            i = 3
                            If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                            If ReportFilters.Item(6) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            ' Sign handling and spacing match the serial rows, with the batch
                            ' number first.
                            If rsBatchNo.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = rsBatchNo.Fields("batchno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = rsBatchNo.Fields("batchno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = rsBatchNo.Fields("batchno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = rsBatchNo.Fields("batchno").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                            If ReportFilters.Item(5) = "Y" Then
                                rowItemsAdd(i) = ""
                                i = i + 1
                                rowItemsAdd(i) = ""
                                i = i + 1
                            End If
                            Dim ListIt1 As New ListViewItem(rowItemsAdd)
                            ListIt1.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListIt1)
                        End If
                        rsBatchNo.MoveNext()
                    End While
                End If
                ' The item's parent group decides which parameterconfig rows supply the parameter
                ' labels and how many are shown.
                If ReportFilters.Item(9) = "Y" Then
                    Dim ParaConfig As Object
                    Dim qrytext1 As String
                    Dim rsPara As ADODB.Recordset
                    Dim ItemGroup As MasterConfig.udtMasterItemGrp
                    ItemGroup = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsEntry.Fields("mastercode1").Value))
                    ' ParameterConfigType 0 uses the configuration stored under item group -1. Any
                    ' other value uses the configuration of the item's own parent group. Each
                    ' config row found gives its own heading and detail rows.
                    If ItemGroup.ParameterConfigType = 0 Then
                        qrytext1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        qrytext1 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsEntry.Fields("mastercode1").Value & ")"
                    End If
                    rsPara = New ADODB.Recordset
                    rsPara = QueryExecutor.RunSqlQueryReturn(qrytext1, 1)
                    While rsPara.EOF = False
                        ' The first 20 cells are reset for each config row, so the main row's text
                        ' does not carry into the parameter rows.
                        rowItemsAdd(0) = ""
                        rowItemsAdd(1) = ""
                        rowItemsAdd(2) = ""
                        rowItemsAdd(3) = ""
                        rowItemsAdd(4) = ""
                        rowItemsAdd(5) = ""
                        rowItemsAdd(6) = ""
                        rowItemsAdd(7) = ""
                        rowItemsAdd(8) = ""
                        rowItemsAdd(9) = ""
                        rowItemsAdd(10) = ""
                        rowItemsAdd(11) = ""
                        rowItemsAdd(12) = ""
                        rowItemsAdd(13) = ""
                        rowItemsAdd(14) = ""
                        rowItemsAdd(15) = ""
                        rowItemsAdd(16) = ""
                        rowItemsAdd(17) = ""
                        rowItemsAdd(18) = ""
                        rowItemsAdd(19) = ""
                        ' numberofparameter sets how many Pn labels each detail row lists, from 1
                        ' to 5.
                        ParaConfig = rsPara.Fields("numberofparameter").Value
                        ' Loads this line's parameter values, and as munit the name of the master
                        ' named by the item's v1, the same unit shown on the main row.
                        Dim qrystrg1 As String = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsEntry.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsEntry.Fields("mastercode1").Value & ""
                        qrystrg1 = qrystrg1 & " and itemsrno=" & rsEntry.Fields("srno").Value & " and vchcode=" & rsEntry.Fields("Vchcode").Value & " and vchtype=" & 4 & "   "
                        Dim rsitemp As New ADODB.Recordset
                        rsitemp = QueryExecutor.RunSqlQueryReturn(qrystrg1, 1)
                        ' A heading is added only when the line has parameter records. Unlike the
                        ' serial, batch and MRP blocks, records here are not filtered on vchtype.
                        If rsitemp.RecordCount > 0 Then
                            rowItemsAdd(0) = ""
                            rowItemsAdd(1) = ""
                            rowItemsAdd(2) = ""
                            i = 3
                            If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                            If ReportFilters.Item(6) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            rowItemsAdd(i) = "***** Parameters wise details *****"
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                            If ReportFilters.Item(5) = "Y" Then
                                rowItemsAdd(i) = ""
                                i = i + 1
                                rowItemsAdd(i) = ""
                                i = i + 1
                            End If
                            Dim ListIt2 As New ListViewItem(rowItemsAdd)
                            ListIt2.ForeColor = Color.Green
                            MastList.Items.Add(ListIt2)
                            While rsitemp.EOF = False
                                rowItemsAdd(0) = ""
                                rowItemsAdd(1) = ""
                                rowItemsAdd(2) = ""
                                i = 3
                                If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                                If ReportFilters.Item(6) = "Y" Then
                                    rowItemsAdd(i) = " "
                                    i = i + 1
                                End If
                                If ReportFilters.Item(4) = "Y" Then
                                    rowItemsAdd(i) = " "
                                    i = i + 1
                                End If
                                ' The text lists each label with its value name, then the quantity
                                ' and unit. With count 2, labels Size and Shade, values L and Red,
                                ' and unit Pcs, it reads 'P1(Size) : L , P2(Shade) : Red , Qty : '
                                ' followed by the quantity and '(Pcs)'.
                                If rsitemp.Fields("mainqty").Value >= 0 Then
                                    ' For a count outside 1 to 5, no text is written and i does
                                    ' not advance. The blanks below then start at the Item Name
                                    ' cell and the row shows empty.
                                    If ParaConfig = 1 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 2 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 3 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 4 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para4").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 5 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para5").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    End If
                                Else
                                    ' Negative quantities are flipped to positive here, as in the
                                    ' other blocks.
                                    If ParaConfig = 1 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value * -1, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 2 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value * -1, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 3 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value * -1, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 4 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para4").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value * -1, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf ParaConfig = 5 Then
                                        rowItemsAdd(i) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para1").Value) & " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para2").Value) & " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para3").Value) & " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para4").Value) & " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsitemp.Fields("para5").Value) & " , Qty : " & DblVal(rsitemp.Fields("mainqty").Value * -1, 2) & "(" & rsitemp.Fields("munit").Value & ")"
                                        i = i + 1
                                    End If
                                End If
                                rowItemsAdd(i) = ""
                                i = i + 1
                                rowItemsAdd(i) = ""
                                i = i + 1
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = ""
                                    i = i + 1
                                    rowItemsAdd(i) = ""
                                    i = i + 1
                                End If
                                Dim ListIt1 As New ListViewItem(rowItemsAdd)
                                ListIt1.ForeColor = Color.Chocolate
                                MastList.Items.Add(ListIt1)
                                rsitemp.MoveNext()
                            End While
                        End If
                        ' Moves to the next configuration. Its rows follow, with their own
                        ' heading, under the same voucher line.
                        rsPara.MoveNext()
                    End While
                End If
                ' Same layout as the serial and batch blocks, read from itemmrpwisedetails, with
                ' each record's text starting 'MRP:'.
                If ReportFilters.Item(10) = "Y" Then
                    Dim rsBatchNo As ADODB.Recordset
                    Dim qrytext1 As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsEntry.Fields("mastercode1").Value & " and itemsrno=" & rsEntry.Fields("srno").Value & " and vchtype=" & 4 & " and vchcode=" & rsEntry.Fields("vchcode").Value & " "
                    rsBatchNo = New ADODB.Recordset
                    rsBatchNo = QueryExecutor.RunSqlQueryReturn(qrytext1, 1)
                    If rsBatchNo.RecordCount > 0 Then
                        rowItemsAdd(0) = ""
                        rowItemsAdd(1) = ""
                        rowItemsAdd(2) = ""
                        i = 3
                        If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                        If ReportFilters.Item(6) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters.Item(4) = "Y" Then
                            rowItemsAdd(i) = " "
                            i = i + 1
                        End If
                        rowItemsAdd(i) = "***** MRP wise details *****"
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                        rowItemsAdd(i) = ""
                        i = i + 1
                        If ReportFilters.Item(5) = "Y" Then
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                        End If
                        Dim ListIt1 As New ListViewItem(rowItemsAdd)
                        ListIt1.ForeColor = Color.Green
                        MastList.Items.Add(ListIt1)
                    End If
                    While rsBatchNo.EOF = False
                        If rsBatchNo.Fields("vchtype").Value <> 0 Then
                            rowItemsAdd(0) = ""
                            rowItemsAdd(1) = ""
                            rowItemsAdd(2) = ""
                            i = 3
                            If ReportFilters.Item(11) = "Y" Then rowItemsAdd(3) = "" : rowItemsAdd(4) = "" : i = 5
                            If ReportFilters.Item(6) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                rowItemsAdd(i) = " "
                                i = i + 1
                            End If
                            ' As in the serial and batch blocks, signs are flipped for negatives
                            ' and v3 is shown only with flag 5.
                            If rsBatchNo.Fields("mainqty").Value >= 0 Then
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = "MRP:" & rsBatchNo.Fields("mrp").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = "MRP:" & rsBatchNo.Fields("mrp").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters.Item(5) = "Y" Then
                                    rowItemsAdd(i) = "MRP:" & rsBatchNo.Fields("mrp").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    rowItemsAdd(i) = "MRP:" & rsBatchNo.Fields("mrp").Value & " " & Space(5) & " " & DblVal(rsBatchNo.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            rowItemsAdd(i) = ""
                            i = i + 1
                            rowItemsAdd(i) = ""
                            i = i + 1
                            If ReportFilters.Item(5) = "Y" Then
                                rowItemsAdd(i) = ""
                                i = i + 1
                                rowItemsAdd(i) = ""
                                i = i + 1
                            End If
                            Dim ListIt1 As New ListViewItem(rowItemsAdd)
                            ListIt1.ForeColor = Color.Chocolate
                            MastList.Items.Add(ListIt1)
                        End If
                        rsBatchNo.MoveNext()
                    End While
                End If
                ' Moves to the next voucher line only after all of this line's detail rows are
                ' added, so detail rows sit directly under their line.
                rsEntry.MoveNext()
            End While
            ' Neither exit sets AppGlobals.reportAbort to False. It must be cleared before the next
            ' load, or the row loop returns on its first row.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            ' The same closing steps as the stop branch at the top: the bar is hidden and pending
            ' UI messages are processed before returning.
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
