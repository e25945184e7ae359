' Builds the sales return voucher listing in a ListView from voucher lines of voucher type 3,
' filtered by series and date range, with optional detail rows under each line. ReportFilters is
' read by position throughout: 0 is the series name, 1 and 2 the date bounds, 3 and 4 column
' expressions for party and item names, and 5 to 13 are "Y"/"N" switches. The header columns are
' built first from the same switches that later decide which cells each row fills, so the two
' parts must change together or cells land under the wrong headers. Quantity and amount totals are
' summed into Throw_Total_Footer by column index. Finishing or skipping the load sets the shared
' flags tmpentercnt and reportAbort, hides the progress bar and pumps pending UI messages.
Imports ADODB
Imports CASBAH
Partial Public Class ReportTransactionList

    Public Sub LoadSalesReturn(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Short local aliases for the application-wide settings objects, so the long queries below
        ' stay readable: ar is the configuration, [as] the master lookup service, ig the master
        ' settings, bo the user rights, bc the inventory settings and cy the default-info
        ' settings.
        Dim ar As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim [as] As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ig As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim bo As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim bc As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim cy As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Dates print with the plain Format call only when the company date type equals this
        ' constant; any other type forces an explicit dd-MM-yyyy layout in both the header and the
        ' rows.
        Const UserDateType As String = CompanyDateTypeAD
        ' Holds the voucher series configuration, but it is loaded only when a single series is
        ' chosen; under "--All Series--" it stays at its default and is never read.
        Dim tmpvchsercfg1 As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim tmpcnt As Long
        ' Early exit when the caller asks for a refresh and the report has already been loaded
        ' once. The flags are set exactly as at normal completion, and DoEvents lets the hidden
        ' progress bar repaint before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Series-group filter spliced into the "seriescode in (...)" clauses; it stays "-1"
            ' unless the lookup below finds a row, so the IN list is never empty when tag series
            ' grouping is on.
            Dim filterseriesgroup As String = CStr(-1)
            ' Twenty flags, one per optional voucher field; flag N being True means the Nth
            ' optional-field caption gets its own column when optional fields are shown for a
            ' single series.
            Dim tb1lvl1 As Boolean
            Dim tb1lvl2 As Boolean
            Dim tb1lvl3 As Boolean
            Dim tb1lvl4 As Boolean
            Dim tb1lvl5 As Boolean
            Dim tb1lvl6 As Boolean
            Dim tb1lvl7 As Boolean
            Dim tb1lvl8 As Boolean
            Dim tb1lvl9 As Boolean
            Dim tb1lvl10 As Boolean
            Dim tb1lvl11 As Boolean
            Dim tb1lvl12 As Boolean
            Dim tb1lvl13 As Boolean
            Dim tb1lvl14 As Boolean
            Dim tb1lvl15 As Boolean
            Dim tb1lvl16 As Boolean
            Dim tb1lvl17 As Boolean
            Dim tb1lvl18 As Boolean
            Dim tb1lvl19 As Boolean
            Dim tb1lvl20 As Boolean
            ' When the user is tied to a tag series group, the first p1 value of the master record
            ' with mastertype 51 and the user's group code becomes the series list used by every
            ' "All Series" query below.
            If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim rsTagSeriesGroup1 As New Recordset
                rsTagSeriesGroup1.CursorLocation = CursorLocationEnum.adUseClient
                ' The group code is concatenated straight into the SQL, so it must be numeric text
                ' for the statement to parse.
                Dim Str As String = "select top 1 p1 from master1  where mastertype=51 and code =" & bo.GeneralDetails.TagSeriesGroup & " "
                rsTagSeriesGroup1 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                ' With no matching master record the "-1" default is kept, and the later IN
                ' clauses then match only series code -1.
                If rsTagSeriesGroup1.RecordCount > 0 Then
                    filterseriesgroup = rsTagSeriesGroup1.Fields("p1").Value
                End If
            End If
            ' Optional-field captions are per series, so they can be loaded only when one series
            ' is chosen; the name is turned into a code for voucher type 3 before the
            ' configuration is read.
            If ReportFilters.Item(0) <> "--All Series--" Then
                tmpvchsercfg1 = ar.LoadVoucherSeriesConfig([as].MasterSeriesName2Code(ReportFilters.Item(0), 3), "OptionalWindow", 0)
                ' OptFld is the number of optional fields the series uses, and each branch
                ' switches on flags 1 through that number. For example OptFld = 3 sets tb1lvl1 to
                ' tb1lvl3, so three caption columns are added later. Values outside 1 to 20 match
                ' no branch and leave every flag False.
                If tmpvchsercfg1.OptFld = 1 Then
                    tb1lvl1 = True
                ElseIf tmpvchsercfg1.OptFld = 2 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                ElseIf tmpvchsercfg1.OptFld = 3 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                ElseIf tmpvchsercfg1.OptFld = 4 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                ElseIf tmpvchsercfg1.OptFld = 5 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                ElseIf tmpvchsercfg1.OptFld = 6 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                ElseIf tmpvchsercfg1.OptFld = 7 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                ElseIf tmpvchsercfg1.OptFld = 8 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                ElseIf tmpvchsercfg1.OptFld = 9 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                ElseIf tmpvchsercfg1.OptFld = 10 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                ElseIf tmpvchsercfg1.OptFld = 11 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                ElseIf tmpvchsercfg1.OptFld = 12 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                ElseIf tmpvchsercfg1.OptFld = 13 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                ElseIf tmpvchsercfg1.OptFld = 14 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                ElseIf tmpvchsercfg1.OptFld = 15 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                ElseIf tmpvchsercfg1.OptFld = 16 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                    tb1lvl16 = True
                ElseIf tmpvchsercfg1.OptFld = 17 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                    tb1lvl16 = True
                    tb1lvl17 = True
                ElseIf tmpvchsercfg1.OptFld = 18 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                    tb1lvl16 = True
                    tb1lvl17 = True
                    tb1lvl18 = True
                ElseIf tmpvchsercfg1.OptFld = 19 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                    tb1lvl16 = True
                    tb1lvl17 = True
                    tb1lvl18 = True
                    tb1lvl19 = True
                ElseIf tmpvchsercfg1.OptFld = 20 Then
                    tb1lvl1 = True
                    tb1lvl2 = True
                    tb1lvl3 = True
                    tb1lvl4 = True
                    tb1lvl5 = True
                    tb1lvl6 = True
                    tb1lvl7 = True
                    tb1lvl8 = True
                    tb1lvl9 = True
                    tb1lvl10 = True
                    tb1lvl11 = True
                    tb1lvl12 = True
                    tb1lvl13 = True
                    tb1lvl14 = True
                    tb1lvl15 = True
                    tb1lvl16 = True
                    tb1lvl17 = True
                    tb1lvl18 = True
                    tb1lvl19 = True
                    tb1lvl20 = True
                End If
            End If
            ' Marks the report as loaded so a later call with RefreshReport checked takes the
            ' early exit at the top.
            ReportReload = True
            LableHading.Text = "List of Sales Return Vouchers"
            ' Columns and items are cleared before rebuilding, because the column set depends on
            ' the current filters and old rows would not line up with new headers.
            MastList.Columns.Clear()
            MastList.Items.Clear()
            MastList.Refresh()
            Dim tmpPrvVchCode As Double
            ' The text converts to a Double sentinel so the first fetched line is treated as the
            ' start of a new voucher, unless a voucher code happens to equal this value.
            tmpPrvVchCode = "99999999999.99"
            ' Date, voucher number and party name always fill cells 0, 1 and 2; the row loop
            ' relies on this by starting its variable cells at index 3.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)
            ' Filter 7 adds one tax-number column, which the row loop fills from the party's t10
            ' field; only the header text depends on Comp_Country.
            If ReportFilters.Item(7) = "Y" Then
                If Comp_Country <> "India" Then
                    MastList.Columns.Add("TIN/ITPAN No.", 120, HorizontalAlignment.Left)
                Else
                    MastList.Columns.Add("GST No.", 100, HorizontalAlignment.Left)
                End If
            End If
            ' Filter 5 adds the material centre column right after the optional tax column,
            ' matching the order in which the row loop writes MC after gstno.
            If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Material Centre", 100, HorizontalAlignment.Left)
            If ReportFilters.Item(8) = "N" And ReportFilters.Item(9) = "N" And ReportFilters.Item(10) = "N" And ReportFilters.Item(11) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            ' Qty and Unit always follow the item name, so the quantity cell index is 4 plus one
            ' for each of filters 7 and 5 that is "Y".
            MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)
            ' Filter 6 adds the Price and Amount pair; the row loop writes both cells and sums
            ' Amount into the footer only under the same switch.
            If ReportFilters.Item(6) = "Y" Then
                MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Filter 13 shows optional voucher fields. For a single series the headers are that
            ' series' captions, one per set flag; under "--All Series--" captions can differ per
            ' series, so twenty generic Op1 to Op20 headers are added instead.
            If ReportFilters.Item(13) = "Y" Then
                If ReportFilters.Item(0) <> "--All Series--" Then
                    If tb1lvl1 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl2 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl3 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl4 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl5 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl6 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl7 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl8 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl9 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl10 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl11 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl12 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl13 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl14 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl15 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl16 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl17 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl18 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl19 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    If tb1lvl20 = True Then MastList.Columns.Add(tmpvchsercfg1.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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
            ' Detail view, grid lines, full-row and multi-row selection are set before
            ' ApplyListSetting runs with the "SalesRetList" key, so that call sees the final
            ' column set.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            Call ApplyListSetting("SalesRetList", MastList)
            ' Reusable cell buffer of 91 strings (indexes 0 to 90), reused for every row; only
            ' selected ranges are reset between rows, so a cell not written for the current row
            ' keeps its previous text.
            Dim arrData(90) As String
            ' tmpCntr receives the total voucher count from the count query and tmpCntr1 counts
            ' vouchers as they are listed; both go into each main row's Tag.
            Dim tmpCntr As Long = 0
            Dim tmpCntr1 As Long = 0
            ' The count query unions distinct voucher codes from tran2 lines (trantype 1) with
            ' cancelled vouchers from tran1, both under the same series and date filters, and
            ' counts the combined set. Because it is UNION ALL, a cancelled voucher that also has
            ' tran2 lines is counted in both halves.
            Dim tmpQry As String = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 3 & " "
            If ReportFilters.Item(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    tmpQry = tmpQry & " and seriescode in (" & filterseriesgroup & ") "
                End If
            Else
                tmpQry = tmpQry & " and seriescode = " & [as].MasterSeriesName2Code(ReportFilters.Item(0), 3) & "  "
            End If
            ' Both bounds are inclusive. The filter strings are converted with CDate and passed
            ' through d before being concatenated, so they must hold valid dates or CDate throws
            ' before any query runs.
            tmpQry = tmpQry & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
            tmpQry = tmpQry & "  group by vchcode "
            tmpQry = tmpQry & " union all "
            tmpQry = tmpQry & " select vchcode from tran1 where vchtype=" & 3 & " and cancelled<>0"
            If ReportFilters.Item(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    tmpQry = tmpQry & " and seriescode in (" & filterseriesgroup & ") "
                End If
            Else
                tmpQry = tmpQry & " and seriescode = " & [as].MasterSeriesName2Code(ReportFilters.Item(0), 3) & "  "
            End If
            tmpQry = tmpQry & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
            ' The derived table needs the alias v so the outer count can read from it.
            tmpQry = tmpQry & "  group by vchcode ) as v  "
            Dim rsEntry As New Recordset
            ' QueryExecutor runs the text and returns an ADODB Recordset; RecordCount is checked
            ' before reading entryno so tmpCntr stays 0 when nothing comes back.
            rsEntry = QueryExecutor.RunSqlQueryReturn(tmpQry, 1)
            If rsEntry.RecordCount > 0 Then
                tmpCntr = rsEntry.Fields("entryno").Value
            End If

            ' The main query returns one row per tran2 line of voucher type 3. Correlated
            ' subqueries fetch the voucher's cancelled flag from tran1, party name through
            ' tran2.v80, item name and unit code through mastercode1, material centre through
            ' mastercode2 and the party's t10 as gstno. Qty, price and amount come from v1, v43
            ' and v151.
            Dim tmpSql As String = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
            ' ReportFilters items 3 and 4 are spliced in as the column to read from master1, so
            ' the caller chooses which master field is shown as the party and item name; they must
            ' be valid column expressions.
            tmpSql = tmpSql & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.v80)) as partyName,"
            tmpSql = tmpSql & " (select " & ReportFilters.Item(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            tmpSql = tmpSql & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
            tmpSql = tmpSql & "    (select t10 from master1 where code = tran2.v80) as gstno,"
            tmpSql = tmpSql & " v1  as qty , v43 as price,v151  as amount"
            tmpSql = tmpSql & " from tran2 "
            tmpSql = tmpSql & " where trantype=1  and vchtype=3 "
            If ReportFilters.Item(0) = "--All Series--" Then
                If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                    tmpSql = tmpSql & " and seriescode in (" & filterseriesgroup & ") "
                End If
            Else
                tmpSql = tmpSql & " and seriescode = " & [as].MasterSeriesName2Code(ReportFilters.Item(0), 3) & "  "
            End If
            tmpSql = tmpSql & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
            ' Filter 12 appends one row per cancelled voucher from tran1, using party and material
            ' centre from tran1.v1 and v2 and zero or '0' placeholders for the line columns. Its
            ' cancel column is non-zero, so the row loop routes these rows to the "Cancelled"
            ' branch.
            If ReportFilters.Item(12) = "Y" Then
                tmpSql = tmpSql & " union all "
                tmpSql = tmpSql & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
                tmpSql = tmpSql & " (select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as partyName,"
                tmpSql = tmpSql & " '0' as itemName ,0 as unit,"
                tmpSql = tmpSql & " (select name from master1 where code=tran1.v2) as MC,"
                tmpSql = tmpSql & "   (select t10 from master1 where code = tran1.v1) as gstno,"
                tmpSql = tmpSql & " 0 as qty , 0 as price,0  as amount"
                tmpSql = tmpSql & " from tran1 "
                tmpSql = tmpSql & " where vchtype=3 and cancelled<>0"
                If ReportFilters.Item(0) = "--All Series--" Then
                    If bo.GeneralDetails.EnableTagSeriesGroup = True Then
                        tmpSql = tmpSql & " and seriescode in (" & filterseriesgroup & ") "
                    End If
                Else
                    tmpSql = tmpSql & " and seriescode = " & [as].MasterSeriesName2Code(ReportFilters.Item(0), 3) & "  "
                End If
                tmpSql = tmpSql & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
            End If
            ' The outer ordering keeps all lines of one voucher adjacent and in srno order, which
            ' the row loop depends on to print date, number and party only on a voucher's first
            ' line. A union row uses srno 0, so it sorts ahead of any tran2 lines of the same
            ' voucher.
            tmpSql = tmpSql & "  ) as v order by dated,vchno,vchcode,srno "
            Dim rsList As New Recordset
            ' The whole result is fetched before any row is drawn; RecordCount from this recordset
            ' is the denominator for the progress bar.
            rsList = QueryExecutor.RunSqlQueryReturn(tmpSql, 1)
            Dim tmpstring As String = ""
            ' Report_Header_Footer fills the shared header and footer labels first, and the two
            ' lines after it then overwrite headers 4 and 5 with this report's series name and
            ' date range.
            Call Report_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
            ' The same date-type check as the rows: the plain Format call for the company's own
            ' type, otherwise the filter dates are parsed with CDate and shown as dd-MM-yyyy, for
            ' example "From : 01-04-2023 To : 31-03-2024".
            If Comp_CompanyDateType = UserDateType Then
                Lbl_Header5.Text = "From : " & Format(ReportFilters.Item(1)) & " " & "To : " & Format(ReportFilters.Item(2))
            Else
                Lbl_Header5.Text = "From : " & Strings.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " " & "To : " & Strings.Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
            End If
            ' c1 is the running cell index into arrData; it is reset to 3 (or set to the cell
            ' after the fixed fields) at the start of every row kind below.
            Dim c1 As Double
            Dim itmX As ListViewItem
            ' tmpcnt counts processed rows from 1 to drive the progress bar.
            tmpcnt = 1
            While rsList.EOF = False
                ' The loop runs only while reportAbort is False, so it must be cleared before this
                ' method is called. When it is True the method returns at once, keeping rows
                ' already added and leaving the progress bar as it is.
                If reportAbort = True Then
                    Exit Sub
                Else
                    ' Progress is the share of fetched rows processed so far. For example with 200
                    ' rows the 50th row sets (50 / 200) * 100 = 25. Detail rows do not count, only
                    ' main query rows.
                    PrgressBar.Value = (tmpcnt / rsList.RecordCount) * 100
                    tmpcnt = tmpcnt + 1
                    ' Only cells 0 to 9 are blanked per main row; cells 10 to 90 are blanked after
                    ' the row is added, before any detail rows are built.
                    arrData(0) = ""
                    arrData(1) = ""
                    arrData(2) = ""
                    arrData(3) = ""
                    arrData(4) = ""
                    arrData(5) = ""
                    arrData(6) = ""
                    arrData(7) = ""
                    arrData(8) = ""
                    arrData(9) = ""

                    ' c1 = 0 is overwritten below in every branch; it only gives the index a
                    ' defined start.
                    c1 = 0
                    ' A zero cancel value means a live voucher line; anything else, including the
                    ' union rows added for filter 12, goes to the Else branch and is shown only as
                    ' a "Cancelled" row when filter 12 is "Y".
                    If rsList.Fields("cancel").Value = 0 Then
                        ' A change of voucher code marks the first line of a new voucher, which
                        ' gets the full date, number, party and optional tax and material-centre
                        ' cells, and bumps tmpCntr1. Later lines of the same voucher get blanks
                        ' there. For example a voucher with three lines gives one full row
                        ' followed by two rows showing only item, qty and unit.
                        If tmpPrvVchCode <> rsList.Fields("vchcode").Value Then
                            tmpCntr1 = tmpCntr1 + 1
                            If Comp_CompanyDateType = UserDateType Then
                                arrData(0) = Format(rsList.Fields("dated").Value)
                            Else
                                arrData(0) = Strings.Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            arrData(1) = Trim(rsList.Fields("vchno").Value)
                            ' A DBNull party name (no master match through v80) would not go into
                            ' a string cell, so it becomes an empty string.
                            If Not IsDBNull(rsList.Fields("partyName").Value) Then
                                arrData(2) = rsList.Fields("partyName").Value
                            Else
                                arrData(2) = ""
                            End If
                            ' Variable cells start at 3; each enabled optional column advances c1
                            ' by one, so with filters 7 and 5 both "Y" the item name lands in cell
                            ' 5, qty in 6 and unit in 7.
                            c1 = 3
                            If ReportFilters.Item(7) = "Y" Then
                                If Not IsDBNull(rsList.Fields("gstno").Value) Then
                                    arrData(c1) = rsList.Fields("gstno").Value
                                    c1 = c1 + 1
                                Else
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                End If
                            End If
                            ' The material centre comes from the master of mastercode2; a missing
                            ' match shows as empty text.
                            If ReportFilters.Item(5) = "Y" Then
                                arrData(c1) = If(IsDBNull(rsList.Fields("MC").Value), "", rsList.Fields("MC").Value)
                                c1 = c1 + 1
                            End If
                        Else
                            ' Continuation lines blank the fixed cells; the optional tax and
                            ' material cells get a single space, and c1 still advances so item,
                            ' qty and unit line up with their headers.
                            arrData(0) = ""
                            arrData(1) = ""
                            arrData(2) = ""
                            c1 = 3
                            If ReportFilters.Item(7) = "Y" Then
                                arrData(c1) = " "
                                c1 = c1 + 1
                            End If
                            If ReportFilters.Item(5) = "Y" Then
                                arrData(c1) = " "
                                c1 = c1 + 1
                            End If

                        End If
                        ' The voucher code is remembered only for live lines, so a cancelled row
                        ' does not change which voucher the next live line is compared with.
                        tmpPrvVchCode = rsList.Fields("vchcode").Value
                        ' Item name goes into the cell right after the fixed and optional header
                        ' cells, at the same index as the Item Name column.
                        arrData(c1) = rsList.Fields("itemName").Value
                        Dim tmpC1 As Long = c1
                        c1 = c1 + 1
                        ' The quantity cell text is produced by asQty using the inventory's
                        ' quantity decimal setting.
                        arrData(c1) = asQty((rsList.Fields("qty").Value), bc.QtyDecimal)
                        ' Footer totals are stored as strings indexed by column. A blank slot is
                        ' first set to 0 so CDbl can parse it, then each line's qty is added and
                        ' rounded to 2 places. For example a blank slot plus 5.5 gives 5.5, and
                        ' adding 2.25 then gives 7.75. Totals persist in the caller's array across
                        ' rows.
                        If Len(Trim(Throw_Total_Footer(c1))) = 0 Then Throw_Total_Footer(c1) = 0
                        Throw_Total_Footer(c1) = FRound(CDbl(Throw_Total_Footer(c1)) + CDbl(rsList.Fields("qty").Value), 2)
                        c1 = c1 + 1
                        ' The unit query returns a master code (item master field v1), and
                        ' MasterCode2Name turns it into the unit name shown.
                        arrData(c1) = [as].MasterCode2Name(rsList.Fields("unit").Value)
                        c1 = c1 + 1
                        ' Price is rounded to the item price decimals and amount to the currency
                        ' decimals for display; the amount footer total is summed from the
                        ' unrounded field value and rounded to 2 places, the same way as qty.
                        If ReportFilters.Item(6) = "Y" Then
                            arrData(c1) = FRound(rsList.Fields("price").Value, bc.ItemPriceDecimal)
                            c1 = c1 + 1
                            arrData(c1) = FRound(rsList.Fields("amount").Value, cy.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(c1))) = 0 Then Throw_Total_Footer(c1) = 0
                            Throw_Total_Footer(c1) = FRound(CDbl(Throw_Total_Footer(c1)) + CDbl(rsList.Fields("amount").Value), 2)
                            c1 = c1 + 1
                        End If
                        ' For filter 13 the voucher's optional fields op1 to op20 are read from
                        ' vchotherinfo and written into twenty consecutive cells from c1 onward.
                        ' With Price and Amount on and no tax or material columns, they fill cells
                        ' 8 to 27. When no row exists for the voucher these cells are not written.
                        If ReportFilters.Item(13) = "Y" Then
                            ' This lookup runs once per voucher line, not once per voucher, so
                            ' every line of a voucher repeats the same optional field values.
                            Dim tmpstr As String = "select * from vchotherinfo where vchcode=" & rsList.Fields("vchcode").Value & ""
                            Dim rs1 As New Recordset
                            rs1 = QueryExecutor.RunSqlQueryReturn(tmpstr, 1)
                            If rs1.RecordCount > 0 Then
                                arrData(c1) = rs1.Fields("op1").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op2").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op3").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op4").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op5").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op6").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op7").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op8").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op9").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op10").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op11").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op12").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op13").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op14").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op15").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op16").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op17").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op18").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op19").Value
                                c1 = c1 + 1
                                arrData(c1) = rs1.Fields("op20").Value
                                c1 = c1 + 1
                            End If
                        End If
                        ' The ListViewItem is built from the whole 91-cell buffer; cells beyond
                        ' the created columns have no header.
                        itmX = New ListViewItem(arrData)
                        ' The Tag packs voucher code, series code, voucher type 3, this voucher's
                        ' running ordinal and the total voucher count, each followed by a
                        ' semicolon. For example "1057;12;3;4;58;" is the fourth of 58 vouchers,
                        ' and code reading the tag must split on ";" in this order.
                        itmX.Tag = rsList.Fields("Vchcode").Value & ";" & rsList.Fields("SeriesCode").Value & ";" & 3 & ";" & tmpCntr1 & ";" & tmpCntr & ";"
                        MastList.Items.Add(itmX)
                        ' Cells 10 to 90 are cleared so optional-field values written for the main
                        ' row do not carry into the detail rows that follow.
                        For tmpClr As Integer = 10 To 90
                            arrData(tmpClr) = ""
                        Next
                        ' Filter 8 lists serial numbers recorded for this item on this voucher
                        ' within the report dates. A green heading row is added only when at least
                        ' one serial row exists, followed by one chocolate row per serial.
                        If ReportFilters.Item(8) = "Y" Then
                            Dim tmpQuery As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsList.Fields("vchcode").Value & " "
                            tmpQuery = tmpQuery & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
                            Dim rsTemp1 As New Recordset
                            rsTemp1 = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                            ' The heading row fills the same leading cells as a continuation line
                            ' and puts the title in the item-name cell, so it lines up under the
                            ' Item Name column.
                            If rsTemp1.RecordCount > 0 Then
                                arrData(0) = ""
                                arrData(1) = ""
                                arrData(2) = ""
                                c1 = 3
                                If ReportFilters.Item(7) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                If ReportFilters.Item(5) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                arrData(c1) = "***** serial no. wise details *****"
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                End If
                                itmX = New ListViewItem(arrData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)
                            End If
                            While rsTemp1.EOF = False
                                ' Rows with vchtype 0 are skipped; the query already requires
                                ' vchtype 3, so each fetched row passes this test.
                                If rsTemp1.Fields("vchtype").Value <> 0 Then
                                    arrData(0) = ""
                                    arrData(1) = ""
                                    arrData(2) = ""
                                    c1 = 3
                                    If ReportFilters.Item(7) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    If ReportFilters.Item(5) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    ' Negative quantities are flipped with * -1 so the serial line
                                    ' always shows a positive quantity, and the v3 value is
                                    ' flipped with it. For example mainqty -3 and v3 -450 show as
                                    ' 3 and 450, each rounded to 2 places. The v3 value is shown
                                    ' only when Price and Amount are on.
                                    If rsTemp1.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = rsTemp1.Fields("serialno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = rsTemp1.Fields("serialno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2)
                                            c1 = c1 + 1
                                        End If
                                    Else
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = rsTemp1.Fields("serialno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value * -1, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = rsTemp1.Fields("serialno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2)
                                            c1 = c1 + 1
                                        End If
                                    End If
                                    ' The cells after the detail text are blanked in column order,
                                    ' qty and unit and then the price pair under filter 6, so
                                    ' values from the previous row do not show under those
                                    ' headers.
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                    End If
                                    ' Detail lines are colored chocolate to set them apart from
                                    ' the green heading and the default-colored voucher lines.
                                    itmX = New ListViewItem(arrData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)

                                End If
                                rsTemp1.MoveNext()
                            End While

                        End If
                        ' Filter 9 repeats the serial-number layout for batch numbers from
                        ' batchdetails, matching the item through mastercode2 instead of itemcode.
                        If ReportFilters.Item(9) = "Y" Then
                            Dim tmpQuery As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsList.Fields("vchcode").Value & " "
                            tmpQuery = tmpQuery & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
                            Dim rsTemp1 As New Recordset
                            rsTemp1 = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                            ' Heading row only when the batch query returned rows, the same as the
                            ' serial section.
                            If rsTemp1.RecordCount > 0 Then
                                arrData(0) = ""
                                arrData(1) = ""
                                arrData(2) = ""
                                c1 = 3
                                If ReportFilters.Item(7) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                If ReportFilters.Item(5) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                arrData(c1) = "***** Batch no. wise details *****"
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                End If
                                itmX = New ListViewItem(arrData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)
                            End If
                            While rsTemp1.EOF = False
                                If rsTemp1.Fields("vchtype").Value <> 0 Then
                                    arrData(0) = ""
                                    arrData(1) = ""
                                    arrData(2) = ""
                                    c1 = 3
                                    If ReportFilters.Item(7) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    If ReportFilters.Item(5) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    ' Sign handling matches the serial section: a negative mainqty
                                    ' and its v3 value are both shown negated.
                                    If rsTemp1.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = rsTemp1.Fields("batchno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = rsTemp1.Fields("batchno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2)
                                            c1 = c1 + 1
                                        End If
                                    Else
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = rsTemp1.Fields("batchno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value * -1, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = rsTemp1.Fields("batchno").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2)
                                            c1 = c1 + 1
                                        End If
                                    End If
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                    End If
                                    itmX = New ListViewItem(arrData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)

                                End If
                                rsTemp1.MoveNext()
                            End While
                        End If
                        ' Filter 10 shows item parameter values. The item's parent group settings
                        ' decide where the parameter labels come from: a ParameterConfigType of 0
                        ' reads the configuration stored under itemgrpcode -1, any other value
                        ' reads the configuration of the item's own parent group.
                        If ReportFilters.Item(10) = "Y" Then
                            Dim tmpParGrpType As MasterConfig.udtMasterItemGrp
                            Dim tmpQuery As String
                            tmpParGrpType = ig.LoadItemGrpMaster([as].MasterCode2ParGrpCode(rsList.Fields("mastercode1").Value))
                            If tmpParGrpType.ParameterConfigType = 0 Then
                                tmpQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                            Else
                                tmpQuery = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")"
                            End If
                            Dim rsParCfg As New Recordset
                            rsParCfg = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                            ' Each configuration row gives a parameter count and up to five labels
                            ' p1 to p5, and for each such row the item's parameter lines for this
                            ' voucher and date range are fetched and listed.
                            While rsParCfg.EOF = False
                                ' Cells 0 to 8 are blanked for each configuration row before its
                                ' heading and lines are built.
                                arrData(0) = ""
                                arrData(1) = ""
                                arrData(2) = ""
                                arrData(3) = ""
                                arrData(4) = ""
                                arrData(5) = ""
                                arrData(6) = ""
                                arrData(7) = ""
                                arrData(8) = ""
                                ' numberofparameter decides how many label and value pairs each
                                ' detail line shows.
                                Dim numparm As Object = rsParCfg.Fields("numberofparameter").Value
                                ' munit resolves the unit name in one step: the item's master
                                ' field v1 gives the unit code, and the outer lookup returns that
                                ' code's name.
                                tmpQuery = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsList.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsList.Fields("mastercode1").Value & ""
                                tmpQuery = tmpQuery & " and vchcode=" & rsList.Fields("Vchcode").Value & " and vchtype=" & 3 & ""
                                tmpQuery = tmpQuery & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
                                Dim rs1 As New Recordset
                                rs1 = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                                ' The green heading is added only when this configuration row has
                                ' matching parameter lines.
                                If rs1.RecordCount > 0 Then
                                    arrData(0) = ""
                                    arrData(1) = ""
                                    arrData(2) = ""
                                    c1 = 3
                                    If ReportFilters.Item(7) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    If ReportFilters.Item(5) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    arrData(c1) = "***** Parameters wise details *****"
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                    End If
                                    itmX = New ListViewItem(arrData)
                                    itmX.ForeColor = Color.Green
                                    MastList.Items.Add(itmX)
                                    While rs1.EOF = False
                                        arrData(0) = ""
                                        arrData(1) = ""
                                        arrData(2) = ""
                                        c1 = 3
                                        If ReportFilters.Item(7) = "Y" Then
                                            arrData(c1) = " "
                                            c1 = c1 + 1
                                        End If
                                        If ReportFilters.Item(5) = "Y" Then
                                            arrData(c1) = " "
                                            c1 = c1 + 1
                                        End If
                                        ' Each line shows P1 to Pn with the configured label in
                                        ' brackets and the parameter value's name from
                                        ' MasterParameterCode2Name, then the quantity and unit.
                                        ' For example with two parameters: "P1(Size) : L ,
                                        ' P2(Colour) : Red , Qty : 4(Pcs)". A negative quantity is
                                        ' shown negated.
                                        If rs1.Fields("mainqty").Value >= 0 Then
                                            If numparm = 1 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 2 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 3 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 4 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & rsParCfg.Fields("p4").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para4").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 5 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & rsParCfg.Fields("p4").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para4").Value) & " , P5(" & rsParCfg.Fields("p5").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para5").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            End If
                                        Else
                                            ' The negative-quantity branch builds the same text
                                            ' with mainqty multiplied by -1, so the line always
                                            ' shows a positive count.
                                            If numparm = 1 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 2 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 3 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 4 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & rsParCfg.Fields("p4").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para4").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            ElseIf numparm = 5 Then
                                                arrData(c1) = "P1(" & rsParCfg.Fields("p1").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para1").Value) & " , P2(" & rsParCfg.Fields("p2").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para2").Value) & " , P3(" & rsParCfg.Fields("p3").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para3").Value) & " , P4(" & rsParCfg.Fields("p4").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para4").Value) & " , P5(" & rsParCfg.Fields("p5").Value & ")" & " : " & [as].MasterParameterCode2Name(rs1.Fields("para5").Value) & " , Qty : " & FRound(rs1.Fields("mainqty").Value * -1, 2) & "(" & rs1.Fields("munit").Value & ")"
                                                c1 = c1 + 1
                                            End If
                                        End If
                                        ' When numberofparameter is not between 1 and 5, no text
                                        ' is written and c1 is not advanced, so this assignment
                                        ' leaves the parameter cell empty.
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = ""
                                            c1 = c1 + 1
                                            arrData(c1) = ""
                                            c1 = c1 + 1
                                        End If
                                        itmX = New ListViewItem(arrData)
                                        itmX.ForeColor = Color.Chocolate
                                        MastList.Items.Add(itmX)
                                        rs1.MoveNext()
                                    End While
                                End If
                                ' Advancing the configuration recordset ends the loop; with
                                ' several configuration rows the same parameter lines are listed
                                ' once per row.
                                rsParCfg.MoveNext()
                            End While

                        End If
                        ' Filter 11 lists MRP-wise quantities from itemmrpwisedetails with the
                        ' same heading and line layout as the serial and batch sections, prefixing
                        ' each line with "MRP:".
                        If ReportFilters.Item(11) = "Y" Then
                            Dim tmpQuery As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsList.Fields("mastercode1").Value & " and vchtype=" & 3 & " and vchcode=" & rsList.Fields("vchcode").Value & ""
                            tmpQuery = tmpQuery & " and dated >= " & d(CDate(ReportFilters.Item(1))) & "  and dated <= " & d(CDate(ReportFilters.Item(2))) & " "
                            Dim rsTemp1 As New Recordset
                            rsTemp1 = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                            ' Heading row only when MRP lines exist for this item and voucher.
                            If rsTemp1.RecordCount > 0 Then
                                arrData(0) = ""
                                arrData(1) = ""
                                arrData(2) = ""
                                c1 = 3
                                If ReportFilters.Item(7) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                If ReportFilters.Item(5) = "Y" Then
                                    arrData(c1) = " "
                                    c1 = c1 + 1
                                End If
                                arrData(c1) = "***** MRP wise details *****"
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                                If ReportFilters.Item(6) = "Y" Then
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                End If
                                itmX = New ListViewItem(arrData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)
                            End If
                            While rsTemp1.EOF = False
                                If rsTemp1.Fields("vchtype").Value <> 0 Then
                                    arrData(0) = ""
                                    arrData(1) = ""
                                    arrData(2) = ""
                                    c1 = 3
                                    If ReportFilters.Item(7) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    If ReportFilters.Item(5) = "Y" Then
                                        arrData(c1) = " "
                                        c1 = c1 + 1
                                    End If
                                    ' As in the serial section, a negative mainqty and its v3
                                    ' value are negated for display, and v3 is shown only when
                                    ' Price and Amount are on.
                                    If rsTemp1.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = "MRP:" & rsTemp1.Fields("mrp").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = "MRP:" & rsTemp1.Fields("mrp").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value, 2)
                                            c1 = c1 + 1
                                        End If
                                    Else
                                        If ReportFilters.Item(6) = "Y" Then
                                            arrData(c1) = "MRP:" & rsTemp1.Fields("mrp").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & FRound(rsTemp1.Fields("v3").Value * -1, 2)
                                            c1 = c1 + 1
                                        Else
                                            arrData(c1) = "MRP:" & rsTemp1.Fields("mrp").Value & " " & Space(5) & " " & FRound(rsTemp1.Fields("mainqty").Value * -1, 2)
                                            c1 = c1 + 1
                                        End If
                                    End If
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    arrData(c1) = ""
                                    c1 = c1 + 1
                                    If ReportFilters.Item(6) = "Y" Then
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                        arrData(c1) = ""
                                        c1 = c1 + 1
                                    End If
                                    itmX = New ListViewItem(arrData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)

                                End If
                                rsTemp1.MoveNext()
                            End While
                        End If
                    Else
                        ' Cancelled rows are shown only when filter 12 is "Y": date and number as
                        ' usual, "Cancelled" in the party cell, and five empty cells plus the
                        ' price pair under filter 6. They add nothing to the footer totals, do not
                        ' advance tmpCntr1 and get no Tag.
                        If ReportFilters.Item(12) = "Y" Then
                            If Comp_CompanyDateType = UserDateType Then
                                arrData(0) = Format(rsList.Fields("dated").Value)
                            Else
                                arrData(0) = Strings.Format(rsList.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            arrData(1) = Trim(rsList.Fields("vchno").Value)
                            arrData(2) = "Cancelled"
                            ' These five blanks cover cells 3 to 7 whatever tax and material
                            ' columns are on, so the fixed count does not follow the column layout
                            ' used by live lines.
                            c1 = 3
                            arrData(c1) = ""
                            c1 = c1 + 1
                            arrData(c1) = ""
                            c1 = c1 + 1
                            arrData(c1) = ""
                            c1 = c1 + 1
                            arrData(c1) = ""
                            c1 = c1 + 1
                            arrData(c1) = ""
                            c1 = c1 + 1
                            If ReportFilters.Item(6) = "Y" Then
                                arrData(c1) = ""
                                c1 = c1 + 1
                                arrData(c1) = ""
                                c1 = c1 + 1
                            End If
                            itmX = New ListViewItem(arrData)
                            itmX.ForeColor = Color.Chocolate
                            MastList.Items.Add(itmX)
                        End If
                    End If
                    ' Advancing happens for every row kind, including cancelled rows that are not
                    ' shown, so the loop always reaches EOF unless reportAbort stops it.
                    rsList.MoveNext()
                End If
            End While
            ' Normal completion sets the same flags as the early exit at the top, then hides the
            ' progress bar and lets the form repaint.
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()


        End If
    End Sub


End Class
