' Builds a voucher list report for one voucher type into a details-view ListView. It maps the
' report ID to a voucher type, builds the columns from the filter flags, then runs a count query
' and one large UNION ALL query over tran2 lines and tran1 headers. It then walks the ordered rows
' and adds one list item per line. Each cell index is also a column index, so the column setup and
' the loop that fills DisplayValue must follow the same order. Per line it may run extra queries
' and add optional-field, serial, batch, parameter and MRP rows under the line. Quantity and
' amount totals go into the caller's footer array by column index. The caller's reload flag and
' the shared abort flags decide whether a call rebuilds the list at all.
Imports ADODB
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--"; 1 and 2 are the
    ''' from and to dates; 3 and 4 are master1 column names pasted into the SQL for party and item
    ''' text. 5 is the material centre column, 6 prices and amount, 7 the GST/TIN column, 8 to 11
    ''' the serial, batch, parameter and MRP rows, 12 cancelled vouchers, 13 optional fields, 14
    ''' narration, 15 unapproved vouchers plus marker column, 16 the quantity mode and 17 vouchers
    ''' without lines. 18 picks the amount source. Flags are compared with exact "Y"/"N" text.
    ''' </summary>
    Sub loadInvReportList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef ReportID As String)
        ' The configuration service is used only when a single series is chosen, to load that
        ' series' settings, including the optional-field count and captions, into the class-level
        ' VoucherSeriesConfig.
        Dim ObjVoucherSeriesConfigService As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        ' MasterService converts between names and codes: series name to code (per voucher type),
        ' optional-field and parameter codes to names, and item code to its parent group code.
        Dim MasterService As GALRAZO.MasterService = AppGlobals.MasterData
        ' Master1 here is the user-rights structure from AppGlobals, not the master1 table used in
        ' the SQL text. Its GeneralDetails decides whether an "all series" report is narrowed to a
        ' tag series group.
        Dim Master1 As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' CalcConfig supplies the inventory rules: AltUnit and SubUnit decide whether "All"
        ' quantity mode adds the alternate and sub groups, and QtyDecimal and ItemPriceDecimal set
        ' how quantities and prices are formatted.
        Dim CalcConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' ObjCurrencyType only supplies CurrencyDecimalPlace, which is used to format the Amount
        ' cell.
        Dim ObjCurrencyType As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' The company date type is compared with this AD constant in the header and in every row
        ' to choose between ConvertorHijritoGregorian and plain dd-MM-yyyy formatting.
        Const ForienDateType As String = CompanyDateTypeAD
        ' ReportStatus counts processed rows for the progress bar and starts at 1 just before the
        ' loop.
        Dim ReportStatus As Long

        ' When the refresh box is ticked and the caller's ReportReload is already True from an
        ' earlier build, the list is left as it is. Both shared flags are set, the progress bar is
        ' hidden and DoEvents lets pending window messages run before the return. ReportReload
        ' only turns True further down, so the first call with the box ticked still builds the
        ' report. The caller has to set it back to False to force another build.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub

        End If

        ' vchtype selects the voucher type used in every query below. The ten If lines test
        ' distinct literal IDs, so at most one matches. An ID outside the list leaves vchtype at
        ' 0: every query then filters on vchtype = 0, and the heading label below keeps its
        ' previous text.
        Dim vchtype As Long = 0

        If ReportID = "SalesList" Then vchtype = 9
        If ReportID = "SalesRetList" Then vchtype = 3
        If ReportID = "SaleQuotationList" Then vchtype = 26
        If ReportID = "SaleOrderList" Then vchtype = 12
        If ReportID = "MatIssueList" Then vchtype = 11
        If ReportID = "PurchQuotationList" Then vchtype = 27
        If ReportID = "PurchOrderList" Then vchtype = 13
        If ReportID = "MatRetList" Then vchtype = 4
        If ReportID = "PurcList" Then vchtype = 2
        If ReportID = "PurchReturnList" Then vchtype = 10

        ' There are twenty flags, one per optional-field slot. They start False and are set only
        ' when a single series is chosen. They are read only when the optional-field column
        ' headers are built for that series.
        Dim optFields1 As Boolean, optFields2 As Boolean, optFields3 As Boolean, optFields4 As Boolean
        Dim optFields5 As Boolean, optFields6 As Boolean, optFields7 As Boolean, optFields8 As Boolean
        Dim optFields9 As Boolean, optFields10 As Boolean, optFields11 As Boolean, optFields12 As Boolean
        Dim optFields13 As Boolean, optFields14 As Boolean, optFields15 As Boolean, optFields16 As Boolean
        Dim optFields17 As Boolean, optFields18 As Boolean, optFields19 As Boolean, optFields20 As Boolean
        ' Assigning the number -1 to a String stores the text "-1". SeriesList is pasted unquoted
        ' into "seriescode in (...)" in every query when all series are shown with tag series
        ' groups on. So when the lookup finds no row, those conditions read seriescode in (-1).
        Dim SeriesList As String = -1
        ' The tag series group lookup runs only when user rights enable it. Every later use of
        ' SeriesList checks the same flag, so when it is off, the "-1" default never reaches a
        ' query.
        If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim tmpSeriesName As Recordset = New ADODB.Recordset
            tmpSeriesName.CursorLocation = CursorLocationEnum.adUseClient
            Dim tmpSql As String
            ' This reads p1 of the first master1 row with mastertype 51 whose code is the
            ' configured tag series group. That code is concatenated into the text, so it has to
            ' be numeric for the statement to parse.
            tmpSql = "select top 1 p1 from master1  where mastertype=51 and code =" & Master1.GeneralDetails.TagSeriesGroup & " "
            tmpSeriesName = QueryExecutor.RunSqlQueryReturn(tmpSql, 1)
            ' RecordCount > 0 guards the read when no group row exists; SeriesList then keeps
            ' "-1".
            If tmpSeriesName.RecordCount > 0 Then
                ' p1 is used verbatim as the list inside seriescode in (...), so it has to hold
                ' comma-separated series codes. For example, a p1 of 4,7,9 makes every series
                ' condition read seriescode in (4,7,9).
                SeriesList = tmpSeriesName.Fields("p1").Value
            End If
        End If

        ' A named series loads its configuration into the class-level VoucherSeriesConfig, and the
        ' column setup below reads that object again for the optional-field captions. The series
        ' name is converted with the current vchtype, so the same name is resolved separately for
        ' each voucher type. With "--All Series--", nothing is loaded here.
        If ReportFilters(0) <> "--All Series--" Then
            VoucherSeriesConfig = ObjVoucherSeriesConfigService.LoadVoucherSeriesConfig(MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype), "OptionalWindow", 0)
            ' OptFld N turns on flags 1 to N, so the first N optional-field slots get columns.
            ' Example: OptFld = 3 sets optFields1, optFields2 and optFields3 and leaves 4 to 20
            ' False. A value of 0, a negative value or anything above 20 matches no branch, so
            ' every flag stays False and the series gets no optional-field columns.
            If VoucherSeriesConfig.OptFld = 1 Then
                optFields1 = True
            ElseIf VoucherSeriesConfig.OptFld = 2 Then
                optFields1 = True
                optFields2 = True
            ElseIf VoucherSeriesConfig.OptFld = 3 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
            ElseIf VoucherSeriesConfig.OptFld = 4 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
            ElseIf VoucherSeriesConfig.OptFld = 5 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
            ElseIf VoucherSeriesConfig.OptFld = 6 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
            ElseIf VoucherSeriesConfig.OptFld = 7 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
            ElseIf VoucherSeriesConfig.OptFld = 8 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
            ElseIf VoucherSeriesConfig.OptFld = 9 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
            ElseIf VoucherSeriesConfig.OptFld = 10 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
            ElseIf VoucherSeriesConfig.OptFld = 11 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
            ElseIf VoucherSeriesConfig.OptFld = 12 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
            ElseIf VoucherSeriesConfig.OptFld = 13 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
            ElseIf VoucherSeriesConfig.OptFld = 14 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
            ElseIf VoucherSeriesConfig.OptFld = 15 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
            ElseIf VoucherSeriesConfig.OptFld = 16 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
                optFields16 = True
            ElseIf VoucherSeriesConfig.OptFld = 17 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
                optFields16 = True
                optFields17 = True
            ElseIf VoucherSeriesConfig.OptFld = 18 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
                optFields16 = True
                optFields17 = True
                optFields18 = True
            ElseIf VoucherSeriesConfig.OptFld = 19 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
                optFields16 = True
                optFields17 = True
                optFields18 = True
                optFields19 = True
            ElseIf VoucherSeriesConfig.OptFld = 20 Then
                optFields1 = True
                optFields2 = True
                optFields3 = True
                optFields4 = True
                optFields5 = True
                optFields6 = True
                optFields7 = True
                optFields8 = True
                optFields9 = True
                optFields10 = True
                optFields11 = True
                optFields12 = True
                optFields13 = True
                optFields14 = True
                optFields15 = True
                optFields16 = True
                optFields17 = True
                optFields18 = True
                optFields19 = True
                optFields20 = True
            End If
        End If

        ' From here on the caller's ReportReload is True. The next call with RefreshReport ticked
        ' therefore returns at the top without rebuilding the list.
        ReportReload = True

        ' udtRecordset receives the main list query. The loop below reads it row by row until EOF.
        Dim udtRecordset As Recordset

        ' LastVchCode holds the vchcode of the previous non-cancelled row. The narration logic
        ' compares against it so that the narration row is added only after the first line of each
        ' voucher. -99999 only serves as the start value that the first row is compared with.
        Dim LastVchCode As Long = -99999


        ' These three flags decide which quantity groups appear. They drive the column headers,
        ' the alt and sub columns in the select lists and join chain, and the cell filling in the
        ' loop, so they are settled before any of those.
        Dim AddMainQty As Boolean = False
        Dim AddAltQty As Boolean = False
        Dim AddSubQty As Boolean = False

        Dim tmpptyname As String
        ' ReportFilters(18) picks the tran2 column used as the line amount: t2.v11 for "ITEM
        ' AMOUNT" and t2.v151 for any other value. The chosen name is pasted into the price
        ' expression, the amount column and the GROUP BY of the main query, so all three use the
        ' same source.
        If ReportFilters(18) = "ITEM AMOUNT" Then
            tmpptyname = "t2.v11"
        Else
            tmpptyname = "t2.v151"
        End If

        ' In "All" mode the main quantity is shown, plus the alternate and sub quantities when the
        ' inventory settings enable those units. "Main", "Alternate" and "Sub" each show that one
        ' group only. Any other text leaves all three flags False. Then no quantity, unit or
        ' per-unit price columns appear, and only Amount (when prices are on) follows the item
        ' name.
        If ReportFilters(16) = "All" Then
            AddMainQty = True
            If CalcConfig.AltUnit = True Then AddAltQty = True
            If CalcConfig.SubUnit = True Then AddSubQty = True
        ElseIf ReportFilters(16) = "Main" Then
            AddMainQty = True
        ElseIf ReportFilters(16) = "Alternate" Then
            AddAltQty = True
            AddMainQty = False
        ElseIf ReportFilters(16) = "Sub" Then
            AddSubQty = True
            AddMainQty = False
        End If

        ' Columns are cleared as well as items because the column set depends on the filters and
        ' can change between calls. The Refresh repaints the now-empty control before the new
        ' headers go in.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        ' tmpastheightno keeps the vchcode of the previous non-cancelled row so the loop can tell
        ' a voucher's first line from its later lines. The string converts to the Double
        ' 99999999999.99, which is only the start value the first row is compared with.
        Dim tmpastheightno As Double = "99999999999.99"

        If ReportFilters(15) = "Y" Then
            ' With ReportFilters(15) = "Y", a narrow first column is added. The loop writes "*" in
            ' it for vouchers whose approval status is neither 0 nor 6, and every later cell index
            ' moves right by one.
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If

        ' From here the headers are added in the order the loop fills DisplayValue: date, voucher
        ' number, party, the optional tax-number and material-centre columns, item, the quantity
        ' groups, amount and optional fields. Adding, removing or reordering a column here needs
        ' the same change in the loop, or values land under the wrong headings.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        '100924

        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
        If ReportFilters(7) = "Y" Then
            ' Comp_Country only changes the header text and width; the loop fills this cell from
            ' the same gstno field either way.
            If AppGlobals.Comp_Country <> "India" Then
                MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
            End If
        End If
        ' The material-centre column is filled from the MC alias, which the main query takes from
        ' the master joined on t2.mastercode2.
        If ReportFilters(5) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
        '100924

        If ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" And ReportFilters(11) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If

        ' Each enabled quantity group adds a quantity and a unit column, plus its own Price column
        ' when ReportFilters(6) = "Y". With all three groups and prices on, that is nine columns
        ' in this block.
        If AddMainQty = True Then
            MastList.Columns.Add("Qty (Main)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Main)", 100, HorizontalAlignment.Left)
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If AddAltQty = True Then
            MastList.Columns.Add("Qty (Alt)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Alt)", 100, HorizontalAlignment.Left)
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        If AddSubQty = True Then
            MastList.Columns.Add("Qty (Sub)", 120, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit (Sub)", 100, HorizontalAlignment.Left)
            If ReportFilters(6) = "Y" Then MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
        End If
        ' A single Amount column follows all quantity groups. The footer total of this column sums
        ' the line amounts.
        If ReportFilters(6) = "Y" Then MastList.Columns.Add("Amount", 120, HorizontalAlignment.Right)
        If ReportFilters(13) = "Y" Then
            ' For a single series, only the slots enabled by OptFld get columns, captioned from
            ' the configuration loaded above; slot n uses udtMasterOptionalFld(n - 1). For all
            ' series, the twenty generic columns Op1 to Op20 are added instead.
            If ReportFilters(0) <> "--All Series--" Then
                If optFields1 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If optFields2 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If optFields3 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If optFields4 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If optFields5 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If optFields6 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If optFields7 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If optFields8 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If optFields9 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If optFields10 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If optFields11 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If optFields12 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If optFields13 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If optFields14 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If optFields15 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If optFields16 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If optFields17 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If optFields18 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If optFields19 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If optFields20 = True Then MastList.Columns.Add(VoucherSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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

        ' setColumnsCollection is passed the list only after every column is in place, so it sees
        ' the final column set for this run.
        setColumnsCollection(MastList)
        ' The sub-item cells of each ListViewItem are visible only in Details view; full-row
        ' selection and multi-select let whole voucher rows be picked.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' DisplayValue(36) gives 37 cells, indices 0 to 36. With every option on, the loop fills 1
        ' marker + 3 (date, number, party) + 1 tax number + 1 material centre + 1 item + 9
        ' quantity/unit/price + 1 amount + 20 optional fields = 37 cells. That is exactly the
        ' array size, so adding any new column type needs a larger array.
        Dim DisplayValue(36) As String
        ' RecordCount is filled from the count query, and serialNo counts voucher starts in the
        ' loop. Both are written into the Tag of the rows that carry one.
        Dim RecordCount As Long = 0
        Dim serialNo As Long = 0

        Dim TimeDiff As Double = -9999
        ' The heading comes from the same report IDs as vchtype; an unknown ID leaves the label
        ' text untouched.
        If ReportID = "SaleQuotationList" Then
            LableHading.Text = "Sale Quotation List"
        ElseIf ReportID = "SaleOrderList" Then
            LableHading.Text = "Sale Order List"
        ElseIf ReportID = "SalesList" Then
            LableHading.Text = "Sales List"
        ElseIf ReportID = "SalesRetList" Then
            LableHading.Text = "Sales Return List"
        ElseIf ReportID = "PurchQuotationList" Then
            LableHading.Text = "Purchase Quotation List"
        ElseIf ReportID = "PurchOrderList" Then
            LableHading.Text = "Purchase Order List"
        ElseIf ReportID = "PurcList" Then
            LableHading.Text = "Purchase List"
        ElseIf ReportID = "PurchReturnList" Then
            LableHading.Text = "Purchase Return List"
        ElseIf ReportID = "MatIssueList" Then
            LableHading.Text = "Delivery Note List"
        ElseIf ReportID = "MatRetList" Then
            LableHading.Text = "Material Receipt Note List"
        End If

        ' sSQL is reused for three statements in turn: the count query, the main list query, and
        ' the per-row optional-field query inside the loop.
        Dim sSQL, sSQL2 As String
        Dim UdtRecordSet2 As Recordset

        ' In the count query, the derived table lists the vchcodes of tran2 lines with trantype 1
        ' or 1001 for this voucher type, series and date range. Grouping makes each voucher appear
        ' once in that half, and the outer select counts the result as entryno.
        sSQL = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype in (1,1001) " & _
                " and vchtype=" & vchtype & " "


        ' This series condition is repeated in every query and sub-query below. A named series
        ' restricts to its code. All series restricts to the tag group list only when tag series
        ' groups are on, and otherwise adds no series condition at all.
        If ReportFilters(0) = "--All Series--" Then
            If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sSQL = sSQL & " and seriescode in (" & SeriesList & ") "
            End If
        Else
            ' The name is converted to a code with the report's vchtype each time it is needed, so
            ' the same lookup runs once per query block.
            sSQL = sSQL & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype) & "  "
        End If

        ' Both filter dates go through UFN_GetFyear before being concatenated, so dated is
        ' compared with whatever that function returns. The same conversion appears in every date
        ' condition of this method.
        sSQL = sSQL & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                 "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False)

        ' When unapproved vouchers are excluded, the count is limited to vouchers whose tran1
        ' header has Approvalstatus 0 or 6. These are the statuses the list query keeps and the
        ' loop treats as approved.
        If ReportFilters(15) = "N" Then
            sSQL = sSQL & " and vchcode in (select vchcode from tran1 where (Approvalstatus = 0 or Approvalstatus = 6) and vchtype=" & vchtype & " )  "
        End If

        sSQL = sSQL & "  group by vchcode"

        sSQL = sSQL & " union all "

        ' The second half adds tran1 vouchers with a non-zero cancelled flag, filtered by the same
        ' series, date and approval rules. Counting happens after the union, over both halves
        ' together.
        sSQL = sSQL & " select vchcode from tran1 where vchtype=" & vchtype & " and cancelled<>0"

        If ReportFilters(0) = "--All Series--" Then
            If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sSQL = sSQL & " and seriescode in (" & SeriesList & ") "
            End If
        Else
            sSQL = sSQL & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype) & "  "
        End If

        sSQL = sSQL & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                 "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False)

        If ReportFilters(15) = "N" Then
            sSQL = sSQL & " and (Approvalstatus = 0 or Approvalstatus = 6)  "
        End If

        ' The derived table is aliased v so the outer count(vchcode) can select from it; the
        ' statement returns one row with entryno.
        sSQL = sSQL & "  group by vchcode) as v  "

        UdtRecordSet2 = New ADODB.Recordset
        UdtRecordSet2 = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
        ' RecordCount is set only when a row comes back. Otherwise it stays 0, and each Tag built
        ' below carries 0 as its fifth part.
        If UdtRecordSet2.RecordCount > 0 Then
            RecordCount = UdtRecordSet2.Fields("entryno").Value
        End If

        ' The main query returns one row per voucher line from tran2, joined to its header and to
        ' the item, party, material centre and unit masters. UNION ALL blocks follow for cancelled
        ' vouchers, held vouchers and vouchers without lines. The outer select orders the whole
        ' set.
        sSQL = " select * from("
        ' vchcount is count(t2.vchcode) for each GROUP BY group, that is, the number of tran2 rows
        ' sharing every grouped value. The loop uses vchcount = 1 to choose its narration layout.
        ' ReportFilters(3) is pasted in as a master1 column name, so it has to name a real column.
        sSQL = sSQL & "          select  t2.seriesCode,count(t2.vchcode) as vchcount,t2.dated , t2.vchcode , t2.srno, " & _
                      " t2.vchno ,t2.mastercode1, t1.cancelled as cancel,m2." & ReportFilters(3) & " as partyName"
        ' approval2 is the raw Approvalstatus that the loop tests against 0 and 6.
        ' ReportFilters(4) is pasted in as the item master column shown as the item name.
        sSQL = sSQL & " ,t1.v40 as approval1 , t1.Approvalstatus as approval2,m1." & ReportFilters(4) & " as itemName"

        ' Quantities are selected negated (v145 * -1), and the loop then shows their size. Price
        ' is the amount divided by the size of the quantity, and 0 when either value is 0.
        ' Example: amount 100 with v145 = -4 takes the v145 < 0 branch, 100 / -4 * -1 = 25; amount
        ' 100 with v145 = 4 gives 100 / 4 = 25.
        sSQL = sSQL & " , m4.name as unit,t2.v145 * -1 as qty, " & _
                      " iif(" & tmpptyname & " = 0 or t2.v145 = 0,0,iif(t2.v145 < 0 ,(" & tmpptyname & "/t2.v145 *-1 ),(" & tmpptyname & "/t2.v145 ))) as price "

        ' The alternate group selects its unit name, its negated quantity v146 and t2.v53 as its
        ' price. The union blocks below add matching placeholder columns under the same flag, so
        ' every block keeps the same column count.
        If AddAltQty = True Then
            sSQL = sSQL & " , m5.name as aunit,t2.v146 * -1 as aqty,t2.v53 as aprice"
        End If

        If AddSubQty = True Then
            ' The sub group follows the same pattern with v147 and t2.v54, and is also mirrored in
            ' each union block.
            sSQL = sSQL & " , m6.name as sunit,t2.v147 * -1 as sqty,t2.v54 as sprice"
        End If

        ' gstno here is t10 of the item master m1. The union blocks below instead take t10 of the
        ' master referenced by tran1.v1.
        sSQL = sSQL & " ,m3.name as MC,m1.t10 as gstno," & tmpptyname & " as amount"
        ' Holdvch is 'HoldVch' when tran1.T25 holds that text and '' otherwise. The loop uses it
        ' to tag held voucher numbers.
        sSQL = sSQL & " ,t1.Narration1 as narr1, t1.Narration2 as narr2, iif(t1.T25 = 'HoldVch', t1.T25,'') as Holdvch  "
        sSQL = sSQL & "         from "
        ' Each join closes one parenthesis opened before tran2. The base text opens five, one for
        ' each of the five fixed joins. Each optional alt or sub join adds one opening here and
        ' closes it at its own join, so with both on there are seven openings for seven joins.
        If AddAltQty = True Then sSQL = sSQL & "("
        If AddSubQty = True Then sSQL = sSQL & "("
        sSQL = sSQL & " (((((tran2 as t2"
        ' The party (m2) is found through t2.v80, the material centre (m3) through t2.mastercode2
        ' and the main unit (m4) through t2.v4. Left joins keep a line even when a master row is
        ' missing, leaving those columns null.
        sSQL = sSQL & " left join tran1 as t1 on t1.vchcode =  t2.vchcode)"
        sSQL = sSQL & " left join master1 as m1 on m1.code =  t2.mastercode1)"
        sSQL = sSQL & " left join master1 as m2 on m2.code =  t2.v80)"
        sSQL = sSQL & " left join master1 as m3 on m3.code =  t2.mastercode2)"
        sSQL = sSQL & " left join master1 as m4 on m4.code =  t2.v4)"

        ' The alternate unit master joins on t2.v7 and the sub unit master on t2.v10. Each join is
        ' added only with its group, matching the parenthesis opened above.
        If AddAltQty = True Then sSQL = sSQL & "left join master1 as m5 on m5.code =  t2.v7)"
        If AddSubQty = True Then sSQL = sSQL & "left join master1 as m6 on m6.code =  t2.v10)"
        sSQL = sSQL & "        where "
        ' trantype 1 or 1001 and the report's vchtype select the lines. The approval, series and
        ' date conditions below repeat those of the count query, so both queries pick vouchers by
        ' the same rules.
        sSQL = sSQL & " t2.trantype in (1, 1001)  and t2.vchtype= " & vchtype & " "

        If ReportFilters(15) = "N" Then
            sSQL = sSQL & "and  (t1.Approvalstatus = 0 or t1.Approvalstatus = 6) "
        End If

        If ReportFilters(0) = "--All Series--" Then
            If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sSQL = sSQL & "          and t2.seriescode in (" & SeriesList & ")  "
            End If
        Else
            sSQL = sSQL & "      and t2.seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype)
        End If

        ' BETWEEN includes both ends, which matches the >= and <= used in the count query.
        sSQL = sSQL & "  and t2.dated Between " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                      "  and  " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False)

        ' The filter text that fnMasterFilter builds for the item (m1), party (m2) and
        ' material-centre (m3) aliases is appended here, so the list obeys any master filters set
        ' elsewhere.
        sSQL = sSQL & fnMasterFilter(6, "m1.") & fnMasterFilter(2, "m2.") & fnMasterFilter(11, "m3.")

        ' vchcount is an aggregate, so every non-aggregated column in the select list has to
        ' appear in GROUP BY. t2.mastercode2 and t2.v43 are grouped too, which keeps lines apart
        ' when they differ there.
        sSQL = sSQL & " group by   t2.seriesCode,t2.dated , t2.vchcode , t2.srno, " & _
                      " t2.vchno ,t2.mastercode1,t2.mastercode2,t2.v145 ," & tmpptyname & ",t2.v43   "
        sSQL = sSQL & " ,t1.v40 " & _
                      " , t1.Approvalstatus " & _
                      " , t1.cancelled  " & _
                      " , t1.Narration1" & _
                      " , t1.Narration2" & _
                      " , t1.T25  "

        ' The party and item columns chosen by ReportFilters(3) and (4) are repeated here for the
        ' same reason. The optional alt and sub columns below are added under the same flags as in
        ' the select list.
        sSQL = sSQL & " ,m1.name " & _
                      " ,m1.t10, m1." & ReportFilters(4) & _
                      " , m2." & ReportFilters(3) & _
                      ", m3.name  " & _
                      ", m4.name  "
        If AddAltQty = True Then sSQL = sSQL & " , m5.name,t2.v146 ,t2.v53"
        If AddSubQty = True Then sSQL = sSQL & " , m6.name ,t2.v147,t2.v54"

        ' With ReportFilters(12) = "Y", cancelled vouchers are added as one row each from tran1.
        ' cancel is forced to 1, so the loop sends them to its cancelled branch. Item, quantity,
        ' price and amount are placeholders.
        If ReportFilters(12) = "Y" Then
            sSQL = sSQL & " union all "
            ' This select list mirrors the main one column by column, including the optional alt
            ' and sub triples, because UNION ALL matches columns by position. Any column added to
            ' the main select needs a placeholder here and in the two blocks below.
            sSQL = sSQL & " select SeriesCode ,1 as vchcount ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,1 as cancel,   "

            ' Party, material centre and gstno come from correlated sub-queries on tran1.v1 and
            ' tran1.v2, because these rows have no tran2 line to join through.
            sSQL = sSQL & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
            sSQL = sSQL & " v40 as approval1 , Approvalstatus as approval2, '' as itemName , "
            sSQL = sSQL & " '' as unit, 0 as qty , 0 as price,"
            If AddAltQty = True Then sSQL = sSQL & " '' as aunit, 0 as aqty , 0 as aprice,"
            If AddSubQty = True Then sSQL = sSQL & " '' as sunit, 0 as sqty , 0 as sprice,"

            sSQL = sSQL & " (select name from master1 where code=tran1.v2) as MC,"
            sSQL = sSQL & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            sSQL = sSQL & "0  as amount, '' as narr1, '' as narr2,iif(T25 = 'HoldVch',T25,'') as  Holdvch"
            sSQL = sSQL & " from tran1 "

            sSQL = sSQL & " where vchtype=" & vchtype & " and cancelled<>0"

            If ReportFilters(15) = "N" Then
                sSQL = sSQL & "  and   (Approvalstatus = 0 or Approvalstatus = 6) "
            End If

            If ReportFilters(0) = "--All Series--" Then
                If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                    sSQL = sSQL & " and seriescode in (" & SeriesList & ") "
                End If
            Else
                sSQL = sSQL & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype) & "  "
            End If

            sSQL = sSQL & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                         "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & " "
        End If

        ' Held vouchers, those whose tran1.T25 is 'HoldVch', are always added as one row each,
        ' whatever ReportFilters(12) says. cancel is 1, so they go through the cancelled branch
        ' and reach the list only when cancelled vouchers are shown.
        sSQL = sSQL & " union all "
        sSQL = sSQL & " select SeriesCode ,1 as vchcount ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,1 as cancel,   "

        sSQL = sSQL & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
        sSQL = sSQL & " v40 as approval1 , Approvalstatus as approval2, '' as itemName , "
        sSQL = sSQL & " '' as unit, 0 as qty , 0 as price,"
        If AddAltQty = True Then sSQL = sSQL & " '' as aunit, 0 as aqty , 0 as aprice,"
        If AddSubQty = True Then sSQL = sSQL & " '' as sunit, 0 as sqty , 0 as sprice,"

        sSQL = sSQL & " (select name from master1 where code=tran1.v2) as MC,"
        sSQL = sSQL & "   (select t10 from master1 where code = tran1.v1) as gstno,"
        sSQL = sSQL & "0  as amount, '' as narr1, '' as narr2,iif(T25 = 'HoldVch',T25,'') as  Holdvch"
        sSQL = sSQL & " from tran1 "

        ' The series, date and approval conditions below repeat those of the other blocks, so held
        ' vouchers are limited by the same rules.
        sSQL = sSQL & " where vchtype=" & vchtype & " and T25 = 'HoldVch'"

        If ReportFilters(15) = "N" Then
            sSQL = sSQL & "  and   (Approvalstatus = 0 or Approvalstatus = 6) "
        End If

        If ReportFilters(0) = "--All Series--" Then
            If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sSQL = sSQL & " and seriescode in (" & SeriesList & ") "
            End If
        Else
            sSQL = sSQL & " and seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype) & "  "
        End If

        sSQL = sSQL & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                     "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & " "

        ' ReportFilters(17) = "Y" adds vouchers that have a tran1 header but no tran2 line; the
        ' left join finds nothing, so t2.vchcode is null. Their itemName is the marker text
        ' 'DateMissingNT' and cancel is 0, so they pass through the normal branch, where the loop
        ' colours them red.
        If ReportFilters(17) = "Y" Then
            ' The party name here is read from the master's Name column directly, not from the
            ' column named by ReportFilters(3).
            sSQL = sSQL & "  union all Select t1.SeriesCode ,1 As vchcount ,t1.dated ,t1.vchcode , 0 As srno,t1.vchno As vchno ,0 As mastercode1,0 As cancel,  (select Name from master1 where code=t1.v1)   as "
            sSQL = sSQL & " partyName, t1.v40 As approval1 , t1.Approvalstatus As approval2, 'DateMissingNT' as itemName ,  '' as unit, 0 as qty , 0 as price,"
            If AddAltQty = True Then sSQL = sSQL & " '' as aunit, 0 as aqty , 0 as aprice,"
            If AddSubQty = True Then sSQL = sSQL & " '' as sunit, 0 as sqty , 0 as sprice,"
            ' MC, gstno, narrations and Holdvch are empty placeholders, so these rows show only
            ' date, number, party and the marker text.
            sSQL = sSQL & " '' as MC,'' as "
            sSQL = sSQL & " gstno, 0  As amount, '' as narr1, '' as narr2,'' as  Holdvch from tran1 as t1 left join tran2 as t2 on t2.vchcode = t1.vchcode "
            sSQL = sSQL & " where t2.vchcode Is null And t1.vchtype = " & vchtype & " "
            If ReportFilters(15) = "N" Then
                sSQL = sSQL & "  and   (t1.Approvalstatus = 0 or t1.Approvalstatus = 6) "
            End If
            If ReportFilters(0) = "--All Series--" Then
                If Master1.GeneralDetails.EnableTagSeriesGroup = True Then
                    sSQL = sSQL & " and t1.seriescode in (" & SeriesList & ") "
                End If
            Else
                sSQL = sSQL & " and t1.seriescode = " & MasterService.MasterSeriesName2Code(ReportFilters(0), vchtype) & "  "
            End If
            sSQL = sSQL & " and t1.dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                         "  and t1.dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & " "
        End If

        ' Ordering by date, series, voucher number, vchcode and srno keeps each voucher's lines
        ' together and in line order. The loop relies on this when it fills header cells only on a
        ' voucher's first row and compares each row with the previous vchcode.
        sSQL = sSQL & " ) as v order by dated,SeriesCode,vchno,vchcode,srno "
        udtRecordset = New ADODB.Recordset
        ' The returned recordset's RecordCount is the denominator of the progress bar in the loop.
        udtRecordset = QueryExecutor.RunSqlQueryReturn(sSQL, 1)


        ' This selects the vchcode of every tran1 voucher that has no tran2 line, with no voucher
        ' type, series or date condition.
        sSQL2 = "select t1.vchcode from tran1 as t1 left join tran2 as  t2 on t2.vchcode = t1.vchcode where t2.vchcode is null"
        Dim rstTest As New Recordset
        rstTest = QueryExecutor.RunSqlQueryReturn(sSQL2, 1)

        ' tmpcancel is declared outside the loop, so when a row's cancel is null, the value from
        ' the previous row carries over. It starts at 0.
        Dim tmpcancel As Double = 0

        Dim narration1 As String = ""
        Dim narration2 As String = ""
        Dim narration3 As String = ""

        ' setReportHeaders runs before the series and date texts are assigned, so the assignments
        ' below are the last writes to Lbl_Header4 and Lbl_Header5 in this method.
        setReportHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                         Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' The series line shows the filter text as chosen, including "--All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        If ReportFilters(15) = "Y" Then
            ' The footer note explains the "*" marker and the maroon rows; it is set only when
            ' unapproved vouchers are included.
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        ' When the company date type equals the AD constant, both dates pass through
        ' ConvertorHijritoGregorian. Otherwise they are formatted dd-MM-yyyy, so 5 March shows as
        ' 05-03 followed by the year.
        If AppGlobals.Comp_CompanyDateType = ForienDateType Then
            Lbl_Header5.Text = "From : " & ConvertorHijritoGregorian(CDate(ReportFilters(1))) & " To : " & ConvertorHijritoGregorian(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' ReportStatus starts at 1, so the first row already counts as one processed row in the
        ' progress percentage.
        ReportStatus = 1
        ' BeginUpdate stops the ListView from repainting while items are added. EndUpdate after
        ' the loop is reached both when the rows run out and on the abort Exit Do.
        MastList.BeginUpdate()
        Do While udtRecordset.EOF = False

            ' Every cell is cleared per row: 0 to 20 one by one and the rest in the loop below.
            DisplayValue(0) = ""
            DisplayValue(1) = ""
            DisplayValue(2) = ""
            DisplayValue(3) = ""
            DisplayValue(4) = ""
            DisplayValue(5) = ""
            DisplayValue(6) = ""
            DisplayValue(7) = ""
            DisplayValue(8) = ""
            DisplayValue(9) = ""
            DisplayValue(10) = ""
            DisplayValue(11) = ""
            DisplayValue(12) = ""
            DisplayValue(13) = ""
            DisplayValue(14) = ""
            DisplayValue(15) = ""
            DisplayValue(16) = ""
            DisplayValue(17) = ""
            DisplayValue(18) = ""
            DisplayValue(19) = ""
            DisplayValue(20) = ""
            For ClearIndex As Integer = 21 To UBound(DisplayValue)
                DisplayValue(ClearIndex) = ""
            Next

            narration1 = ""
            narration2 = ""

            ' The loop stops as soon as AppGlobals.reportAbort is True, and this method only ever sets
            ' it to True, at the end and on the early exit. It has to be False on entry or no rows
            ' are added. Rows already added stay in the list, and EndUpdate after the loop still
            ' runs.
            If AppGlobals.reportAbort = True Then Exit Do
            ' Progress is ReportStatus / RecordCount of the result set times 100, so the last row
            ' gives 100. Example with 200 rows: row 1 gives 0.5, row 100 gives 50 and row 200
            ' gives 100. The recordset's own count is used here, not the voucher count from the
            ' count query.
            PrgressBar.Value = (ReportStatus / udtRecordset.RecordCount) * 100
            ReportStatus = ReportStatus + 1
            Dim Record_type As String = ""
            Record_type = ""
            ' Held vouchers get " (Hold) " after their trimmed number, so a voucher number S-12
            ' shows as "S-12 (Hold) ". Record_type is reset for every row.
            If udtRecordset.Fields("Holdvch").Value = "HoldVch" Then Record_type = " (Hold) "

            If IsDBNull(udtRecordset.Fields("cancel").Value) = False Then
                tmpcancel = udtRecordset.Fields("cancel").Value
            End If

            ' Count is the next cell index. It restarts at 0 for each row and advances past every
            ' cell the column setup created, whether or not a value is written.
            Dim Count As Double = 0
            If tmpcancel = 0 Then
                ' With the marker column present, cell 0 gets "*" for approval statuses other than
                ' 0 and 6, and Count moves past the column either way.
                If ReportFilters(15) = "Y" Then
                    If udtRecordset.Fields("approval2").Value <> 0 And udtRecordset.Fields("approval2").Value <> 6 Then
                        DisplayValue(Count) = "*"
                    End If
                    Count = Count + 1
                End If

                ' A vchcode that differs from the previous non-cancelled row starts a new voucher.
                ' serialNo goes up, and the date, number, party and optional tax-number and
                ' material-centre cells are filled. Later lines of the same voucher take the Else
                ' branch and leave those cells blank.
                If tmpastheightno <> udtRecordset.Fields("vchcode").Value Then
                    serialNo = serialNo + 1

                    If AppGlobals.Comp_CompanyDateType = ForienDateType Then
                        DisplayValue(Count) = ConvertorHijritoGregorian(CDate(udtRecordset.Fields("dated").Value))
                    Else
                        ' Row dates follow the same date-type rule as the header range.
                        DisplayValue(Count) = Format(udtRecordset.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    Count = Count + 1

                    DisplayValue(Count) = Trim(udtRecordset.Fields("vchno").Value) & Record_type
                    Count = Count + 1

                    ' A null party, gstno or MC leaves the cell empty, but Count still advances,
                    ' so later cells stay under their headers.
                    If IsDBNull(udtRecordset.Fields("partyName").Value) = False Then
                        DisplayValue(Count) = udtRecordset.Fields("partyName").Value
                    End If
                    Count = Count + 1

                    If ReportFilters(7) = "Y" Then
                        If IsDBNull(udtRecordset.Fields("gstno").Value) = False Then
                            DisplayValue(Count) = udtRecordset.Fields("gstno").Value
                        End If
                        Count = Count + 1
                    End If

                    If ReportFilters(5) = "Y" Then
                        If IsDBNull(udtRecordset.Fields("MC").Value) = False Then
                            DisplayValue(Count) = udtRecordset.Fields("MC").Value
                        End If
                        Count = Count + 1
                    End If
                Else
                    ' A continuation line writes empty text into the three fixed header cells and
                    ' a space into the optional ones. It takes the same number of Count steps as
                    ' the first-line branch.
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1

                    If ReportFilters(7) = "Y" Then
                        DisplayValue(Count) = " "
                        Count = Count + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        DisplayValue(Count) = " "
                        Count = Count + 1
                    End If
                End If

                ' This is updated after both branches, so the next row is compared with this row's
                ' voucher.
                tmpastheightno = udtRecordset.Fields("vchcode").Value

                ' A null item name leaves the cell blank. Union rows carry '' here, and lines from
                ' the DateMissingNT block carry the marker text.
                If IsDBNull(udtRecordset.Fields("itemName").Value) = False Then
                    DisplayValue(Count) = udtRecordset.Fields("itemName").Value
                End If
                Count = Count + 1

                If AddMainQty = True Then

                    ' qty was selected as v145 * -1, so the cell always shows its size. v145 = 5
                    ' gives qty -5, which this branch turns back into 5; v145 = -3 gives qty 3 and
                    ' takes the Else branch. The footer therefore adds up sizes, not signed
                    ' values.
                    If udtRecordset.Fields("qty").Value < 0 Then
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("qty").Value * (-1), CalcConfig.QtyDecimal)
                        ' Throw_Total_Footer uses the same index as the cell. An empty entry is
                        ' first set to 0 so CDbl can read it. The total is stored as text through
                        ' FormatAmount with 2 and read back with CDbl on the next row. Example: an
                        ' empty entry, then lines of 5 and 3, gives 0 + 5 and then 5 + 3 = 8.
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("qty").Value * (-1)), 2)
                    Else
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("qty").Value, CalcConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("qty").Value), 2)
                    End If
                    Count = Count + 1


                    ' A null unit leaves the cell blank; Count still advances.
                    If IsDBNull(udtRecordset.Fields("unit").Value) = False Then
                        DisplayValue(Count) = udtRecordset.Fields("unit").Value
                    End If
                    Count = Count + 1

                    ' Price cells use the item price decimals from the inventory settings. No
                    ' footer total is kept for prices.
                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(udtRecordset.Fields("price").Value) = False Then
                            DisplayValue(Count) = FormatAmount(udtRecordset.Fields("price").Value, CalcConfig.ItemPriceDecimal)
                        End If
                        Count = Count + 1
                    End If
                End If

                ' The alternate group repeats the main group's steps with aqty, aunit and aprice.
                ' Its total goes into the footer entry for its own quantity column.
                If AddAltQty = True Then

                    If udtRecordset.Fields("aqty").Value < 0 Then
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("aqty").Value * (-1), CalcConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("aqty").Value * (-1)), 2)
                    Else
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("aqty").Value, CalcConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("aqty").Value), 2)
                    End If
                    Count = Count + 1

                    If IsDBNull(udtRecordset.Fields("aunit").Value) = False Then
                        DisplayValue(Count) = udtRecordset.Fields("aunit").Value
                    End If
                    Count = Count + 1

                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(udtRecordset.Fields("aprice").Value) = False Then
                            DisplayValue(Count) = FormatAmount(udtRecordset.Fields("aprice").Value, CalcConfig.ItemPriceDecimal)
                        End If
                        Count = Count + 1
                    End If
                End If

                ' The sub group follows the same pattern with sqty, sunit and sprice.
                If AddSubQty = True Then
                    If udtRecordset.Fields("sqty").Value < 0 Then
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("sqty").Value * (-1), CalcConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("sqty").Value * (-1)), 2)
                    Else
                        DisplayValue(Count) = Curr_Format(udtRecordset.Fields("sqty").Value, CalcConfig.QtyDecimal)
                        If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                            Throw_Total_Footer(Count) = 0
                        End If
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("sqty").Value), 2)
                    End If
                    Count = Count + 1

                    If IsDBNull(udtRecordset.Fields("sunit").Value) = False Then
                        DisplayValue(Count) = udtRecordset.Fields("sunit").Value
                    End If
                    Count = Count + 1

                    If ReportFilters(6) = "Y" Then
                        If IsDBNull(udtRecordset.Fields("sprice").Value) = False Then
                            DisplayValue(Count) = FormatAmount(udtRecordset.Fields("sprice").Value, CalcConfig.ItemPriceDecimal)
                        End If
                        Count = Count + 1
                    End If
                End If


                ' Amount uses the currency decimals from the default-info settings. A null amount
                ' leaves the cell blank and the total unchanged, though an empty entry is still
                ' set to 0.
                If ReportFilters(6) = "Y" Then
                    If IsDBNull(udtRecordset.Fields("amount").Value) = False Then
                        DisplayValue(Count) = FormatAmount(udtRecordset.Fields("amount").Value,
                                                                ObjCurrencyType.CurrencyDecimalPlace)
                    End If
                    If Len(Trim(Throw_Total_Footer(Count))) = 0 Then
                        Throw_Total_Footer(Count) = 0
                    End If
                    If IsDBNull(udtRecordset.Fields("amount").Value) = False Then
                        Throw_Total_Footer(Count) = FormatAmount(CDbl(Throw_Total_Footer(Count)) _
                        + CDbl(udtRecordset.Fields("amount").Value), 2)
                    End If
                    Count = Count + 1
                End If

                ' For each row, one query on vchotherinfo fetches the voucher's optional-field
                ' codes. op1 to op20 are turned into names by MasterOptFldCode2Name and written to
                ' twenty cells in a row. Without a vchotherinfo row, Count stays where it was and
                ' those cells stay blank.
                If ReportFilters(13) = "Y" Then
                    sSQL = "select * from vchotherinfo where vchcode=" & udtRecordset.Fields("vchcode").Value & ""
                    Dim udtOtherInfo As Recordset = New ADODB.Recordset
                    udtOtherInfo = QueryExecutor.RunSqlQueryReturn(sSQL, 1)
                    If udtOtherInfo.RecordCount > 0 Then
                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op1").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op2").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op3").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op4").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op5").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op6").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op7").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op8").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op9").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op10").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op11").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op12").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op13").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op14").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op15").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op16").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op17").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op18").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op19").Value)
                        Count = Count + 1

                        DisplayValue(Count) = MasterService.MasterOptFldCode2Name(udtOtherInfo.Fields("op20").Value)
                        Count = Count + 1

                    End If
                End If

                ' NarCount is the index of the Party Name cell: 3 when the marker column comes
                ' first, 2 otherwise. The narration goes there, either on a row of its own or on
                ' the line's row.
                If ReportFilters(14) = "Y" Then
                    Dim NarCount As Double
                    If ReportFilters(15) = "Y" Then
                        NarCount = 3
                    Else
                        NarCount = 2
                    End If

                    ' Rows with vchcount = 1 are added as item rows. DisplayValue is then cleared,
                    ' and on the first row of a new voucher, a separate narration row with the
                    ' same Tag follows.
                    If udtRecordset.Fields("vchcount").Value = 1 Then
                        ' The same cells also go to AddItemRow together with the vchcode before
                        ' the ListViewItem is built from DisplayValue.
                        AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Dim tmpitemList As New ListViewItem(DisplayValue)
                        ' Tag packs vchcode;series code;vchtype;serialNo;RecordCount with a
                        ' trailing semicolon. Example: vchcode 120, series 5, vchtype 9, the third
                        ' voucher of 40 gives "120;5;9;3;40;".
                        tmpitemList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                        If ReportFilters(15) = "Y" And udtRecordset.Fields("approval2").Value <> 0 And udtRecordset.Fields("approval2").Value <> 6 Then tmpitemList.ForeColor = Color.Maroon
                        ' Rows from the DateMissingNT block turn red. This assignment follows the
                        ' maroon one, so red wins when both apply.
                        If udtRecordset.Fields("itemname").Value = "DateMissingNT" Then tmpitemList.ForeColor = Color.Red
                        MastList.Items.Add(tmpitemList)

                        ' Clearing every cell leaves the narration row empty apart from the
                        ' narration cell written below.
                        DisplayValue(0) = ""
                        DisplayValue(1) = ""
                        DisplayValue(2) = ""
                        DisplayValue(3) = ""
                        DisplayValue(4) = ""
                        DisplayValue(5) = ""
                        DisplayValue(6) = ""
                        DisplayValue(7) = ""
                        DisplayValue(8) = ""
                        DisplayValue(9) = ""
                        DisplayValue(10) = ""
                        DisplayValue(11) = ""
                        DisplayValue(12) = ""
                        DisplayValue(13) = ""
                        DisplayValue(14) = ""
                        DisplayValue(15) = ""
                        DisplayValue(16) = ""
                        DisplayValue(17) = ""
                        DisplayValue(18) = ""
                        DisplayValue(19) = ""
                        DisplayValue(20) = ""
                        For ClearIndex As Integer = 21 To UBound(DisplayValue)
                            DisplayValue(ClearIndex) = ""
                        Next

                        ' Comparing with the previous row's vchcode limits the narration to the
                        ' first line of each voucher. Each narration is trimmed, and empty or null
                        ' values are skipped.
                        If udtRecordset.Fields("Vchcode").Value <> LastVchCode Then
                            If IsDBNull(udtRecordset.Fields("narr1").Value) = False Then
                                If Len(Trim(udtRecordset.Fields("narr1").Value)) > 0 Then
                                    narration1 = Trim(udtRecordset.Fields("narr1").Value)
                                End If
                            End If

                            If IsDBNull(udtRecordset.Fields("narr2").Value) = False Then
                                If Len(Trim(udtRecordset.Fields("narr2").Value)) > 0 Then
                                    narration2 = Trim(udtRecordset.Fields("narr2").Value)
                                End If
                            End If

                            ' When both narrations are present they are joined with " , ";
                            ' otherwise the non-empty one is used. Example: Narration1 "Paid" and
                            ' Narration2 "Cash" give "Paid , Cash", and Narration2 "Cash" alone
                            ' gives "Cash". With both empty, no narration row is added.
                            If Len(Trim(narration1 & narration2)) > 0 Then
                                If Len(Trim(narration1)) > 0 And Len(Trim(narration2)) > 0 Then
                                    DisplayValue(NarCount) = narration1 & " , " & narration2
                                ElseIf Len(Trim(narration1)) > 0 Then
                                    DisplayValue(NarCount) = narration1
                                ElseIf Len(Trim(narration2)) > 0 Then
                                    DisplayValue(NarCount) = narration2
                                End If
                                AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)


                                Dim tmpitem1List As New ListViewItem(DisplayValue)
                                tmpitem1List.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"

                                MastList.Items.Add(tmpitem1List)

                                ' Resetting the narration cell keeps the text out of later rows
                                ' that reuse DisplayValue.
                                DisplayValue(NarCount) = ""
                            End If

                        End If
                    Else
                        ' Rows with vchcount other than 1 carry the narration on the line itself,
                        ' and only on the line whose srno is 2. Other lines get no narration.
                        If udtRecordset.Fields("srno").Value = 2 Then
                            If IsDBNull(udtRecordset.Fields("narr1").Value) = False Then
                                If Len(Trim(udtRecordset.Fields("narr1").Value)) > 0 Then
                                    narration1 = Trim(udtRecordset.Fields("narr1").Value)
                                End If
                            End If

                            If IsDBNull(udtRecordset.Fields("narr2").Value) = False Then
                                If Len(Trim(udtRecordset.Fields("narr2").Value)) > 0 Then
                                    narration2 = Trim(udtRecordset.Fields("narr2").Value)
                                End If
                            End If

                            If Len(Trim(narration1 & narration2)) > 0 Then
                                ' Here both parts are always joined, so Narration1 "Paid" with an
                                ' empty Narration2 gives "Paid , ".
                                DisplayValue(NarCount) = narration1 & " , " & narration2
                            End If
                        End If

                        AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                        Dim tmpitem1List As New ListViewItem(DisplayValue)
                        tmpitem1List.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                        If ReportFilters(15) = "Y" And udtRecordset.Fields("approval2").Value <> 0 And udtRecordset.Fields("approval2").Value <> 6 Then tmpitem1List.ForeColor = Color.Maroon
                        MastList.Items.Add(tmpitem1List)

                        ' The narration cell is blanked right after the row is added, so the next
                        ' line starts without it.
                        DisplayValue(NarCount) = ""
                    End If
                Else
                    ' Without narration rows, each line becomes one list item with the same Tag
                    ' and colour rules as above.
                    AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                    Dim tmpitemList As New ListViewItem(DisplayValue)
                    tmpitemList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                    If ReportFilters(15) = "Y" And udtRecordset.Fields("approval2").Value <> 0 And udtRecordset.Fields("approval2").Value <> 6 Then tmpitemList.ForeColor = Color.Maroon
                    If udtRecordset.Fields("itemname").Value = "DateMissingNT" Then tmpitemList.ForeColor = Color.Red
                    MastList.Items.Add(tmpitemList)

                End If
                ' LastVchCode is set only in the non-cancelled branch, so cancelled rows do not
                ' affect the narration check.
                LastVchCode = udtRecordset.Fields("Vchcode").Value
                ' DisplayValue is emptied after the line is added, so the detail rows below start
                ' from blank cells.
                For ClearIndex As Integer = 0 To UBound(DisplayValue)
                    DisplayValue(ClearIndex) = ""
                Next

                If ReportFilters(8) = "Y" Then

                    ' Serial numbers are looked up for each item line by item code, voucher type
                    ' and vchcode, with no date condition.
                    Dim tmpsSQl As String = "select serialno,vchtype,mainqty,altqty,subqty,v3 from itemserialnumer where itemcode=" & udtRecordset.Fields("mastercode1").Value & " and vchtype=" & vchtype & " and vchcode=" & udtRecordset.Fields("vchcode").Value & ""
                    Dim tmpSeriesRec As Recordset = New ADODB.Recordset
                    tmpSeriesRec = QueryExecutor.RunSqlQueryReturn(tmpsSQl, 1)
                    ' A green header row is added once when any serial row exists; it carries no
                    ' Tag.
                    If tmpSeriesRec.RecordCount > 0 Then
                        DisplayValue(0) = ""
                        DisplayValue(1) = ""
                        DisplayValue(2) = ""

                        ' Detail rows restart at cell 3 and step over the tax-number and
                        ' material-centre cells. Their text goes into the next cell, followed by
                        ' two blanks, and two more when prices are on.
                        Count = 3

                        If ReportFilters(7) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If

                        If ReportFilters(5) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If

                        DisplayValue(Count) = "***** serial no. wise details *****"
                        Count = Count + 1


                        DisplayValue(Count) = ""
                        Count = Count + 1
                        DisplayValue(Count) = ""
                        Count = Count + 1
                        If ReportFilters(6) = "Y" Then
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                        End If
                        AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                        Dim tmpitemserialList As New ListViewItem(DisplayValue)
                        tmpitemserialList.ForeColor = Color.Green
                        MastList.Items.Add(tmpitemserialList)
                    End If
                    Do While tmpSeriesRec.EOF = False
                        ' Only entries with a non-zero vchtype produce a row.
                        If tmpSeriesRec.Fields("vchtype").Value <> 0 Then
                            DisplayValue(0) = ""
                            DisplayValue(1) = ""
                            DisplayValue(2) = ""

                            Count = 3
                            If ReportFilters(7) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If

                            If ReportFilters(5) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If

                            ' The sign of mainqty decides whether both the quantity and v3 are
                            ' negated, so a negative entry shows a positive quantity and a flipped
                            ' v3.
                            If tmpSeriesRec.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    ' The text is the serial number, seven spaces (a space,
                                    ' Space(5) and a space) and the quantity through FormatAmount
                                    ' with 2. With prices on, seven more spaces and v3 follow.
                                    ' Example: serial A1 with mainqty -2 and v3 -150 takes the
                                    ' Else branch and shows A1, 2 and 150.
                                    DisplayValue(Count) = tmpSeriesRec.Fields("serialno").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2) & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("v3").Value, 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = tmpSeriesRec.Fields("serialno").Value & " " & Space(5) & " " & _
                                    FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2)
                                    Count = Count + 1
                                End If

                            Else
                                If ReportFilters(6) = "Y" Then
                                    DisplayValue(Count) = tmpSeriesRec.Fields("serialno").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("v3").Value * (-1), 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = tmpSeriesRec.Fields("serialno").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2)
                                    Count = Count + 1
                                End If

                            End If
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            If ReportFilters(6) = "Y" Then
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                DisplayValue(Count) = ""
                                Count = Count + 1
                            End If
                            AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Dim tmpitemserialList As New ListViewItem(DisplayValue)
                            ' Detail rows carry the parent line's Tag and are coloured chocolate;
                            ' header rows are green and have no Tag.
                            tmpitemserialList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                            tmpitemserialList.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpitemserialList)

                        End If
                        ' MoveNext runs whether or not the entry was shown, so entries with
                        ' vchtype 0 are skipped, not repeated.
                        tmpSeriesRec.MoveNext()
                    Loop

                End If

                If ReportFilters(9) = "Y" Then

                    ' Batch details match the item through batchdetails.mastercode2 and, unlike
                    ' serial numbers, also apply the report's date range.
                    Dim tmpsSQl As String = "select batchno,vchtype,mainqty,altqty,subqty,v3 from batchdetails where mastercode2=" & udtRecordset.Fields("mastercode1").Value & " and vchtype=" & vchtype & " and vchcode=" & udtRecordset.Fields("vchcode").Value & ""
                    tmpsSQl = tmpsSQl & " and dated>= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                                       " and dated<=" & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & ""
                    Dim tmpSeriesRec As Recordset = New ADODB.Recordset
                    tmpSeriesRec = QueryExecutor.RunSqlQueryReturn(tmpsSQl, 1)
                    If tmpSeriesRec.RecordCount > 0 Then
                        DisplayValue(0) = ""
                        DisplayValue(1) = ""
                        DisplayValue(2) = ""
                        Count = 3
                        If ReportFilters(7) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If
                        ' The batch header follows the same cell layout as the serial header.
                        DisplayValue(Count) = "***** Batch no. wise details *****"
                        Count = Count + 1
                        DisplayValue(Count) = ""
                        Count = Count + 1
                        DisplayValue(Count) = ""
                        Count = Count + 1
                        If ReportFilters(6) = "Y" Then
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                        End If
                        ' The batch header row is added to the list without an AddItemRow call;
                        ' the batch detail rows below do make that call.
                        Dim tmpitemSerialList As New ListViewItem(DisplayValue)
                        tmpitemSerialList.ForeColor = Color.Green
                        MastList.Items.Add(tmpitemSerialList)


                    End If
                    Do While tmpSeriesRec.EOF = False
                        If tmpSeriesRec.Fields("vchtype").Value <> 0 Then
                            DisplayValue(0) = ""
                            DisplayValue(1) = ""
                            DisplayValue(2) = ""
                            Count = 3
                            If ReportFilters(7) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If
                            If tmpSeriesRec.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    DisplayValue(Count) = tmpSeriesRec.Fields("batchno").Value & " " & Space(5) & " " & FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatAmount(tmpSeriesRec.Fields("v3").Value, 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = tmpSeriesRec.Fields("batchno").Value & " " & Space(5) & " " & FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2)
                                    Count = Count + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    DisplayValue(Count) = tmpSeriesRec.Fields("batchno").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("v3").Value * (-1), 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = tmpSeriesRec.Fields("batchno").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2)
                                    Count = Count + 1
                                End If
                            End If
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            If ReportFilters(6) = "Y" Then
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                DisplayValue(Count) = ""
                                Count = Count + 1
                            End If
                            AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim tmpItemSerialList As New ListViewItem(DisplayValue)
                            tmpItemSerialList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                            tmpItemSerialList.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpItemSerialList)

                        End If
                        tmpSeriesRec.MoveNext()
                    Loop

                End If


                If ReportFilters(10) = "Y" Then
                    ' The item's group comes from MasterCode2ParGrpCode and LoadItemGrpMaster. Its
                    ' ParameterConfigType decides which parameterconfig rows supply the parameter
                    ' captions.
                    Dim UdtParentCodeDetails As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterService.MasterCode2ParGrpCode(udtRecordset.Fields("mastercode1").Value))
                    Dim strsqlpar As String
                    Dim parvalue As Recordset
                    ' Type 0 reads the rows stored under itemgrpcode -1. Any other type reads the
                    ' rows for the item's parent group, taken from master1.
                    If UdtParentCodeDetails.ParameterConfigType = 0 Then
                        strsqlpar = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        strsqlpar = "select numberofparameter,p1,p2,p3,p4,p5,p6,p7,p8,p9,p10,p11,p12 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & udtRecordset.Fields("mastercode1").Value & ")"
                    End If
                    parvalue = New ADODB.Recordset
                    parvalue = QueryExecutor.RunSqlQueryReturn(strsqlpar, 1)
                    Dim numofparam
                    ' Each configuration row produces its own header and its own lines from
                    ' itemparameterdetails, so several configuration rows repeat the details.
                    Do While parvalue.EOF = False

                        DisplayValue(0) = ""
                        DisplayValue(1) = ""
                        DisplayValue(2) = ""
                        DisplayValue(3) = ""
                        DisplayValue(4) = ""
                        DisplayValue(5) = ""
                        DisplayValue(6) = ""
                        DisplayValue(7) = ""
                        DisplayValue(8) = ""

                        ' numberofparameter sets how many captions and values go into the detail
                        ' text. A value outside 1 to 12 leaves that cell unset and Count
                        ' unchanged.
                        numofparam = parvalue.Fields("numberofparameter").Value
                        ' munit is the name of the master whose code is stored in the item's v1,
                        ' shown in brackets after the quantity. The query filters by item,
                        ' voucher, voucher type and date range.
                        Dim parameters As String = "Select para1,para2,para3,para4,para5,para6,para7,para8,para9,para10,para11,para12, " & _
                                                   "mainqty,altqty,subqty,(select name from master1 as ms where ms.code in" &
                                                   "(select v1 from master1 as m where m.code=" & _
                                                   udtRecordset.Fields("mastercode1").Value & ")) as munit" &
                                      (" from itemparameterdetails where " & _
                                          "itemcode=" & udtRecordset.Fields("mastercode1").Value & "")

                        parameters = parameters & " and vchcode=" & udtRecordset.Fields("Vchcode").Value & " and vchtype=" & vchtype & " "

                        parameters = parameters & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                                                         "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & " "
                        Dim paramData As Recordset
                        paramData = New ADODB.Recordset
                        paramData = QueryExecutor.RunSqlQueryReturn(parameters, 1)

                        ' The green header is added only when parameter lines exist for this
                        ' configuration row.
                        If paramData.RecordCount > 0 Then
                            DisplayValue(0) = ""
                            DisplayValue(1) = ""
                            DisplayValue(2) = ""
                            Count = 3
                            If ReportFilters(7) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If
                            DisplayValue(Count) = "***** Parameters wise details *****"
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            If ReportFilters(6) = "Y" Then
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                DisplayValue(Count) = ""
                                Count = Count + 1
                            End If
                            AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Dim tmpItemSerialList As New ListViewItem(DisplayValue)
                            tmpItemSerialList.ForeColor = Color.Green
                            MastList.Items.Add(tmpItemSerialList)
                            Do While paramData.EOF = False
                                DisplayValue(0) = ""
                                DisplayValue(1) = ""
                                DisplayValue(2) = ""

                                Count = 3

                                If ReportFilters(7) = "Y" Then
                                    DisplayValue(Count) = " "
                                    Count = Count + 1
                                End If

                                If ReportFilters(5) = "Y" Then
                                    DisplayValue(Count) = " "
                                    Count = Count + 1
                                End If
                                ' The text gives P1 to PN, each as the caption from
                                ' parameterconfig followed by the parameter name from
                                ' MasterParameterCode2Name, then Qty and munit. Example with N =
                                ' 2: "P1(cap1) : name1 , P2(cap2) : name2 , Qty : ", then the
                                ' quantity through FormatAmount with 2 and the unit in brackets.
                                If paramData.Fields("mainqty").Value >= 0 Then
                                    If numofparam = 1 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 2 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 3 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 4 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 5 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 6 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              "     , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 7 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "   , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              "  , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 8 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "   , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              ", P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) & _
                                                              "  , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 9 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) & _
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) & _
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 10 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) & _
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) & _
                                                              "   , P10(" & parvalue.Fields("p10").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) & _
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 11 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) & _
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) & _
                                                              " , P10(" & parvalue.Fields("p10").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) & _
                                                              " , P11(" & parvalue.Fields("p11").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para11").Value) & _
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 12 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) & _
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) & _
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) & _
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) & _
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) & _
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) & _
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) & _
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) & _
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) & _
                                                              " , P10(" & parvalue.Fields("p10").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) & _
                                                              " , P11(" & parvalue.Fields("p11").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para11").Value) & _
                                                              " , P12(" & parvalue.Fields("p12").Value & ")" & " : " & _
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para12").Value) & _
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value, 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    End If
                                Else

                                    ' A negative mainqty builds the same text with the quantity
                                    ' negated, so the line shows its size.
                                    If numofparam = 1 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                               " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 2 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 3 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 4 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 5 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 6 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              "     , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 7 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "   , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              "  , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 8 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "   , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              ", P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) &
                                                              "  , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 9 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) &
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) &
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 10 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) &
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) &
                                                              "   , P10(" & parvalue.Fields("p10").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) &
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 11 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) &
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) &
                                                              " , P10(" & parvalue.Fields("p10").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) &
                                                              " , P11(" & parvalue.Fields("p11").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para11").Value) &
                                                              " , Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    ElseIf numofparam = 12 Then
                                        DisplayValue(Count) = "P1(" & parvalue.Fields("p1").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para1").Value) &
                                                              " , P2(" & parvalue.Fields("p2").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para2").Value) &
                                                              " , P3(" & parvalue.Fields("p3").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para3").Value) &
                                                              " , P4(" & parvalue.Fields("p4").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para4").Value) &
                                                              " , P5(" & parvalue.Fields("p5").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para5").Value) &
                                                              "  , P6(" & parvalue.Fields("p6").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para6").Value) &
                                                              " , P7(" & parvalue.Fields("p7").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para7").Value) &
                                                              ", P8(" & parvalue.Fields("p8").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para8").Value) &
                                                              ", P9(" & parvalue.Fields("p9").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para9").Value) &
                                                              " , P10(" & parvalue.Fields("p10").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para10").Value) &
                                                              " , P11(" & parvalue.Fields("p11").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para11").Value) &
                                                              " , P12(" & parvalue.Fields("p12").Value & ")" & " : " &
                                                              MasterService.MasterParameterCode2Name(paramData.Fields("para12").Value) &
                                                              ", Qty : " & FormatAmount(paramData.Fields("mainqty").Value * (-1), 2) & "(" & paramData.Fields("munit").Value & ")"
                                        Count = Count + 1
                                    End If

                                End If
                                ' Trailing blanks fill the quantity and unit cells, and two more
                                ' when prices are on, as for serial and batch rows.
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                If ReportFilters(6) = "Y" Then
                                    DisplayValue(Count) = ""
                                    Count = Count + 1
                                    DisplayValue(Count) = ""
                                    Count = Count + 1
                                End If
                                AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                                Dim tmpItemParamList As New ListViewItem(DisplayValue)
                                tmpItemParamList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                                tmpItemParamList.ForeColor = Color.Chocolate
                                MastList.Items.Add(tmpItemParamList)

                                ' Each parameter line becomes one chocolate row carrying the
                                ' parent line's Tag before the next one is read.
                                paramData.MoveNext()
                            Loop
                        End If

                        ' Moving to the next configuration row repeats the header and the lines
                        ' for that row's captions.
                        parvalue.MoveNext()
                    Loop
                End If

                If ReportFilters(11) = "Y" Then
                    ' MRP details use the item, voucher type, vchcode and the report's date range,
                    ' like batch details.
                    Dim tmpsSQl As String = "select mrp,vchtype,mainqty,altqty,subqty,v3 from itemmrpwisedetails where itemcode=" & udtRecordset.Fields("mastercode1").Value & " and vchtype=" & vchtype & " and vchcode=" & udtRecordset.Fields("vchcode").Value & " "

                    tmpsSQl = tmpsSQl & " and dated >= " & UFN_GetFyear(CDate(ReportFilters(1)), 0, False) & _
                     "  and dated <= " & UFN_GetFyear(CDate(ReportFilters(2)), 0, False) & " "

                    Dim tmpSeriesRec As Recordset = New ADODB.Recordset
                    tmpSeriesRec = QueryExecutor.RunSqlQueryReturn(tmpsSQl, 1)
                    If tmpSeriesRec.RecordCount > 0 Then
                        DisplayValue(0) = ""
                        DisplayValue(1) = ""
                        DisplayValue(2) = ""

                        Count = 3

                        If ReportFilters(7) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If

                        If ReportFilters(5) = "Y" Then
                            DisplayValue(Count) = " "
                            Count = Count + 1
                        End If

                        ' The MRP header uses the same cell layout and green colour as the serial
                        ' and batch headers.
                        DisplayValue(Count) = "***** MRP wise details *****"
                        Count = Count + 1


                        DisplayValue(Count) = ""
                        Count = Count + 1
                        DisplayValue(Count) = ""
                        Count = Count + 1
                        If ReportFilters(6) = "Y" Then
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                        End If
                        AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                        Dim tmpitemserialList As New ListViewItem(DisplayValue)
                        tmpitemserialList.ForeColor = Color.Green
                        MastList.Items.Add(tmpitemserialList)


                    End If
                    Do While tmpSeriesRec.EOF = False
                        If tmpSeriesRec.Fields("vchtype").Value <> 0 Then
                            DisplayValue(0) = ""
                            DisplayValue(1) = ""
                            DisplayValue(2) = ""

                            Count = 3
                            If ReportFilters(7) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If

                            If ReportFilters(5) = "Y" Then
                                DisplayValue(Count) = " "
                                Count = Count + 1
                            End If

                            If tmpSeriesRec.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    ' The MRP text is "MRP:" and the mrp value, seven spaces and
                                    ' the quantity. With prices on, seven more spaces and v3
                                    ' follow, and the sign rule is the same as for serial rows.
                                    DisplayValue(Count) = "MRP:" & tmpSeriesRec.Fields("mrp").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2) & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("v3").Value, 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = "MRP:" & tmpSeriesRec.Fields("mrp").Value & " " & Space(5) & " " & _
                                    FormatAmount(tmpSeriesRec.Fields("mainqty").Value, 2)
                                    Count = Count + 1
                                End If

                            Else
                                If ReportFilters(6) = "Y" Then
                                    DisplayValue(Count) = "MRP:" & tmpSeriesRec.Fields("mrp").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("v3").Value * (-1), 2)
                                    Count = Count + 1
                                Else
                                    DisplayValue(Count) = "MRP:" & tmpSeriesRec.Fields("mrp").Value & " " & Space(5) & " " & _
                                     FormatAmount(tmpSeriesRec.Fields("mainqty").Value * (-1), 2)
                                    Count = Count + 1
                                End If

                            End If
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            DisplayValue(Count) = ""
                            Count = Count + 1
                            If ReportFilters(6) = "Y" Then
                                DisplayValue(Count) = ""
                                Count = Count + 1
                                DisplayValue(Count) = ""
                                Count = Count + 1
                            End If
                            AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Dim tmpitemserialList As New ListViewItem(DisplayValue)
                            tmpitemserialList.Tag = udtRecordset.Fields("Vchcode").Value & ";" & udtRecordset.Fields("SeriesCode").Value & ";" & vchtype & ";" & serialNo & ";" & RecordCount & ";"
                            tmpitemserialList.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpitemserialList)

                        End If
                        tmpSeriesRec.MoveNext()
                    Loop

                End If
            Else
                ' Cancelled rows, and held rows from the union, show only the date, the number and
                ' the word "Cancelled" after them. The blanks after it fill the item,
                ' quantity and unit cells, plus two more when prices are shown. These rows get no
                ' Tag.
                If ReportFilters(12) = "Y" Then
                    ' Count is still 0 from its per-row start. The marker cell is skipped when
                    ' present, so the date lands under Date.
                    If ReportFilters(15) = "Y" Then Count = 1
                    If AppGlobals.Comp_CompanyDateType = ForienDateType Then
                        DisplayValue(Count) = ConvertorHijritoGregorian(CDate(udtRecordset.Fields("dated").Value))
                    Else
                        DisplayValue(Count) = Format(udtRecordset.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' The voucher number goes under Vch No and "Cancelled" under Party Name; held
                    ' vouchers coming through this branch get no " (Hold) " suffix.
                    DisplayValue(Count + 1) = Trim(udtRecordset.Fields("vchno").Value)
                    DisplayValue(Count + 2) = "Cancelled"
                    Count = Count + 3
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    DisplayValue(Count) = ""
                    Count = Count + 1
                    If ReportFilters(6) = "Y" Then
                        DisplayValue(Count) = ""
                        Count = Count + 1
                        DisplayValue(Count) = ""
                        Count = Count + 1
                    End If
                    AddItemRow(MastList, DisplayValue, udtRecordset.Fields("Vchcode").Value, 1, 1, 1, 0)

                    Dim tmpitemCancelList As New ListViewItem(DisplayValue)
                    tmpitemCancelList.ForeColor = Color.Chocolate
                    MastList.Items.Add(tmpitemCancelList)
                End If
            End If
            ' TimeDiff receives each row's vchcode, cancelled or not.
            TimeDiff = udtRecordset.Fields("Vchcode").Value
            ' Every path through the loop body reaches this MoveNext except the abort Exit Do.
            udtRecordset.MoveNext()
        Loop

        ' Painting resumes and the items added during the loop appear together.
        MastList.EndUpdate()
        ' Finishing leaves the same shared state as the early exit at the top: both flags True and
        ' the progress bar hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' DoEvents lets pending window messages, such as the repaint of the hidden bar and the
        ' list, run before control returns to the caller.
        Application.DoEvents()
    End Sub

End Class
