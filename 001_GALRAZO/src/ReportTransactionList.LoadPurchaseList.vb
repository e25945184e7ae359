' Fills a ListView with a purchase-voucher register for one series, or for all series, over a date
' range, driven by a list of "Y"/"N" report filters. It first builds the column set from those
' flags. It then runs one SQL query over voucher line rows, optionally unioned with cancelled
' voucher headers, ordered so each voucher's lines are contiguous. It walks that recordset and
' writes one list item per line, blanking the header cells after the first line of each voucher.
' It can also add green caption rows and chocolate detail rows for serial, batch, parameter and
' MRP breakdowns, while adding quantity and amount into the caller's footer array. The cell index
' used while filling each row must follow exactly the column order built at the start, and the
' shared AppGlobals flags plus the ByRef ReportReload let the caller tell when a load has finished
' or should be skipped.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Partial Public Class ReportTransactionList


    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name, or "--All Series--"; 1 and 2 are
    ''' the inclusive from and to dates; 3 and 4 are master1 column names pasted into the SQL to
    ''' fetch party and item names; 5 to 14 are "Y"/"N" flags. Those flags cover material centre
    ''' (5), price/amount (6), tax number (7), serial (8), batch (9), parameter (10), MRP (11) and
    ''' cancelled (12) details, plus party order fields (13) and optional fields (14).
    ''' Throw_Total_Footer is indexed by column number and accumulates totals across calls unless it
    ''' is reset elsewhere.
    ''' </summary>
    Public Sub LoadPurchaseList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As Windows.Forms.ListView _
                                           , ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, _
                                               ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, _
                                               ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, _
                                                  ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, _
                                                  ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, _
                                         ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim RsCompany As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim Company As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim DecimalSettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' The company date type is compared with this constant everywhere a date is shown, to
        ' choose between GetNepaliDate and a dd-MM-yyyy format.
        Const DTypeBS As String = CompanyDateTypeAD
        ' Loaded only when a single series is selected; it supplies the optional-field count and
        ' captions for that series. Otherwise it is left at its default.
        Dim MasterOptionalFieldTermDispatchChargeTerm As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Counts rows already processed from the main recordset, for the progress bar.
        Dim PStatusCount As Long

        ' Skip path: when the refresh box is ticked and a previous load has already set
        ' ReportReload, the list is left as it is. The method only sets the same completion flags
        ' as the normal end and hides the progress bar. DoEvents lets the hidden bar repaint
        ' before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim t1(), SQry As String
        ' Dlvno holds the vchcode of the last live line written, so consecutive lines of one
        ' voucher can be told apart from the first line of a new voucher.
        Dim Dlvno As Double, i As Double
        ' Opt1 to Opt20 record how many optional-field captions the selected series defines; only
        ' the listed last variable is explicitly Boolean, and the rest are Object holding Nothing
        ' until set True.
        Dim Opt1, Opt2, Opt3, Opt4, Opt5, Opt6, Opt7, Opt8, Opt9, Opt10, Opt11, Opt12, Opt13, Opt14, Opt15, Opt16, Opt17, Opt18, Opt19, Opt20 As Boolean
        Dim RsFilter, RsFilterItem As ADODB.Recordset

        Dim Lst As ListViewItem

        ' The default "-1" becomes the body of a "seriescode in (...)" clause when the tag series
        ' group has no master row. The clause then reads "in (-1)" and only matches rows with that
        ' series code.
        Dim strBatch As String = "-1"

        ' The tag series group only narrows the queries when "--All Series--" is chosen. With a
        ' named series, the exact seriescode test is used instead and strBatch is ignored.
        If Company.GeneralDetails.EnableTagSeriesGroup Then


            'get series using tag

            RsFilterItem = New ADODB.Recordset
            RsFilterItem.CursorLocation = ADODB.CursorLocationEnum.adUseClient

            ' Takes the p1 text of the configured tag series group master row. It is placed
            ' unquoted inside an IN list below, so it must already be valid SQL list syntax.
            SQry = "select top 1 p1 from master1  where mastertype=51 and code =" & Company.GeneralDetails.TagSeriesGroup & " "
            RsFilterItem = RsCompany.RunSqlQueryReturn(SQry, 1)
            ' RecordCount is read straight after the query; with no matching row, strBatch keeps
            ' its default.
            If RsFilterItem.RecordCount > 0 Then
                strBatch = RsFilterItem.Fields("p1").Value
            End If
        End If
        ' With a named series, that series' optional-window configuration decides how many
        ' optional-field caption columns appear. OptFld = n sets Opt1 through Optn; for example, 3
        ' sets Opt1, Opt2 and Opt3, which later add captions 0, 1 and 2. A value outside 1 to 20
        ' leaves every flag unset, so no caption column is added.
        If ReportFilters(0) <> "--All Series--" Then
            ' The series name is turned into a code with the same voucher type value 2 that every
            ' query in this method uses for vchtype.
            MasterOptionalFieldTermDispatchChargeTerm = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2), "OptionalWindow", 0)
            If MasterOptionalFieldTermDispatchChargeTerm.OptFld = 1 Then
                Opt1 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 2 Then
                Opt1 = True : Opt2 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 3 Then
                Opt1 = True : Opt2 = True : Opt3 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 4 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 5 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 6 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 7 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 8 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 9 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 10 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 11 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 12 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 13 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 14 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 15 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 16 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True : Opt16 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 17 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True : Opt16 = True : Opt17 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 18 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True : Opt16 = True : Opt17 = True : Opt18 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 19 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True : Opt16 = True : Opt17 = True : Opt18 = True : Opt19 = True
            ElseIf MasterOptionalFieldTermDispatchChargeTerm.OptFld = 20 Then
                Opt1 = True : Opt2 = True : Opt3 = True : Opt4 = True : Opt5 = True : Opt6 = True : Opt7 = True
                Opt8 = True : Opt9 = True : Opt10 = True : Opt11 = True : Opt12 = True : Opt13 = True : Opt14 = True
                Opt15 = True : Opt16 = True : Opt17 = True : Opt18 = True : Opt19 = True : Opt20 = True
            End If
        End If

        ' Set before the list is rebuilt, so a later call with the refresh box ticked takes the
        ' skip path at the top. The caller sees the change because the parameter is ByRef.
        ReportReload = True
        LableHading.Text = "List of Purchase Vouchers"
        ' Columns and items are both cleared because the column set changes with the filters; old
        ' items would not line up with the new columns.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        ' The sentinel is converted to a Double and is far above any voucher code expected here,
        ' so the first live row always compares unequal and starts a new voucher group.
        Dlvno = "99999999999.99"
        ' The order of columns added from here on is the order in which cells t1(0), t1(1), ...
        ' are filled for each row: date, voucher number, party, optional tax number, optional
        ' material centre, item, qty, unit, optional price and amount, optional three order
        ' columns, then optional-field columns.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        ' The country only changes the header text; both variants show the same gstno value, which
        ' is the party master's t10 field.
        If ReportFilters(7) = "Y" Then
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        End If

        ' Both branches add an identical Item Name column, so the serial, batch, parameter and MRP
        ' flags do not change the column layout.
        If ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" And ReportFilters(11) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else : MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        ' Qty is always present, so its index is 3, 4 or 5 depending on flags 7 and 5. That index
        ' is also the slot in Throw_Total_Footer used for the quantity total.
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
        ' Price and Amount are added together. Every filler row below adds two extra blank cells
        ' when flag 6 is "Y", to stay aligned with these columns.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Party Order No.", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Party Order Date", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Desc. Of Goods", 100, HorizontalAlignment.Right)
        End If
        ' Optional-field columns: a named series shows only the captions its configuration
        ' defines, in order. All series shows twenty generic headings, because no single series
        ' configuration applies.
        If ReportFilters(14) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If Opt1 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If Opt2 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If Opt3 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If Opt4 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If Opt5 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If Opt6 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If Opt7 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If Opt8 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If Opt9 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If Opt10 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If Opt11 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If Opt12 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If Opt13 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If Opt14 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If Opt15 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If Opt16 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If Opt17 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If Opt18 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If Opt19 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If Opt20 = True Then MastList.Columns.Add(MasterOptionalFieldTermDispatchChargeTerm.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
            Else
                MastList.Columns.Add("Op1", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op2", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op3", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op4", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op5", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op6", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op7", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op8", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op9", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op10", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op11", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op12", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op13", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op14", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op15", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op16", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op17", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op18", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op19", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Op20", 100, HorizontalAlignment.Right)
            End If
        End If
        ' Details view is needed for columns and subitems to show. MultiSelect allows several rows
        ' to be selected at once.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        GridCaption("PurcList", MastList)

        ' t1 has 91 cells (0 to 90). The widest item row uses at most 33 cells: 3 fixed, 2
        ' optional, item, qty, unit, 2 price cells, 3 order cells and 20 optional fields. The
        ' unused cells stay "" and still become subitems.
        ReDim t1(90)
        ' EntryNo is the voucher count from the query below and MainNo is the running number of
        ' voucher groups written so far. Both are placed in every live row's Tag.
        Dim EntryNo As Long = 0
        Dim MainNo As Long = 0
        Dim tmpSql, tmpStr As String

        Dim rsVchRegister As ADODB.Recordset
        Dim SQryRegister As String

        ' The count query unions distinct vchcodes that have line rows (trantype=1, vchtype 2)
        ' with distinct vchcodes of cancelled headers. Both halves use the same series and date
        ' filters, then the outer query counts the combined rows.
        SQry = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1 " & _
        " and vchtype=" & 2 & " "
        If ReportFilters(0) = "--All Series--" Then
            If Company.GeneralDetails.EnableTagSeriesGroup Then
                SQry = SQry & " and seriescode in (" & strBatch & ") "
            End If
        Else
            SQry = SQry & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
        End If

        ' FormatedDate renders each filter date for SQL; >= and <= make both ends of the range
        ' inclusive.
        SQry = SQry & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "
        SQry = SQry & "  group by vchcode "
        SQry = SQry & " union all "
        ' The second half reads cancelled headers from tran1 directly, so the count covers
        ' cancelled vouchers whether or not the cancelled filter is on.
        SQry = SQry & " select vchcode from tran1 where vchtype=" & 2 & " and cancelled<>0"
        If ReportFilters(0) = "--All Series--" Then
            If Company.GeneralDetails.EnableTagSeriesGroup Then
                SQry = SQry & " and seriescode in (" & strBatch & ") "
            End If
        Else
            SQry = SQry & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
        End If

        SQry = SQry & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "
        SQry = SQry & "  group by vchcode ) as v  "

        rsVchRegister = New ADODB.Recordset
        ' A count query returns one row, so the guard only protects against an empty result;
        ' EntryNo otherwise stays 0.
        rsVchRegister = RsCompany.RunSqlQueryReturn(SQry, 1)
        If rsVchRegister.RecordCount > 0 Then
            EntryNo = rsVchRegister.Fields("entryno").Value
        End If

        ' Main query: one row per voucher line from tran2. Correlated subqueries fetch the
        ' header's cancelled flag, the party name (column named by filter 3, from party code v80),
        ' the item name (column named by filter 4) and the item's unit code (item master v1). They
        ' also fetch the material centre name from mastercode2, the party's t10 as gstno, and
        ' order number, date and description from the tran1 header. Qty, price and amount come
        ' from v1, v43 and v151.
        SQryRegister = " select * from(" & _
           "select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,  " & _
           " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName," & _
           " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName " & _
           ",(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit," & _
           " (select name from master1 where code in (tran2.mastercode2)) as MC," & _
           "   (select t10 from master1 where code = tran2.v80) as gstno," & _
           " v1  as qty , v43 as price,v151  as amount," & _
           "   (select purcbillno from tran1 as t where t.vchcode=tran2.vchcode) as ordernumber," & _
           " (select purcbilldate from tran1 as t where t.vchcode=tran2.vchcode) as orderdate," & _
           " (select PurcDesofGoods from tran1 as t where t.vchcode=tran2.vchcode) as desgoods" & _
           " from tran2 " & _
           " where trantype=1 and vchtype=2 "
        ' The same series restriction as in the count query, so both queries see the same set of
        ' vouchers.
        If ReportFilters(0) = "--All Series--" Then
            If Company.GeneralDetails.EnableTagSeriesGroup Then
                SQryRegister = SQryRegister & " and seriescode in (" & strBatch & ") "
            End If
        Else
            SQryRegister = SQryRegister & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
        End If

        SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "

        ' With the cancelled filter on, cancelled voucher headers are appended as rows of their
        ' own. They have cancel fixed at 1, srno and mastercode1 0, and zero quantities and
        ' amounts.
        If ReportFilters(12) = "Y" Then
            SQryRegister = SQryRegister & " union all "
            ' UNION ALL matches columns by position, so this list must keep the first branch's
            ' order. The purcbillno, purcbilldate and PurcDesofGoods values arrive under the first
            ' branch's names ordernumber, orderdate and desgoods. The party here comes from
            ' tran1.v1 and the material centre from tran1.v2.
            SQryRegister = SQryRegister & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,1 as cancel,   " & _
               " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName," & _
               " '0' as itemName " & _
               ",0 as unit," & _
               " (select name from master1 where code=tran1.v2) as MC," & _
               "   (select t10 from master1 where code = tran1.v1) as gstno," & _
               " 0 as qty , 0 as price,0  as amount,purcbillno,purcbilldate,PurcDesofGoods" & _
               " from tran1 " & _
               " where vchtype=" & 2 & " and cancelled<>0 "
            If ReportFilters(0) = "--All Series--" Then
                If Company.GeneralDetails.EnableTagSeriesGroup Then
                    SQryRegister = SQryRegister & " and seriescode in (" & strBatch & ") "
                End If
            Else
                SQryRegister = SQryRegister & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 2) & "  "
            End If

            SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "
        End If

        ' Sorting by date, then voucher number and code, keeps every voucher's lines together,
        ' which the Dlvno comparison in the loop depends on. srno orders the lines within a
        ' voucher; header rows from the cancelled branch carry srno 0.
        SQryRegister = SQryRegister & "  ) as v order by dated,vchno,vchcode,srno "
        RsFilter = New ADODB.Recordset
        ' The recordset's RecordCount is used as the denominator for progress, so it is read on
        ' every iteration.
        RsFilter = RsCompany.RunSqlQueryReturn(SQryRegister, 1)

        tmpStr = ""


        ' The shared helper prepares the header and footer labels and receives the totals array;
        ' the two header labels are then overwritten with this report's series and period.
        grid_report_header_and_footer_lables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' Example: a range from 1 to 31 March in an AD company shows "From : 01-03-yyyy To :
        ' 31-03-yyyy"; a BS company shows both dates through GetNepaliDate instead.
        If AppGlobals.Comp_CompanyDateType = DTypeBS Then
            Lbl_Header5.Text = "From : " & GetNepaliDate(ReportFilters(1)) & " To : " & GetNepaliDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' Starting at 1 makes the first row report a non-zero share and the last row exactly 100.
        PStatusCount = 1
        ' Each pass handles one row of the main query. A live line produces an item row and any
        ' detail rows. A cancelled row produces at most one "Cancelled" row.
        Do While RsFilter.EOF <> True
            ' AppGlobals.reportAbort is set True at both exits of this method. The caller must reset
            ' it to False before a new load, or the loop stops at the first row. Leaving here
            ' skips hiding the progress bar and setting tmpentercnt.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If


            ' Example: the 3rd of 12 rows gives (3 / 12) * 100 = 25. An empty recordset never
            ' enters the loop, so the division never sees a zero count.
            PrgressBar.Value = (PStatusCount / RsFilter.RecordCount) * 100
            PStatusCount = PStatusCount + 1
            ' Every cell is blanked before each row, so values from the previous row or its detail
            ' rows cannot leak into this one.
            t1(0) = "" : t1(1) = "" : t1(2) = "" : t1(3) = "" : t1(4) = "" : t1(5) = ""
            t1(6) = "" : t1(7) = "" : t1(8) = "" : t1(9) = ""
            For k As Integer = 10 To UBound(t1) : t1(k) = "" : Next
            i = 0
            ' A null cancel value, such as a line whose header row is missing, is treated like a
            ' cancelled voucher and is handled by the cancelled branch.
            Dim Cancel As Integer = 1
            If Not IsDBNull(RsFilter.Fields("cancel").Value) Then Cancel = RsFilter.Fields("cancel").Value
            ' Only header-live lines (cancel = 0) are listed as purchases and added to totals.
            If Cancel = 0 Then

                ' First line of a new voucher: the date, number, party and optional tax and
                ' material-centre cells are filled and MainNo advances. Later lines of the same
                ' voucher leave these blank.
                If Dlvno <> RsFilter.Fields("vchcode").Value Then

                    MainNo = MainNo + 1

                    If AppGlobals.Comp_CompanyDateType = DTypeBS Then
                        t1(0) = GetNepaliDate(RsFilter.Fields("dated").Value)
                    Else
                        t1(0) = VB.Format(RsFilter.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' Trim strips padding from the voucher number text before display.
                    t1(1) = Trim(RsFilter.Fields("vchno").Value)

                    If Not IsDBNull(RsFilter.Fields("partyName").Value) Then
                        t1(2) = RsFilter.Fields("partyName").Value
                    Else : t1(2) = ""
                    End If

                    ' From here i is the next cell to fill and must step through the same columns,
                    ' in the same order, as the column list built above.
                    i = 3
                    ' A null tax number still takes a cell, as "", so the following columns do not
                    ' shift left.
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(RsFilter.Fields("gstno").Value) Then
                            t1(i) = RsFilter.Fields("gstno").Value
                            i = i + 1
                        Else
                            t1(i) = ""
                            i = i + 1
                        End If
                    End If
                    If ReportFilters(5) = "Y" Then
                        If Not IsDBNull(RsFilter.Fields("MC").Value) Then t1(i) = RsFilter.Fields("MC").Value Else t1(i) = ""
                        i = i + 1
                    End If

                Else

                    ' Continuation line: the three fixed cells stay empty. The optional tax and
                    ' material-centre cells get a single space only to keep i advancing in step
                    ' with the columns.
                    t1(0) = ""
                    t1(1) = ""
                    t1(2) = ""
                    i = 3
                    If ReportFilters(7) = "Y" Then
                        t1(i) = " "
                        i = i + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        t1(i) = " "
                        i = i + 1
                    End If
                End If
                ' Updated after the comparison, so the next row is compared against this voucher.
                Dlvno = RsFilter.Fields("vchcode").Value
                ' The item cell index is 3 plus one for each of flags 7 and 5 that is "Y".
                If Not IsDBNull(RsFilter.Fields("itemName").Value) Then t1(i) = RsFilter.Fields("itemName").Value Else t1(i) = ""
                i = i + 1
                ' The qty cell is formatted with the inventory quantity decimals, while the footer
                ' total below is rounded to 2 places.
                t1(i) = FormatField(RsFilter.Fields("qty").Value, DecimalSettings.QtyDecimal)
                ' A blank footer slot is seeded with 0 so CDbl does not fail on the first
                ' addition.
                If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                ' Example: a running total of 10.5 plus a line qty of 2.25 stores
                ' ToRoundVal(12.75, 2) in the slot at the qty column index. Rounding happens at
                ' every step, not just once at the end.
                Throw_Total_Footer(i) = ToRoundVal(CDbl(Throw_Total_Footer(i)) + CDbl(RsFilter.Fields("qty").Value), 2)
                i = i + 1
                ' The unit field holds a master code, which MasterCode2Name turns into a display
                ' name.
                If Not IsDBNull(RsFilter.Fields("unit").Value) Then
                    t1(i) = MasterData.MasterCode2Name(RsFilter.Fields("unit").Value)
                Else : t1(i) = ""
                End If
                i = i + 1
                If ReportFilters(6) = "Y" Then
                    ' Price is rounded to the item-price decimals and amount to the currency
                    ' decimals; only amount is added to a footer total, at its own column index.
                    t1(i) = ToRoundVal(RsFilter.Fields("price").Value, DecimalSettings.ItemPriceDecimal)
                    i = i + 1
                    t1(i) = ToRoundVal(RsFilter.Fields("amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)

                    If Len(Trim(Throw_Total_Footer(i))) = 0 Then Throw_Total_Footer(i) = 0
                    Throw_Total_Footer(i) = ToRoundVal(CDbl(Throw_Total_Footer(i)) + CDbl(RsFilter.Fields("amount").Value), 2)
                    i = i + 1
                End If
                ' Order number, date and description come from the voucher header, so every line
                ' of a voucher repeats them.
                If ReportFilters(13) = "Y" Then
                    t1(i) = RsFilter.Fields("ordernumber").Value
                    i = i + 1
                    t1(i) = RsFilter.Fields("orderdate").Value
                    i = i + 1
                    t1(i) = RsFilter.Fields("desgoods").Value
                    i = i + 1
                End If
                If ReportFilters(14) = "Y" Then
                    ' The optional-field values are looked up for each line using the line's
                    ' vchcode, so a voucher with several lines reads vchotherinfo once for each
                    ' line.
                    tmpSql = "select * from vchotherinfo where vchcode=" & RsFilter.Fields("vchcode").Value & ""
                    Dim rsTmp As New ADODB.Recordset
                    rsTmp = RsCompany.RunSqlQueryReturn(tmpSql, 1)
                    ' With no vchotherinfo row the twenty cells stay "" from the reset. With a
                    ' row, op1 to op20 are always written, whatever the number of optional-field
                    ' columns added above.
                    If rsTmp.RecordCount > 0 Then
                        t1(i) = rsTmp.Fields("op1").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op2").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op3").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op4").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op5").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op6").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op7").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op8").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op9").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op10").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op11").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op12").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op13").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op14").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op15").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op16").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op17").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op18").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op19").Value
                        i = i + 1
                        t1(i) = rsTmp.Fields("op20").Value
                        i = i + 1
                    End If
                End If
                ' The first array element becomes the item text and the rest become subitems, one
                ' per column in order.
                Lst = New ListViewItem(t1)

                ' The Tag packs vchcode, series code, voucher type 2, this voucher's group number
                ' and the total voucher count, separated and ended by semicolons. Only live item
                ' rows get a Tag; caption and detail rows do not.
                Lst.Tag = RsFilter.Fields("Vchcode").Value & ";" & RsFilter.Fields("SeriesCode").Value & ";" & 2 & ";" & MainNo & ";" & EntryNo & ";"
                MastList.Items.Add(Lst)
                ' Cleared so each detail row built below starts from empty cells.
                For k As Integer = 0 To UBound(t1) : t1(k) = "" : Next

                ' Serial numbers are read for this line's item and voucher within the date range.
                ' Because the match is on item code, an item repeated on two lines of one voucher
                ' shows the same serial rows under both lines.
                If ReportFilters(8) = "Y" Then
                    SQryRegister = "select serialno,vchtype,mainqty,v3 from itemserialnumer " & _
                                                 "where itemcode=" & RsFilter.Fields("mastercode1").Value & " and vchtype=" & 2 & _
                                                 " and vchcode=" & RsFilter.Fields("vchcode").Value & ""

                    SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "
                    Dim Rsdet As New ADODB.Recordset
                    Rsdet = RsCompany.RunSqlQueryReturn(SQryRegister, 1)

                    ' The green caption row is added only when rows exist. Its text sits in the
                    ' item-name column because the same blank and placeholder cells are filled
                    ' first.
                    If Rsdet.RecordCount > 0 Then
                        t1(0) = "" : t1(1) = "" : t1(2) = ""
                        i = 3
                        If ReportFilters(7) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If

                        t1(i) = "***** serial no. wise details *****"
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        If ReportFilters(6) = "Y" Then
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                        End If
                        Lst = New ListViewItem(t1)
                        Lst.ForeColor = Color.Green
                        MastList.Items.Add(Lst)
                    End If
                    Do While Rsdet.EOF <> True
                        ' Detail rows are shown only for entries whose vchtype is non-zero.
                        If Rsdet.Fields("vchtype").Value <> 0 Then
                            t1(0) = "" : t1(1) = "" : t1(2) = ""
                            i = 3
                            If ReportFilters(7) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            ' Negative quantities are multiplied by -1 for display, so the sign is
                            ' not shown. For example, mainqty -3 appears as 3, and v3 is flipped
                            ' the same way.
                            If Rsdet.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    ' The serial number, quantity and v3 share one cell, each pair
                                    ' separated by a space, five spaces and a space; v3 is
                                    ' included only when the price columns are on.
                                    t1(i) = Rsdet.Fields("serialno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    t1(i) = Rsdet.Fields("serialno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = Rsdet.Fields("serialno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    t1(i) = Rsdet.Fields("serialno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                            If ReportFilters(6) = "Y" Then
                                t1(i) = ""
                                i = i + 1
                                t1(i) = ""
                                i = i + 1
                            End If
                            Lst = New ListViewItem(t1)
                            Lst.ForeColor = Color.Chocolate
                            MastList.Items.Add(Lst)
                        End If
                        Rsdet.MoveNext()
                    Loop

                End If
                ' Batch details follow the serial pattern but match the item through the
                ' batchdetails column mastercode2.
                If ReportFilters(9) = "Y" Then
                    SQryRegister = "select batchno,vchtype,mainqty,v3 from batchdetails " & _
                                                "where mastercode2=" & RsFilter.Fields("mastercode1").Value & " and vchtype=" & 2 & _
                                                " and vchcode=" & RsFilter.Fields("vchcode").Value & " "

                    SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "

                    Dim Rsdet As New ADODB.Recordset
                    Rsdet = RsCompany.RunSqlQueryReturn(SQryRegister, 1)
                    If Rsdet.RecordCount > 0 Then
                        t1(0) = "" : t1(1) = "" : t1(2) = ""
                        i = 3
                        If ReportFilters(7) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If
                        t1(i) = "***** Batch no. wise details *****"
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        If ReportFilters(6) = "Y" Then
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                        End If
                        Lst = New ListViewItem(t1)
                        Lst.ForeColor = Color.Green
                        MastList.Items.Add(Lst)
                    End If
                    Do While Rsdet.EOF <> True
                        If Rsdet.Fields("vchtype").Value <> 0 Then
                            t1(0) = "" : t1(1) = "" : t1(2) = ""
                            i = 3
                            If ReportFilters(7) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If Rsdet.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = Rsdet.Fields("batchno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    t1(i) = Rsdet.Fields("batchno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = Rsdet.Fields("batchno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    t1(i) = Rsdet.Fields("batchno").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                            If ReportFilters(6) = "Y" Then
                                t1(i) = ""
                                i = i + 1
                                t1(i) = ""
                                i = i + 1
                            End If
                            Lst = New ListViewItem(t1)
                            Lst.ForeColor = Color.Chocolate
                            MastList.Items.Add(Lst)
                        End If
                        Rsdet.MoveNext()
                    Loop

                End If
                ' Parameter details: the item's parent group decides which parameterconfig rows
                ' apply. Each config row gives the parameter count and the captions p1 to p5.
                If ReportFilters(10) = "Y" Then
                    Dim tmpName As String
                    Dim strTmp12
                    Dim ItemGrp As MasterConfig.udtMasterItemGrp
                    ItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(RsFilter.Fields("mastercode1").Value))
                    ' When the group's ParameterConfigType is 0, the config lookup uses
                    ' itemgrpcode -1 instead of the item's parent group.
                    If ItemGrp.ParameterConfigType = 0 Then
                        tmpName = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        tmpName = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & RsFilter.Fields("mastercode1").Value & ")"
                    End If
                    Dim Rsdet1 As New ADODB.Recordset
                    Rsdet1 = RsCompany.RunSqlQueryReturn(tmpName, 1)
                    ' One caption row and one block of detail rows is written for each matching
                    ' config row, so several config rows repeat the item's parameter details.
                    Do While Rsdet1.EOF <> True

                        ' Only cells 0 to 8 are cleared here; higher cells keep whatever the
                        ' previous row left.
                        t1(0) = "" : t1(1) = "" : t1(2) = "" : t1(3) = "" : t1(4) = ""
                        t1(5) = "" : t1(6) = "" : t1(7) = "" : t1(8) = ""
                        ' numberofparameter (1 to 5) decides how many P labels each detail line
                        ' shows; any other value writes no parameter text and does not advance i.
                        strTmp12 = Rsdet1.Fields("numberofparameter").Value
                        ' munit is the name of the unit master referenced by the item's v1, shown
                        ' after each quantity.
                        SQryRegister = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & RsFilter.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & RsFilter.Fields("mastercode1").Value & ""

                        SQryRegister = SQryRegister & " and vchcode=" & RsFilter.Fields("Vchcode").Value & " and vchtype=" & 2 & ""
                        SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "

                        Dim RsPdet As New ADODB.Recordset
                        RsPdet = RsCompany.RunSqlQueryReturn(SQryRegister, 1)
                        ' The caption row and the detail loop both sit inside this check, so a
                        ' config row with no matching detail rows adds nothing.
                        If RsPdet.RecordCount > 0 Then
                            t1(0) = "" : t1(1) = "" : t1(2) = ""
                            i = 3
                            If ReportFilters(7) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            t1(i) = "***** Parameters wise details *****"
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                            If ReportFilters(6) = "Y" Then
                                t1(i) = ""
                                i = i + 1
                                t1(i) = ""
                                i = i + 1
                            End If
                            Lst = New ListViewItem(t1)
                            Lst.ForeColor = Color.Green
                            MastList.Items.Add(Lst)
                            Do While RsPdet.EOF <> True

                                t1(0) = "" : t1(1) = "" : t1(2) = ""
                                i = 3
                                If ReportFilters(7) = "Y" Then
                                    t1(i) = " "
                                    i = i + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    t1(i) = " "
                                    i = i + 1
                                End If
                                If RsPdet.Fields("mainqty").Value >= 0 Then
                                    ' Example with a count of 2: the cell reads "P1(<p1 caption>)
                                    ' : <para1 name> , P2(<p2 caption>) : <para2 name> , Qty :
                                    ' <qty>(<unit>)". Each para code is turned into a name through
                                    ' MasterParameterCode2Name.
                                    If strTmp12 = 1 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 2 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 3 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 4 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , P4(" & Rsdet1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para4").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 5 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , P4(" & Rsdet1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para4").Value) & " , P5(" & Rsdet1.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para5").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    End If
                                Else
                                    If strTmp12 = 1 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value * -1, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 2 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value * -1, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 3 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value * -1, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 4 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , P4(" & Rsdet1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para4").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value * -1, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    ElseIf strTmp12 = 5 Then
                                        t1(i) = "P1(" & Rsdet1.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para1").Value) & " , P2(" & Rsdet1.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para2").Value) & " , P3(" & Rsdet1.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para3").Value) & " , P4(" & Rsdet1.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para4").Value) & " , P5(" & Rsdet1.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(RsPdet.Fields("para5").Value) & " , Qty : " & ToRoundVal(RsPdet.Fields("mainqty").Value * -1, 2) & "(" & RsPdet.Fields("munit").Value & ")"
                                        i = i + 1
                                    End If
                                End If

                                t1(i) = ""
                                i = i + 1
                                t1(i) = ""
                                i = i + 1
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = ""
                                    i = i + 1
                                    t1(i) = ""
                                    i = i + 1
                                End If
                                Lst = New ListViewItem(t1)
                                Lst.ForeColor = Color.Chocolate
                                MastList.Items.Add(Lst)
                                RsPdet.MoveNext()
                            Loop
                        End If
                        Rsdet1.MoveNext()
                    Loop

                End If

                ' MRP details follow the serial pattern, with each entry's text prefixed by
                ' "MRP:".
                If ReportFilters(11) = "Y" Then

                    SQryRegister = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails " & _
                                                "where itemcode=" & RsFilter.Fields("mastercode1").Value & " and vchtype=" & 2 & _
                                                " and vchcode=" & RsFilter.Fields("vchcode").Value & ""

                    SQryRegister = SQryRegister & " and dated >= " & FormatedDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatedDate(CDate(ReportFilters(2)), 0, False) & " "

                    Dim Rsdet As New ADODB.Recordset
                    Rsdet = RsCompany.RunSqlQueryReturn(SQryRegister, 1)
                    If Rsdet.RecordCount > 0 Then
                        t1(0) = "" : t1(1) = "" : t1(2) = ""
                        i = 3
                        If ReportFilters(7) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            t1(i) = " "
                            i = i + 1
                        End If
                        t1(i) = "***** MRP wise details *****"
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                        If ReportFilters(6) = "Y" Then
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                        End If
                        Lst = New ListViewItem(t1)
                        Lst.ForeColor = Color.Green
                        MastList.Items.Add(Lst)
                    End If
                    Do While Rsdet.EOF <> True
                        If Rsdet.Fields("vchtype").Value <> 0 Then
                            t1(0) = "" : t1(1) = "" : t1(2) = ""
                            i = 3
                            If ReportFilters(7) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                t1(i) = " "
                                i = i + 1
                            End If
                            If Rsdet.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = "MRP:" & Rsdet.Fields("mrp").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value, 2)
                                    i = i + 1
                                Else
                                    t1(i) = "MRP:" & Rsdet.Fields("mrp").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value, 2)
                                    i = i + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    t1(i) = "MRP:" & Rsdet.Fields("mrp").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("v3").Value * -1, 2)
                                    i = i + 1
                                Else
                                    t1(i) = "MRP:" & Rsdet.Fields("mrp").Value & " " & Space(5) & " " & ToRoundVal(Rsdet.Fields("mainqty").Value * -1, 2)
                                    i = i + 1
                                End If
                            End If
                            t1(i) = ""
                            i = i + 1
                            t1(i) = ""
                            i = i + 1
                            If ReportFilters(6) = "Y" Then
                                t1(i) = ""
                                i = i + 1
                                t1(i) = ""
                                i = i + 1
                            End If
                            Lst = New ListViewItem(t1)
                            Lst.ForeColor = Color.Chocolate
                            MastList.Items.Add(Lst)
                        End If
                        Rsdet.MoveNext()
                    Loop
                End If
            Else


                ' Cancelled rows are shown only when filter 12 is "Y". They do not advance MainNo,
                ' update Dlvno, get a Tag or add to footer totals.
                If ReportFilters(12) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = DTypeBS Then
                        t1(0) = GetNepaliDate(RsFilter.Fields("dated").Value)
                    Else
                        t1(0) = VB.Format(RsFilter.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    t1(1) = Trim(RsFilter.Fields("vchno").Value)
                    ' "Cancelled" takes the party-name column in place of a party.
                    t1(2) = "Cancelled"
                    ' Five blank cells follow from index 3, plus two for price and amount,
                    ' whatever the tax and material-centre flags are.
                    i = 3
                    t1(i) = ""
                    i = i + 1
                    t1(i) = ""
                    i = i + 1
                    t1(i) = ""
                    i = i + 1
                    t1(i) = ""
                    i = i + 1
                    t1(i) = ""
                    i = i + 1
                    If ReportFilters(6) = "Y" Then
                        t1(i) = ""
                        i = i + 1
                        t1(i) = ""
                        i = i + 1
                    End If
                    ' Chocolate marks the cancelled row, the same colour as the detail rows.
                    Lst = New ListViewItem(t1)
                    Lst.ForeColor = Color.Chocolate
                    MastList.Items.Add(Lst)
                End If

            End If
            ' The cursor advances on every path, including cancelled rows that are skipped when
            ' filter 12 is off.
            RsFilter.MoveNext()
        Loop
        ' The same finishing steps as the skip path at the top, so the caller sees identical flags
        ' whether the list was rebuilt or left alone.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
