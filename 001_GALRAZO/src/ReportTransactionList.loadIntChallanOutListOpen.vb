' Builds a ListView report of internal challan out vouchers within a date range. Each open voucher
' gives one row per item, optionally followed by serial, batch, parameter and MRP detail rows.
' Cancelled vouchers can also appear, as one row each. The method resets the list and its columns,
' counts the vouchers, then walks an outer recordset of vouchers and, for each open one, an inner
' recordset of items, running one more query per item for each detail kind switched on in
' ReportFilters. Quantity and amount totals build up in the caller's Throw_Total_Footer array,
' indexed by column. Progress and stop state are shared with the caller through the progress bar,
' the ByRef ReportReload flag, AppGlobals.reportAbort and AppGlobals.tmpentercnt.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by position. Slots 0 and 1 are the start and end dates, and slot 2
    ''' names the master1 column used as the item name. Slot 3 set to "Y" adds the Amount column and
    ''' amount totals. Slots 4 to 7 set to "Y" turn on serial, batch, parameter and MRP details, and
    ''' slot 8 set to "Y" lists cancelled vouchers. The labels, list and footer array are written in
    ''' place, so the caller sees headers, rows and totals when this returns.
    ''' </summary>
    Sub loadIntChallanOutListOpen(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' The query executor and the user, inventory and default-info settings are read from
        ' AppGlobals once and used for every query and format below.
        Dim objDataSearch As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim CompanyInfo As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim CompDessFormat As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim CurrDesignFormat As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Whenever AppGlobals.Comp_CompanyDateType equals this constant, dates are rendered
        ' through getDateText; otherwise they use the dd-MM-yyyy pattern, with a two-digit day and
        ' month and a four-digit year.
        Const Comp_ShowDateAs_Financial As String = CompanyDateTypeAD
        Dim entercnt As Long
        ' ReportReload is set True further down and passed back ByRef, so a later call made with
        ' the Refresh box checked takes this branch. It raises the stop and done flags, hides the
        ' progress bar and returns without touching the list, so the rows from the earlier load
        ' stay on screen.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process its pending messages, so the hidden progress bar is
            ' repainted away before control returns to the caller.
            Application.DoEvents()
            Exit Sub
        End If
        Dim rcnt As Integer
        Dim tmpval As Double
        Dim cnt As Integer
        ' gr_grpcode starts as -1 and is replaced only when tag series grouping is on and the
        ' lookup below finds a record.
        Dim gr_grpcode As String = -1
        ' When tag series grouping is enabled, the query reads p1 from the first master1 record of
        ' master type 51 whose code equals the configured TagSeriesGroup.
        If CompanyInfo.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rs As New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim cmdstr As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyInfo.GeneralDetails.TagSeriesGroup & " "
            rs = objDataSearch.RunSqlQueryReturn(cmdstr, 1)
            ' An empty result leaves gr_grpcode at its -1 default instead of reading a field from
            ' a recordset with no current row.
            If rs.RecordCount > 0 Then
                gr_grpcode = rs.Fields("p1").Value
            End If
        End If

        ' This marks a load as started; from now on, a call with the Refresh box checked stops at
        ' the early exit above.
        ReportReload = True
        LableHading.Text = "List of Internal Challan Out Vouchers Open"
        ' Items and columns are cleared first, so neither rows nor the column layout of a previous
        ' run mix with this one.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' repheadfooter receives the header and footer labels and Throw_Total_Footer before any
        ' total is added below, so every total builds on the state it leaves in that array.
        repheadfooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        rcnt = 0
        cnt = 0
        ' The columns added here fix the positions that each row array fills: 0 Date, 1 Vch No, 2
        ' Mode Type, 3 From, 4 To, 5 Item Name, 6 Quantity. When ReportFilters(3) is "Y", Amount
        ' is 7 and Short Narration is 8; otherwise Short Narration is 7. The same indices address
        ' Throw_Total_Footer, so the quantity total lands in slot 6 and the amount total in slot
        ' 7.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Mode Type", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)
        If ReportFilters(4) = "N" And ReportFilters(5) = "N" And ReportFilters(6) = "N" And ReportFilters(7) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        If ReportFilters(3) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
        ' One buffer is reused for every row, each row filling from index 0 upward. Slots a row
        ' does not write keep what an earlier row left, which is why each row writes the positions
        ' it needs.
        Dim tmpstring(200) As String
        ' LoadLvwColumnOrder is called with the key "IntChallanOutListOpen" after every column
        ' exists and before any row is added.
        LoadLvwColumnOrder("IntChallanOutListOpen", MastList)
        ' Details view with grid lines shows each array slot as a cell; full-row and multiple
        ' selection let whole voucher rows be picked.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' tmpentry_cnt receives the number of rows in the voucher union and is written into the
        ' Tag of every item row.
        Dim tmpentry_cnt As Long
        tmpentry_cnt = 0
        ' tmpvoucher_cnt is a running count of vouchers, advanced once when a voucher's first item
        ' row is written, so each item row carries the ordinal of its voucher.
        Dim tmpvoucher_cnt As Long
        tmpvoucher_cnt = 0
        Dim cmdtext_tmp As String = ""
        ' The count query wraps the same union used for the listing in a derived table and counts
        ' its vchcode values. The first part folds tran2 lines of the InternalChallanOut type with
        ' trantype 1 into one row per date, voucher code, number and series. The second part adds
        ' tran1 headers of that type whose cancelled flag is non-zero. Union all keeps rows from
        ' both parts, so a voucher matched by both is counted once per part.
        cmdtext_tmp = "select count(vchcode) as entryno from(" & _
            "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & VchType.InternalChallanOut & " and trantype=1 "
        ' Both parts are limited to dated between ReportFilters(0) and ReportFilters(1),
        ' inclusive, each converted by getDateForDB. CDate raises an error if either filter cannot
        ' be read as a date.
        cmdtext_tmp = cmdtext_tmp & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
        cmdtext_tmp = cmdtext_tmp & " group by dated,vchcode,vchno,seriescode"
        cmdtext_tmp = cmdtext_tmp & " union all "
        cmdtext_tmp = cmdtext_tmp & " select dated,vchcode,vchno,seriescode,cancelled as cancel,(select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & VchType.InternalChallanOut & " and cancelled<>0"
        cmdtext_tmp = cmdtext_tmp & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
        ' The second part also groups by cancelled, v1 and v2, so those columns can be selected
        ' without an aggregate. The alias v is the name the outer count reads from.
        cmdtext_tmp = cmdtext_tmp & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2) as v"
        Dim rs_tmp As New ADODB.Recordset
        rs_tmp = objDataSearch.RunSqlQueryReturn(cmdtext_tmp, 1)
        ' When the count returns no row, tmpentry_cnt stays 0 and the Tags carry that 0.
        If rs_tmp.RecordCount > 0 Then
            tmpentry_cnt = rs_tmp.Fields("entryno").Value
        End If
        Dim cmdtext As String
        ' The main voucher query is the same union without the outer count. Each row is one
        ' voucher with its date, code, number, series and cancelled flag. It also carries the
        ' master1 names of tran1.v1 as cmc and of tran1.v2 as gmc, which later fill the To and
        ' From columns.
        cmdtext = "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & VchType.InternalChallanOut & " and trantype=1 "
        cmdtext = cmdtext & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
        cmdtext = cmdtext & " group by dated,vchcode,vchno,seriescode"
        cmdtext = cmdtext & " union all "
        cmdtext = cmdtext & " select dated,vchcode,vchno,seriescode,cancelled as cancel,(select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & VchType.InternalChallanOut & " and cancelled<>0 "
        cmdtext = cmdtext & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
        cmdtext = cmdtext & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2"
        Dim rs_main As New ADODB.Recordset
        rs_main = objDataSearch.RunSqlQueryReturn(cmdtext, 1)
        ' entercnt starts at 1, so the first voucher already moves the bar; with 4 vouchers the
        ' bar reads 25, 50, 75 and 100.
        entercnt = 1
        ' Runs once per voucher row. An empty result leaves the list with column headers only,
        ' then falls through to the completion block.
        Do While rs_main.EOF = False
            ' This method sets AppGlobals.reportAbort to True on both of its exits and never
            ' clears it. The caller must reset it to False before calling, or the loop stops at
            ' the first voucher.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' The quotient is a Double and is rounded when assigned to the integer Value; with 3
            ' vouchers the successive values are 33, 67 and 100.
            PrgressBar.Value = (entercnt / rs_main.RecordCount) * 100
            entercnt = entercnt + 1
            ' A cancel value of 0 marks an open voucher, which gets item rows. Any other value
            ' goes to the Else branch, which writes a row only when ReportFilters(8) is "Y".
            If rs_main.Fields("cancel").Value = 0 Then
                Dim cmdtext_bill1 As String
                ' The per-voucher item query takes the tran2 lines of this voucher with trantype
                ' 1, series 1491 and the date range. It groups them per item (mastercode1),
                ' summing v145 as gqty and v151 as gamt, and orders them by date, number and code.
                ' The result is one rs1 row per item of the voucher.
                cmdtext_bill1 = " select SeriesCode ,dated ,vchcode , vchno ,MatIssRecType, mastercode1,"
                ' ReportFilters(2) is spliced into the SQL as a column name, so the item name
                ' shown is whichever master1 column that filter names; a value that is not a
                ' master1 column makes the query fail.
                cmdtext_bill1 = cmdtext_bill1 & " (select " & ReportFilters(2) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                cmdtext_bill1 = cmdtext_bill1 & " sum(v145) as gqty, "
                cmdtext_bill1 = cmdtext_bill1 & " sum(v151) as gamt "
                cmdtext_bill1 = cmdtext_bill1 & " from tran2 "
                cmdtext_bill1 = cmdtext_bill1 & " where trantype=1  and vchcode = " & rs_main.Fields("vchcode").Value & " and vchtype=" & VchType.InternalChallanOut & ""
                cmdtext_bill1 = cmdtext_bill1 & " and seriescode = 1491  "
                cmdtext_bill1 = cmdtext_bill1 & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
                cmdtext_bill1 = cmdtext_bill1 & "  group by vchcode ,SeriesCode ,dated ,vchcode ,MatIssRecType, vchno,mastercode1 order by dated,vchno,vchcode "
                Dim rs1 As New ADODB.Recordset
                rs1 = objDataSearch.RunSqlQueryReturn(cmdtext_bill1, 1)
                ' tmpint holds the vchcode of the previous item row. A Double starts at 0, so the
                ' first item of a voucher with a non-zero code is treated as the start of a new
                ' voucher.
                Dim tmpcmc As String = ""
                Dim tmpint As Double
                ' The date-range header is written again for every open voucher.
                If AppGlobals.Comp_CompanyDateType = Comp_ShowDateAs_Financial Then
                    ' Here getDateText receives the raw filter strings, while item rows pass the
                    ' recordset's date values.
                    Lbl_Header5.Text = "From : " & getDateText(ReportFilters(0)) & " To : " & getDateText(ReportFilters(1))
                Else
                    Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
                End If
                ' Each rs1 row is one item of the voucher. It yields one item row, then the banner
                ' and detail rows of each enabled detail kind for that same item.
                Do While rs1.EOF = False
                    ' Slots 0 to 16 are cleared, which covers every column an item row can use.
                    tmpstring(0) = ""
                    tmpstring(1) = ""
                    tmpstring(2) = ""
                    tmpstring(3) = ""
                    tmpstring(4) = ""
                    tmpstring(5) = ""
                    tmpstring(6) = ""
                    tmpstring(7) = ""
                    tmpstring(8) = ""
                    tmpstring(9) = ""
                    tmpstring(10) = ""
                    tmpstring(11) = ""
                    tmpstring(12) = ""
                    tmpstring(13) = ""
                    tmpstring(14) = ""
                    tmpstring(15) = ""
                    tmpstring(16) = ""
                    tmpval = 0
                    ' Only the first item row of a voucher shows date, voucher number and mode.
                    ' Later item rows of the same voucher leave those three cells blank but repeat
                    ' From, To and the item. tmpvoucher_cnt advances here, once per voucher.
                    If tmpint <> rs1.Fields("vchcode").Value Then
                        tmpvoucher_cnt = tmpvoucher_cnt + 1
                        If AppGlobals.Comp_CompanyDateType = Comp_ShowDateAs_Financial Then
                            tmpstring(tmpval) = getDateText(rs1.Fields("dated").Value)
                        Else
                            tmpstring(tmpval) = Format(rs1.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = Trim(rs1.Fields("vchno").Value)
                        tmpval = tmpval + 1
                        ' MatIssRecType 0 shows as Fixed Mode, 19 as Consumption and 18 as Job
                        ' Issue. Any other value leaves the Mode Type cell empty but still
                        ' advances the index, so later cells stay in their columns.
                        If rs1.Fields("MatIssRecType").Value = 0 Then
                            tmpstring(tmpval) = "Fixed Mode"
                            tmpval = tmpval + 1
                        ElseIf rs1.Fields("MatIssRecType").Value = 19 Then
                            tmpstring(tmpval) = "Consumption"
                            tmpval = tmpval + 1
                        ElseIf rs1.Fields("MatIssRecType").Value = 18 Then
                            tmpstring(tmpval) = "Job Issue"
                            tmpval = tmpval + 1
                        Else
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                        End If
                        ' gmc, the name of tran1.v2, fills From; cmc, the name of tran1.v1, fills
                        ' To.
                        tmpstring(tmpval) = rs_main.Fields("gmc").Value
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = rs_main.Fields("cmc").Value
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = rs1.Fields("itemName").Value
                        tmpval = tmpval + 1
                        ' Quantities are shown and totalled as absolute values. For example, a
                        ' gqty of -3.5 displays as 3.5 with CompDessFormat.QtyDecimal places and
                        ' adds 3.5 to Throw_Total_Footer(6).
                        If rs1.Fields("gqty").Value >= 0 Then
                            tmpstring(tmpval) = Val2ShortString(rs1.Fields("gqty").Value, CompDessFormat.QtyDecimal)
                            ' A blank footer slot is set to 0 first so CDbl can parse it. After
                            ' each addition the total is rounded by toFixed to 2 places: an empty
                            ' slot becomes 0, adding 2.25 gives 2.25, then adding 1.5 gives 3.75.
                            If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                Throw_Total_Footer(tmpval) = 0
                            End If
                            Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gqty").Value), 2)
                            tmpval = tmpval + 1
                        Else
                            ' For a negative gqty, the cell and the total use gqty times -1, so
                            ' returns and issues add up alike.
                            tmpstring(tmpval) = Val2ShortString(rs1.Fields("gqty").Value * -1, CompDessFormat.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                Throw_Total_Footer(tmpval) = 0
                            End If
                            Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gqty").Value * -1), 2)
                            tmpval = tmpval + 1
                        End If
                        ' The Amount cell and its total are written only when ReportFilters(3) is
                        ' "Y", matching the optional column. The cell uses CurrencyDecimalPlace,
                        ' while the total is always kept to 2 places.
                        If ReportFilters(3) = "Y" Then
                            If rs1.Fields("gamt").Value >= 0 Then
                                tmpstring(tmpval) = toFixed(rs1.Fields("gamt").Value, CurrDesignFormat.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                    Throw_Total_Footer(tmpval) = 0
                                End If
                                Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gamt").Value), 2)
                                tmpval = tmpval + 1
                            Else
                                ' A negative gamt is negated before display and before it is
                                ' added, so the amount total is a sum of absolute values.
                                tmpstring(tmpval) = toFixed(rs1.Fields("gamt").Value * -1, CurrDesignFormat.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                    Throw_Total_Footer(tmpval) = 0
                                End If
                                Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gamt").Value * -1), 2)
                                tmpval = tmpval + 1
                            End If
                        End If
                        ' Short Narration is left empty in this report; the index still advances
                        ' past it.
                        tmpstring(tmpval) = ""
                        tmpval = tmpval + 1
                    Else
                        ' On a continuation row of the same voucher, the date, number and mode
                        ' cells are blank and the item cells follow in the same positions as on
                        ' the first row.
                        tmpstring(tmpval) = ""
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = ""
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = ""
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = rs_main.Fields("gmc").Value
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = rs_main.Fields("cmc").Value
                        tmpval = tmpval + 1
                        tmpstring(tmpval) = rs1.Fields("itemName").Value
                        tmpval = tmpval + 1
                        ' Quantity and amount on continuation rows go through the same
                        ' absolute-value display and footer accumulation as on the first row, so
                        ' every item of every open voucher counts toward the totals.
                        If rs1.Fields("gqty").Value >= 0 Then
                            tmpstring(tmpval) = Val2ShortString(rs1.Fields("gqty").Value, CompDessFormat.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                Throw_Total_Footer(tmpval) = 0
                            End If
                            Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gqty").Value), 2)
                            tmpval = tmpval + 1
                        Else
                            tmpstring(tmpval) = Val2ShortString(rs1.Fields("gqty").Value * -1, CompDessFormat.QtyDecimal)
                            If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                Throw_Total_Footer(tmpval) = 0
                            End If
                            Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gqty").Value * -1), 2)
                            tmpval = tmpval + 1
                        End If
                        If ReportFilters(3) = "Y" Then
                            If rs1.Fields("gamt").Value >= 0 Then
                                tmpstring(tmpval) = toFixed(rs1.Fields("gamt").Value, CurrDesignFormat.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                    Throw_Total_Footer(tmpval) = 0
                                End If
                                Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gamt").Value), 2)
                                tmpval = tmpval + 1
                            Else
                                tmpstring(tmpval) = toFixed(rs1.Fields("gamt").Value * -1, CurrDesignFormat.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(tmpval))) = 0 Then
                                    Throw_Total_Footer(tmpval) = 0
                                End If
                                Throw_Total_Footer(tmpval) = toFixed(CDbl(Throw_Total_Footer(tmpval)) + CDbl(rs1.Fields("gamt").Value * -1), 2)
                                tmpval = tmpval + 1
                            End If
                        End If
                        tmpstring(tmpval) = ""
                        tmpval = tmpval + 1
                    End If
                    ' The code is remembered after both branches, so the next rs1 row can tell
                    ' whether it belongs to the same voucher.
                    tmpint = rs1.Fields("vchcode").Value
                    Dim lvitm As ListViewItem = New ListViewItem(tmpstring)
                    ' The Tag packs vchcode, seriescode, the InternalChallanOut type value, the
                    ' voucher ordinal and the total entry count, each followed by a semicolon. A
                    ' third voucher out of twelve entries, with code 55 and series 7, gives
                    ' "55;7;<type>;3;12;". Only item rows get a Tag; banner, detail and cancelled
                    ' rows have none.
                    lvitm.Tag = rs1.Fields("vchcode").Value & ";" & rs1.Fields("seriescode").Value & ";" & VchType.InternalChallanOut & ";" & tmpvoucher_cnt & ";" & tmpentry_cnt & ";"
                    MastList.Items.Add(lvitm)
                    ' Serial details read itemserialnumer rows for this item, this voucher and the
                    ' InternalChallanOut type within the date range.
                    If ReportFilters(4) = "Y" Then
                        Dim cmdtextitemserialno As String
                        cmdtextitemserialno = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rs1.Fields("mastercode1").Value & " and vchtype=" & VchType.InternalChallanOut & " and vchcode=" & rs1.Fields("vchcode").Value & " "
                        cmdtextitemserialno = cmdtextitemserialno & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
                        Dim rs2 As New ADODB.Recordset
                        rs2 = objDataSearch.RunSqlQueryReturn(cmdtextitemserialno, 1)
                        tmpval = 0
                        ' A single green banner row, with its text in slot 4 (the To column), is
                        ' added only when at least one serial row exists.
                        If rs2.RecordCount > 0 Then
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = "***** serial no. wise details *****"
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                            lvitm1.ForeColor = Color.Green
                            MastList.Items.Add(lvitm1)
                        End If

                        Do While rs2.EOF = False
                            tmpval = 0
                            ' Rows with vchtype 0 are skipped. Each other row adds a chocolate
                            ' detail row whose slot 4 joins the serial number and the absolute
                            ' main quantity to 2 places, plus the absolute v3 to 2 places when
                            ' amounts are on, separated by five spaces and padding blanks. For
                            ' example, mainqty -2 and v3 -150 show as 2 and 150 after the serial
                            ' number.
                            If rs2.Fields("vchtype").Value <> 0 Then
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                If rs2.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = rs2.Fields("serialno").Value & " " & Space(5) & " " & toFixed(rs2.Fields("mainqty").Value, 2) & " " & Space(5) & " " & toFixed(rs2.Fields("v3").Value, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = rs2.Fields("serialno").Value & " " & Space(5) & " " & toFixed(rs2.Fields("mainqty").Value, 2)
                                        tmpval = tmpval + 1
                                    End If
                                Else
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = rs2.Fields("serialno").Value & " " & Space(5) & " " & toFixed(rs2.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & toFixed(rs2.Fields("v3").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = rs2.Fields("serialno").Value & " " & Space(5) & " " & toFixed(rs2.Fields("mainqty").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    End If
                                End If
                                ' Slots 5 to 7 are blanked so that item, quantity and amount cells
                                ' of the detail row stay empty.
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                ' Detail rows are chocolate and banners green, so the two kinds
                                ' stand apart from the plain item rows.
                                Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                                lvitm1.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm1)
                            End If
                            rs2.MoveNext()
                        Loop
                    End If
                    ' Batch details follow the same layout as serial details but read
                    ' batchdetails, where the item is matched on mastercode2 instead of itemcode.
                    If ReportFilters(5) = "Y" Then
                        Dim cmdtextbatchno As String
                        cmdtextbatchno = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rs1.Fields("mastercode1").Value & " and vchtype=" & VchType.InternalChallanOut & " and vchcode=" & rs1.Fields("vchcode").Value & " "
                        cmdtextbatchno = cmdtextbatchno & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
                        Dim rs3 As New ADODB.Recordset
                        rs3 = objDataSearch.RunSqlQueryReturn(cmdtextbatchno, 1)
                        ' The batch banner appears only when batch rows exist; it resets tmpval
                        ' itself because the serial section may have left it elsewhere.
                        If rs3.RecordCount > 0 Then
                            tmpval = 0
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = "***** Batch wise details *****"
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                            lvitm1.ForeColor = Color.Green
                            MastList.Items.Add(lvitm1)
                        End If
                        Do While rs3.EOF = False
                            ' Batch rows with vchtype 0 are skipped. Others show the batch number
                            ' with the same absolute quantity and optional v3 formatting as serial
                            ' rows.
                            If rs3.Fields("vchtype").Value <> 0 Then
                                tmpval = 0
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                If rs3.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = rs3.Fields("batchno").Value & " " & Space(5) & " " & toFixed(rs3.Fields("mainqty").Value, 2) & " " & Space(5) & " " & toFixed(rs3.Fields("v3").Value, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = rs3.Fields("batchno").Value & " " & Space(5) & " " & toFixed(rs3.Fields("mainqty").Value, 2)
                                        tmpval = tmpval + 1
                                    End If
                                Else
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = rs3.Fields("batchno").Value & " " & Space(5) & " " & toFixed(rs3.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & toFixed(rs3.Fields("v3").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = rs3.Fields("batchno").Value & " " & Space(5) & " " & toFixed(rs3.Fields("mainqty").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    End If
                                End If
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                                lvitm1.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm1)
                            End If
                            rs3.MoveNext()
                        Loop
                    End If
                    ' Parameter details use the settings of the item's group to choose which
                    ' parameterconfig rows supply the labels p1 to p5.
                    If ReportFilters(6) = "Y" Then
                        Dim cmdPara As String
                        Dim itemGrp As MasterConfig.udtMasterItemGrp
                        ' MasterCode2ParGrpCode maps the item code to a group code, which
                        ' LoadItemGrpMaster turns into the group's settings record.
                        itemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rs1.Fields("mastercode1").Value))
                        ' ParameterConfigType 0 selects the parameterconfig rows stored under
                        ' itemgrpcode -1. Any other value selects the rows stored under the item's
                        ' parentgrp in master1.
                        If itemGrp.ParameterConfigType = 0 Then
                            cmdPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            cmdPara = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(" & _
                                      "select parentgrp from master1 as m where m.code=" & rs1.Fields("mastercode1").Value & ")"
                        End If
                        Dim rsPara As New ADODB.Recordset
                        rsPara = objDataSearch.RunSqlQueryReturn(cmdPara, 1)
                        ' Each configuration row clears slots 0 to 8 and runs the item parameter
                        ' query again. If that query returns rows, the configuration row gets its
                        ' own banner and lines.
                        Do While rsPara.EOF = False
                            tmpstring(0) = ""
                            tmpstring(1) = ""
                            tmpstring(2) = ""
                            tmpstring(3) = ""
                            tmpstring(4) = ""
                            tmpstring(5) = ""
                            tmpstring(6) = ""
                            tmpstring(7) = ""
                            tmpstring(8) = ""
                            Dim tmpPara As Object
                            ' numberofparameter decides how many of the labels p1 to p5 and the
                            ' values para1 to para5 appear in each line; it is compared with 1 to
                            ' 5 below.
                            tmpPara = rsPara.Fields("numberofparameter").Value

                            Dim cmdTextItemParameter As String
                            ' The query reads itemparameterdetails rows for this item and voucher
                            ' within the date range. munit is the master1 name of the code stored
                            ' in the item's v1, shown after the quantity.
                            cmdTextItemParameter = "Select para1,para2,para3,para4,para5, mainqty," & _
                                                   "(select name from master1 as ms where ms.code in(" & _
                                                   "select v1 from master1 as m where m.code=" & rs1.Fields("mastercode1").Value & ")) as munit" & _
                                                   " from itemparameterdetails where itemcode=" & rs1.Fields("mastercode1").Value & ""
                            cmdTextItemParameter = cmdTextItemParameter & " and vchcode=" & rs1.Fields("Vchcode").Value & " and vchtype=" & VchType.InternalChallanOut & " "
                            cmdTextItemParameter = cmdTextItemParameter & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
                            Dim rsQty As New ADODB.Recordset
                            rsQty = objDataSearch.RunSqlQueryReturn(cmdTextItemParameter, 1)
                            ' The banner and lines are written only when parameter rows exist; the
                            ' banner text sits in slot 4 like the other detail banners.
                            If rsQty.RecordCount > 0 Then
                                tmpval = 0
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = "***** Parameters wise details *****"
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                                lvitm1.ForeColor = Color.Green
                                MastList.Items.Add(lvitm1)
                                Do While rsQty.EOF = False
                                    tmpval = 0
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    ' Each line reads "P1(label) : name", continuing through the
                                    ' configured count, then ", Qty : quantity(unit)". Every
                                    ' parameter code goes through MasterParameterCode2Name. With
                                    ' numberofparameter 2, a line shows P1 and P2 followed by Qty.
                                    If rsQty.Fields("mainqty").Value >= 0 Then
                                        If tmpPara = 1 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 2 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 3 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 4 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para4").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 5 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para4").Value) & _
                                            " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para5").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        End If
                                    Else
                                        ' For a negative mainqty the same texts are built with the
                                        ' quantity negated, so -4 shows as Qty 4.
                                        If tmpPara = 1 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value * -1, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 2 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value * -1, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 3 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value * -1, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 4 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para4").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value * -1, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        ElseIf tmpPara = 5 Then
                                            tmpstring(tmpval) = "P1(" & rsPara.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para1").Value) & _
                                            " , P2(" & rsPara.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para2").Value) & _
                                            " , P3(" & rsPara.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para3").Value) & _
                                            " , P4(" & rsPara.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para4").Value) & _
                                            " , P5(" & rsPara.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsQty.Fields("para5").Value) & _
                                            " , Qty : " & toFixed(rsQty.Fields("mainqty").Value * -1, 2) & "(" & rsQty.Fields("munit").Value & ")"
                                            tmpval = tmpval + 1
                                        End If
                                    End If

                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    tmpstring(tmpval) = ""
                                    tmpval = tmpval + 1
                                    ' The lvitm1 declared with the banner is reused for each
                                    ' parameter line; every line gets the chocolate detail color.
                                    lvitm1 = New ListViewItem(tmpstring)
                                    lvitm1.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvitm1)
                                    rsQty.MoveNext()
                                Loop
                            End If
                            rsPara.MoveNext()
                        Loop
                    End If
                    ' MRP details follow the serial layout, reading itemmrpwisedetails for this
                    ' item and voucher within the date range.
                    If ReportFilters(7) = "Y" Then
                        Dim cmdtextMrp1 As String
                        cmdtextMrp1 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rs1.Fields("mastercode1").Value & " and vchtype=" & VchType.InternalChallanOut & " and vchcode=" & rs1.Fields("vchcode").Value & ""
                        cmdtextMrp1 = cmdtextMrp1 & " and dated >= " & getDateForDB(CDate(ReportFilters(0)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters(1)), 0, False) & " "
                        Dim rs4 As New ADODB.Recordset
                        rs4 = objDataSearch.RunSqlQueryReturn(cmdtextMrp1, 1)
                        ' The green MRP banner is added once, and only when MRP rows exist.
                        If rs4.RecordCount > 0 Then
                            tmpval = 0
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = "***** MRP wise details *****"
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            tmpstring(tmpval) = ""
                            tmpval = tmpval + 1
                            Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                            lvitm1.ForeColor = Color.Green
                            MastList.Items.Add(lvitm1)
                        End If

                        Do While rs4.EOF = False
                            ' Rows with vchtype 0 are skipped. Others show "MRP:" and the MRP
                            ' value, the absolute quantity to 2 places and, when amounts are on,
                            ' the absolute v3.
                            If rs4.Fields("vchtype").Value <> 0 Then
                                tmpval = 0
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                If rs4.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = "MRP:" & rs4.Fields("mrp").Value & " " & Space(5) & " " & toFixed(rs4.Fields("mainqty").Value, 2) & " " & Space(5) & " " & toFixed(rs4.Fields("v3").Value, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = "MRP:" & rs4.Fields("mrp").Value & " " & Space(5) & " " & toFixed(rs4.Fields("mainqty").Value, 2)
                                        tmpval = tmpval + 1
                                    End If
                                Else
                                    If ReportFilters(3) = "Y" Then
                                        tmpstring(tmpval) = "MRP:" & rs4.Fields("mrp").Value & " " & Space(5) & " " & toFixed(rs4.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & toFixed(rs4.Fields("v3").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    Else
                                        tmpstring(tmpval) = "MRP:" & rs4.Fields("mrp").Value & " " & Space(5) & " " & toFixed(rs4.Fields("mainqty").Value * -1, 2)
                                        tmpval = tmpval + 1
                                    End If
                                End If
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1
                                tmpstring(tmpval) = ""
                                tmpval = tmpval + 1

                                Dim lvitm1 As ListViewItem = New ListViewItem(tmpstring)
                                lvitm1.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm1)
                            End If
                            rs4.MoveNext()
                        Loop
                    End If
                    ' The next item of the same voucher is processed; after the last item, control
                    ' returns to the voucher loop.
                    rs1.MoveNext()
                Loop
            Else
                ' Cancelled vouchers appear only when ReportFilters(8) is "Y", as one row with the
                ' date, the voucher number and "Cancelled" in Mode Type, and slots 3 to 7 blank.
                ' They get no Tag, add nothing to the footer totals and do not advance
                ' tmpvoucher_cnt.
                If ReportFilters(8) = "Y" Then
                    tmpval = 0
                    ' The dates of cancelled rows follow the same company date-type rule as item
                    ' rows.
                    If AppGlobals.Comp_CompanyDateType = Comp_ShowDateAs_Financial Then
                        tmpstring(tmpval) = getDateText(rs_main.Fields("dated").Value)
                    Else
                        tmpstring(tmpval) = Format(rs_main.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = Trim(rs_main.Fields("vchno").Value)
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = "Cancelled"
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = ""
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = ""
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = ""
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = ""
                    tmpval = tmpval + 1
                    tmpstring(tmpval) = ""
                    tmpval = tmpval + 1
                    Dim lvitm As ListViewItem = New ListViewItem(tmpstring)
                    MastList.Items.Add(lvitm)
                End If
            End If
            ' Moves to the next voucher; the stop check at the top of the loop runs before each
            ' one.
            rs_main.MoveNext()
        Loop
        ' Normal completion sets the same state as the early exit: reportAbort and tmpentercnt
        ' become True, the progress bar is hidden, and DoEvents lets the form repaint before
        ' returning.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
