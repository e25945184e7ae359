' Builds the internal challan issue or receipt voucher list in a ListView from the series, date
' range and display switches held in ReportFilters, unless a refresh is pending and a reload has
' already run. A count query supplies the voucher total that is stored in each row's Tag. A
' voucher query drives the outer loop, and for each voucher that is not cancelled an item query
' yields one row per item, optionally followed by serial, batch, parameter and MRP detail rows.
' Quantity and amount totals accumulate into Throw_Total_Footer at the index of their column, and
' the TmpSrNo field counts vouchers to drive the progress bar. AppGlobals.reportAbort is read
' inside the loop and is set to True when the method finishes, so a caller has to clear it before
' each rebuild.
Partial Public Class ReportTransactionList
    ' The row counter the progress bar of the internal challan list is driven by.
    Private TmpSrNo As Long
    ''' <summary>
    ''' All arguments are passed by reference: the form's controls plus its report state.
    ''' ReportFilters is read by index: 0 is a series name or "--All Series--", 1 and 2 are the date
    ''' bounds, 3 is the master1 column used for the item name, and 4 to 11 are "Y"/"N" switches.
    ''' Throw_Total_Footer receives per-column totals, and ReportReload is set to True once a
    ''' rebuild starts. ReportID selects the voucher type. SelectedMaster is not read in this
    ''' method.
    ''' </summary>
    Sub loadIntChallanList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef ReportID As String)
        Dim SVRREPOBJ As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim MASPOBJ As GALRAZO.MasterService = AppGlobals.MasterData
        Dim REPTRANQREYOBJ As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim AllItemGrpMst As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim REPGRPOBJ As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim tmpCustomOptionalFld As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' With Refresh Report ticked and a reload already done, nothing is rebuilt. The list keeps
        ' its current rows, the enter and abort flags are set just as at the end of a full build,
        ' and DoEvents lets the hidden progress bar repaint before returning.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' The integer -1 is converted to the string "-1". If tag series grouping is off, or
            ' the tag lookup finds no row, any "seriescode in (...)" clause built from this value
            ' becomes "in (-1)".
            Dim vchCodeList As String = -1
            ' With tag series grouping enabled for the user, the p1 field of the mastertype 51
            ' record whose code is TagSeriesGroup is copied as is. It is spliced into SQL IN lists
            ' later, so it has to hold a comma-separated list of series codes.
            If REPGRPOBJ.GeneralDetails.EnableTagSeriesGroup = True Then
                Dim TagRs As New ADODB.Recordset
                TagRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
                Dim BSQLQuery As String = "select top 1 p1 from master1  where mastertype=51 and code =" & REPGRPOBJ.GeneralDetails.TagSeriesGroup & " "
                TagRs = REPTRANQREYOBJ.RunSqlQueryReturn(BSQLQuery, 1)
                ' Fields is read only when a row came back, so an empty result keeps the "-1"
                ' default.
                If TagRs.RecordCount > 0 Then
                    vchCodeList = TagRs.Fields("p1").Value
                End If
            End If
            ' Twenty flags, one per optional-field slot of a series. They start as False and are
            ' raised only when a single series is chosen and its configuration asks for them.
            Dim EnableOptional1 As Boolean, EnableOptional2 As Boolean, EnableOptional3 As Boolean, EnableOptional4 As Boolean, EnableOptional5 As Boolean, EnableOptional6 As Boolean, EnableOptional7 As Boolean, EnableOptional8 As Boolean, EnableOptional9 As Boolean, EnableOptional10 As Boolean, EnableOptional11 As Boolean, EnableOptional12 As Boolean, EnableOptional13 As Boolean, EnableOptional14 As Boolean, EnableOptional15 As Boolean, EnableOptional16 As Boolean, EnableOptional17 As Boolean, EnableOptional18 As Boolean, EnableOptional19 As Boolean, EnableOptional20 As Boolean
            Dim VchType As Long = 0
            ' VchType feeds every query below. A ReportID that matches neither name leaves it at
            ' 0, so the queries then filter on vchtype=0 and the heading is not changed.
            If ReportID = "IntChallanOutList" Then VchType = SOURCEFORMTYPE.frmintChallanOUT
            If ReportID = "IntChallanInList" Then VchType = SOURCEFORMTYPE.frmintChallanin
            ' The OptionalWindow configuration is loaded only for one chosen series, whose name is
            ' first turned into a code for this voucher type. OptFld n raises the first n flags.
            ' For example, OptFld 3 raises flags 1 to 3, which later add columns captioned from
            ' udtMasterOptionalFld(0) to (2). Values of 0, below 0 or above 20 raise none.
            If ReportFilters(0) <> "--All Series--" Then
                tmpCustomOptionalFld = SVRREPOBJ.LoadVoucherSeriesConfig(MASPOBJ.MasterSeriesName2Code(ReportFilters(0), VchType), "OptionalWindow", 0)
                If tmpCustomOptionalFld.OptFld = 1 Then
                    EnableOptional1 = True
                ElseIf tmpCustomOptionalFld.OptFld = 2 Then
                    EnableOptional1 = True : EnableOptional2 = True
                ElseIf tmpCustomOptionalFld.OptFld = 3 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True
                ElseIf tmpCustomOptionalFld.OptFld = 4 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True
                ElseIf tmpCustomOptionalFld.OptFld = 5 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True
                ElseIf tmpCustomOptionalFld.OptFld = 6 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True
                ElseIf tmpCustomOptionalFld.OptFld = 7 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True
                ElseIf tmpCustomOptionalFld.OptFld = 8 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True
                ElseIf tmpCustomOptionalFld.OptFld = 9 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True
                ElseIf tmpCustomOptionalFld.OptFld = 10 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True
                ElseIf tmpCustomOptionalFld.OptFld = 11 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True
                ElseIf tmpCustomOptionalFld.OptFld = 12 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True
                ElseIf tmpCustomOptionalFld.OptFld = 13 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True
                ElseIf tmpCustomOptionalFld.OptFld = 14 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True
                ElseIf tmpCustomOptionalFld.OptFld = 15 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True
                ElseIf tmpCustomOptionalFld.OptFld = 16 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True : EnableOptional16 = True
                ElseIf tmpCustomOptionalFld.OptFld = 17 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True : EnableOptional16 = True : EnableOptional17 = True
                ElseIf tmpCustomOptionalFld.OptFld = 18 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True : EnableOptional16 = True : EnableOptional17 = True : EnableOptional18 = True
                ElseIf tmpCustomOptionalFld.OptFld = 19 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True : EnableOptional16 = True : EnableOptional17 = True : EnableOptional18 = True : EnableOptional19 = True
                ElseIf tmpCustomOptionalFld.OptFld = 20 Then
                    EnableOptional1 = True : EnableOptional2 = True : EnableOptional3 = True : EnableOptional4 = True : EnableOptional5 = True : EnableOptional6 = True : EnableOptional7 = True : EnableOptional8 = True : EnableOptional9 = True : EnableOptional10 = True : EnableOptional11 = True : EnableOptional12 = True : EnableOptional13 = True : EnableOptional14 = True : EnableOptional15 = True : EnableOptional16 = True : EnableOptional17 = True : EnableOptional18 = True : EnableOptional19 = True : EnableOptional20 = True
                End If
            End If
            ' Set before the rebuild starts, so a later call with Refresh Report ticked takes the
            ' early branch instead of rebuilding.
            ReportReload = True
            If ReportID = "IntChallanOutList" Then
                LableHading.Text = "List of Internal Challan Issue Vouchers"
            ElseIf ReportID = "IntChallanInList" Then
                LableHading.Text = "List of Internal Challan Receipt Vouchers"
            End If
            ' Items and columns are cleared, then the header and footer labels are reloaded, and
            ' only then are columns re-added. The column order below is the same order in which
            ' the row loop writes cells.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Throw_Total_Footer is handed to LoadReportHeaderFooter together with the labels
            ' before any row adds into it. The row loop then treats a blank slot as zero.
            Call LoadReportHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The narrow first column exists only when ReportFilters(11) is "Y". It holds the "*"
            ' marker for vouchers whose approval status is 0. The item-row and cancelled-row
            ' writers add one leading cell under the same condition, so their later cells stay
            ' under the right columns.
            If ReportFilters(11) = "Y" Then MastList.Columns.Add("", 15, HorizontalAlignment.Center)
            ' With the marker column, the order is marker, Date, Vch No, Mode Type, Receiver,
            ' Source, Item Name, Quantity, Amount when shown, Short Narration, then optional
            ' fields. Without it everything moves one to the left, so Quantity sits at index 6 and
            ' Amount at 7. These are also the Throw_Total_Footer indexes that receive their
            ' totals.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Mode Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Receiver", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Source", 150, HorizontalAlignment.Left)
            If ReportFilters(5) = "N" And ReportFilters(6) = "N" And ReportFilters(7) = "N" And ReportFilters(8) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If
            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            ' The Amount column is added only when ReportFilters(4) is "Y". The loop writes amount
            ' cells and amount totals under the same test, so the cells after it keep their
            ' alignment.
            If ReportFilters(4) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
            ' Optional-field columns follow Short Narration when ReportFilters(10) is "Y". For one
            ' series, only the enabled slots are added, captioned from its configuration. For all
            ' series, twenty columns with the fixed captions Op1 to Op20 are added.
            If ReportFilters(10) = "Y" Then
                If ReportFilters(0) <> "--All Series--" Then
                    ' Slot n of the configuration is read at index n-1, so flag 1 uses
                    ' udtMasterOptionalFld(0) and flag 20 uses udtMasterOptionalFld(19).
                    If EnableOptional1 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional2 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional3 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional4 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional5 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional6 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional7 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional8 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional9 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional10 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional11 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional12 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional13 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional14 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional15 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional16 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional17 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional18 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional19 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    If EnableOptional20 = True Then MastList.Columns.Add(tmpCustomOptionalFld.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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

            ' A single buffer of 201 cells (indexes 0 to 200) is reused for every ListViewItem.
            ' Each item is built from the buffer's contents at the moment it is created, so the
            ' cells have to be reset between rows.
            Dim RowData(200) As String
            ' Holds the code of the voucher whose item row was written last. It starts at 0 and is
            ' carried across the outer loop. The first item row of a new voucher therefore gets
            ' the date, number and mode, and later item rows of the same voucher leave them blank.
            Dim Tmp_VchCode As Double = 0
            ' Holds the index of the next cell to write. Each writer resets it to 0 and advances
            ' it once per cell, including blank cells, so that positions match the columns.
            Dim tmpcolumn As Double = 0
            List_ColumnHdr("IntChallanOutList", MastList)
            ' Details view is what makes the added columns and subitems visible. Full-row and
            ' multiple selection let whole rows be picked.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            Dim itmX As ListViewItem
            ' Counts the vouchers that produced at least one item row. The value goes into each
            ' item row's Tag next to vchcnt.
            Dim tmpSrNo1 As Long = 0
            Dim vchcnt As Long = 0
            ' Counts the rows of the derived table v. The first half groups tran2 item lines of
            ' this voucher type per date, code, number and series within the date range. The
            ' second half adds the cancelled tran1 vouchers in the same range. The count applies
            ' the approval condition and the dates but no series condition.
            Dim EntrySQLQuery As String = "select count(vchcode) as entryno from(select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & VchType & " and trantype in (1,1001) "
            ' When ReportFilters(11) is "N", only vouchers whose tran1 record has v40 <> 0 or
            ' approvalstatus=0 are kept. The same condition is repeated in the second half and in
            ' the voucher query.
            If ReportFilters(11) = "N" Then EntrySQLQuery = EntrySQLQuery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & VchType & " )  "

            ' Both date bounds are inclusive. They come from ReportFilters(1) and (2) through
            ' CDate, so those entries have to be parseable as dates or CDate throws before any
            ' query runs.
            EntrySQLQuery = EntrySQLQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
            EntrySQLQuery = EntrySQLQuery & " group by dated,vchcode,vchno,seriescode"
            EntrySQLQuery = EntrySQLQuery & " union all "
            EntrySQLQuery = EntrySQLQuery & " select dated,vchcode,vchno,seriescode,cancelled as cancel,(select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & VchType & " and cancelled<>0"
            If ReportFilters(11) = "N" Then EntrySQLQuery = EntrySQLQuery & " and (v40 <> 0 or approvalstatus=0) "
            EntrySQLQuery = EntrySQLQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
            ' The alias v is required for the outer count over the derived table. Grouping the
            ' second half by cancelled, v1 and v2 as well lets those columns appear in its select
            ' list.
            EntrySQLQuery = EntrySQLQuery & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2) as v"
            Dim Rs As New ADODB.Recordset
            Rs = REPTRANQREYOBJ.RunSqlQueryReturn(EntrySQLQuery, 1)

            ' vchcnt stays 0 when the count query returns no row.
            If Rs.RecordCount > 0 Then
                vchcnt = Rs.Fields("entryno").Value
            End If

            ' Has the same shape as the count query but returns the voucher rows. It adds
            ' approvalstatus, taken from tran1.v40, in both halves. The outer loop reads dated,
            ' vchcode, vchno, cancel, approvalstatus, cmc and gmc from it.
            Dim SQLQuery As String = "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus, (select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & VchType & " and trantype in (1,1001) "
            If ReportFilters(11) = "N" Then SQLQuery = SQLQuery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & VchType & " )  "
            SQLQuery = SQLQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
            SQLQuery = SQLQuery & " group by dated,vchcode,vchno,seriescode"
            SQLQuery = SQLQuery & " union all "
            SQLQuery = SQLQuery & " select dated,vchcode,vchno,seriescode,cancelled as cancel, v40 as approvalstatus, (select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & VchType & " and cancelled<>0 "
            If ReportFilters(11) = "N" Then SQLQuery = SQLQuery & " and (v40 <> 0 or approvalstatus=0) "
            ' These series conditions come after the union, so they bind only to the
            ' cancelled-voucher half. Vouchers from the tran2 half are narrowed to the series
            ' later by the per-voucher item query, which returns no rows for a voucher of another
            ' series.
            If ReportFilters(0) <> "--All Series--" Then
                SQLQuery = SQLQuery & " and seriescode = " & MASPOBJ.MasterSeriesName2Code(ReportFilters(0), VchType) & " "
            ElseIf REPGRPOBJ.GeneralDetails.EnableTagSeriesGroup = True Then
                SQLQuery = SQLQuery & " and seriescode in (" & vchCodeList & ") "
            End If
            SQLQuery = SQLQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
            SQLQuery = SQLQuery & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2 , v40 "


            Dim Rs1 As New ADODB.Recordset
            Rs1 = REPTRANQREYOBJ.RunSqlQueryReturn(SQLQuery, 1)
            ' TmpSrNo starts at 1 and goes up after each progress update, so with 4 vouchers the
            ' bar shows 25, 50, 75 and 100. The Double result is converted to the integer Value.
            ' With 3 vouchers, 33.33 becomes 33, 66.67 becomes 67 and the last becomes 100.
            TmpSrNo = 1
            While Rs1.EOF = False
                ' Checked once per voucher. Leaving here keeps the rows already added and skips
                ' the closing flag update and the hiding of the progress bar.
                If AppGlobals.reportAbort = True Then Exit Sub
                PrgressBar.Value = (TmpSrNo / Rs1.RecordCount) * 100 : TmpSrNo = TmpSrNo + 1
                ' cancel is the voucher's tran1.Cancelled value. A value of 0 takes the item path.
                ' Any other value takes the cancelled path, which adds a row only when
                ' ReportFilters(9) is "Y".
                If Rs1.Fields("cancel").Value = 0 Then
                    ' Fetches the item lines of this one voucher, one row per item (mastercode1),
                    ' with v145 summed as gqty and v151 summed as gamt. The item name comes from
                    ' whichever master1 column ReportFilters(3) names. Ordering by date, number
                    ' and code keeps a voucher's rows together for the Tmp_VchCode test.
                    Dim TransSQLQuery As String = " select SeriesCode ,dated ,vchcode , vchno ,MatIssRecType,AdjRecType, mastercode1,"
                    TransSQLQuery = TransSQLQuery & " (select " & ReportFilters(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                    TransSQLQuery = TransSQLQuery & " sum(v145) as gqty, "
                    TransSQLQuery = TransSQLQuery & " sum(v151) as gamt "

                    TransSQLQuery = TransSQLQuery & " from tran2 "
                    TransSQLQuery = TransSQLQuery & " where trantype in (1,1001)  and vchcode = " & Rs1.Fields("vchcode").Value & " and vchtype=" & VchType & ""
                    ' With all series and tag grouping, only the tagged series pass. With all
                    ' series and no tag grouping, series code 1491 is left out. With one chosen
                    ' series, only its code passes, so vouchers of other series yield no item
                    ' rows.
                    If ReportFilters(0) = "--All Series--" Then
                        If REPGRPOBJ.GeneralDetails.EnableTagSeriesGroup = True Then
                            TransSQLQuery = TransSQLQuery & " and seriescode in (" & vchCodeList & ") "
                        End If
                        If REPGRPOBJ.GeneralDetails.EnableTagSeriesGroup = False Then
                            TransSQLQuery = TransSQLQuery & " and seriescode <> 1491  "
                        End If
                    Else
                        TransSQLQuery = TransSQLQuery & " and seriescode = " & MASPOBJ.MasterSeriesName2Code(ReportFilters(0), VchType) & "  "
                    End If
                    TransSQLQuery = TransSQLQuery & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
                    ' date filtring
                    TransSQLQuery = TransSQLQuery & "  group by vchcode ,SeriesCode ,dated ,vchcode ,MatIssRecType,AdjRecType, vchno,mastercode1 order by dated,vchno,vchcode "
                    Dim Rs2 As New ADODB.Recordset
                    ' An empty result skips the row loop. The voucher then adds no rows and does
                    ' not raise tmpSrNo1.
                    Rs2 = REPTRANQREYOBJ.RunSqlQueryReturn(TransSQLQuery, 1)
                    ' The labels are rewritten with the same values for every voucher that is not
                    ' cancelled.
                    If ReportFilters(11) = "Y" Then Lbl_Footer3.Text = " * Unapproved Vouchers" : Lbl_Footer3.ForeColor = Color.Maroon
                    ' The series and date-range labels are written only inside this branch. If no
                    ' voucher reaches it, they keep whatever LoadReportHeaderFooter left in them.
                    Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
                    ' Companies set to EnglishDate get GetDateInFormat. Any other date type gets a
                    ' fixed dd-MM-yyyy rendering of the filter dates. Item rows and cancelled rows
                    ' use the same rule.
                    If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                        Lbl_Header5.Text = "From : " & GetDateInFormat(ReportFilters(1)) & " To : " & GetDateInFormat(ReportFilters(2))
                    Else
                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                    End If
                    While Rs2.EOF = False
                        ' Only cells 0 to 16 are reset here. Cells from 8 upward were already
                        ' blanked after the previous item row was added, and cells past 16 are
                        ' rewritten only when optional fields are shown.
                        RowData(0) = ""
                        RowData(1) = ""
                        RowData(2) = ""
                        RowData(3) = ""
                        RowData(4) = ""
                        RowData(5) = ""
                        RowData(6) = ""
                        RowData(7) = ""
                        RowData(8) = ""
                        RowData(9) = ""
                        RowData(10) = ""
                        RowData(11) = ""
                        RowData(12) = ""
                        RowData(13) = ""
                        RowData(14) = ""
                        RowData(15) = ""
                        RowData(16) = ""
                        tmpcolumn = 0
                        ' On the first row of a voucher, tmpSrNo1 goes up and the date, number and
                        ' mode are written. Later rows of the same voucher take the Else branch,
                        ' which writes blanks in those three cells but the same receiver, source,
                        ' item, quantity and amount. For example, if the first voucher has items A
                        ' and B, row A shows its date and number, row B shows blanks there, and
                        ' both carry serial 1 in their Tag.
                        If Tmp_VchCode <> Rs2.Fields("vchcode").Value Then
                            tmpSrNo1 = tmpSrNo1 + 1
                            If ReportFilters(11) = "Y" Then
                                ' approvalstatus is tran1.v40 from the voucher query. A value of 0
                                ' puts "*" in the marker cell, and any other value leaves the
                                ' reset blank. The marker cell is consumed in both cases.
                                If Rs1.Fields("approvalstatus").Value = 0 Then RowData(tmpcolumn) = "*"
                                tmpcolumn = tmpcolumn + 1
                            End If
                            If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                                RowData(tmpcolumn) = GetDateInFormat(Rs2.Fields("dated").Value)
                            Else
                                RowData(tmpcolumn) = Format(Rs2.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Trim$(Rs2.Fields("vchno").Value) : tmpcolumn = tmpcolumn + 1
                            ' For issues, the mode text comes from MatIssRecType, where 0 is shown
                            ' as Fixed Mode. For receipts, it comes from AdjRecType. A value not
                            ' listed still consumes the cell with an empty string so that the
                            ' following cells stay aligned.
                            If VchType = SOURCEFORMTYPE.frmintChallanOUT Then
                                If Rs2.Fields("MatIssRecType").Value = 0 Then
                                    RowData(tmpcolumn) = "Fixed Mode" : tmpcolumn = tmpcolumn + 1
                                ElseIf Rs2.Fields("MatIssRecType").Value = MIRECTYPE.Consumption Then
                                    RowData(tmpcolumn) = "Consumption" : tmpcolumn = tmpcolumn + 1
                                ElseIf Rs2.Fields("MatIssRecType").Value = MIRECTYPE.JobIssue Then
                                    RowData(tmpcolumn) = "Job Issue" : tmpcolumn = tmpcolumn + 1
                                Else
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                End If
                            Else
                                If Rs2.Fields("AdjRecType").Value = adjrectype.StockTransfer Then
                                    RowData(tmpcolumn) = "Against Stock Transfer" : tmpcolumn = tmpcolumn + 1
                                ElseIf Rs2.Fields("AdjRecType").Value = adjrectype.ProcessTransfer Then
                                    RowData(tmpcolumn) = "Against Process Transfer" : tmpcolumn = tmpcolumn + 1
                                Else
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                End If
                            End If
                            ' gmc, the master1 name for tran1.v2, fills the Receiver column. cmc,
                            ' the name for tran1.v1, fills the Source column.
                            RowData(tmpcolumn) = Rs1.Fields("gmc").Value : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Rs1.Fields("cmc").Value : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Rs2.Fields("itemName").Value : tmpcolumn = tmpcolumn + 1
                            ' Negative sums are shown and totalled as their absolute value. For
                            ' example, a gqty of -5 is formatted from 5 and adds 5 to the total
                            ' slot at the Quantity index. A blank slot is first set to "0" so that
                            ' CDbl does not fail on an empty string. After each addition the
                            ' running total goes through CalculateAmount with 2 and is stored back
                            ' as text.
                            If Rs2.Fields("gqty").Value >= 0 Then
                                RowData(tmpcolumn) = GetQtyDecimalFormated_WithoutComma(Rs2.Fields("gqty").Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gqty").Value), 2)
                                tmpcolumn = tmpcolumn + 1
                            Else
                                RowData(tmpcolumn) = GetQtyDecimalFormated_WithoutComma(Rs2.Fields("gqty").Value * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gqty").Value * -1), 2)
                                tmpcolumn = tmpcolumn + 1
                            End If
                            ' The amount cell and its total exist only when ReportFilters(4) is
                            ' "Y", matching the optional Amount column. Negative amounts are made
                            ' positive in the same way as quantities.
                            If ReportFilters(4) = "Y" Then
                                'Amount
                                If Rs2.Fields("gamt").Value >= 0 Then
                                    ' The cell uses DefaultInfoSettings.CurrencyDecimalPlace, but the
                                    ' running total is passed to CalculateAmount with 2. The
                                    ' footer and the cells can therefore show different decimal
                                    ' counts.
                                    RowData(tmpcolumn) = CalculateAmount(Rs2.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                    Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gamt").Value), 2)
                                    tmpcolumn = tmpcolumn + 1
                                Else : RowData(tmpcolumn) = CalculateAmount(Rs2.Fields("gamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                    Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gamt").Value * -1), 2)
                                    tmpcolumn = tmpcolumn + 1
                                End If
                            End If
                            ' The Short Narration cell is written as blank.
                            RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        Else
                            If ReportFilters(11) = "Y" Then
                                If Rs1.Fields("approvalstatus").Value = 0 Then RowData(tmpcolumn) = "*"
                                tmpcolumn = tmpcolumn + 1
                            End If
                            ' A follow-on item row of the same voucher leaves the date, number and
                            ' mode cells blank. The rest is filled and totalled as for the first
                            ' row.
                            RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Rs1.Fields("gmc").Value : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Rs1.Fields("cmc").Value : tmpcolumn = tmpcolumn + 1
                            RowData(tmpcolumn) = Rs2.Fields("itemName").Value : tmpcolumn = tmpcolumn + 1
                            'Quantity
                            If Rs2.Fields("gqty").Value >= 0 Then
                                RowData(tmpcolumn) = GetQtyDecimalFormated_WithoutComma(Rs2.Fields("gqty").Value, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gqty").Value), 2)
                                tmpcolumn = tmpcolumn + 1
                            Else
                                RowData(tmpcolumn) = GetQtyDecimalFormated_WithoutComma(Rs2.Fields("gqty").Value * -1, InventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gqty").Value * -1), 2)
                                tmpcolumn = tmpcolumn + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                'Amount
                                If Rs2.Fields("gamt").Value >= 0 Then
                                    RowData(tmpcolumn) = CalculateAmount(Rs2.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                    Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gamt").Value), 2)
                                    tmpcolumn = tmpcolumn + 1
                                Else : RowData(tmpcolumn) = CalculateAmount(Rs2.Fields("gamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpcolumn))) = 0 Then Throw_Total_Footer(tmpcolumn) = 0
                                    Throw_Total_Footer(tmpcolumn) = CalculateAmount(CDbl(Throw_Total_Footer(tmpcolumn)) + CDbl(Rs2.Fields("gamt").Value * -1), 2)
                                    tmpcolumn = tmpcolumn + 1
                                End If
                            End If

                            RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        End If
                        ' Recorded only after the row is built, so that the next item row compares
                        ' against this voucher.
                        Tmp_VchCode = Rs2.Fields("vchcode").Value
                        If ReportFilters(10) = "Y" Then
                            ' Optional values are read from vchotherinfo for each item row, so
                            ' every item row of a voucher repeats the same twenty values. When the
                            ' voucher has no vchotherinfo row, these cells are not filled.
                            Dim TmpSqlqry As String = "select * from vchotherinfo where vchcode=" & Rs2.Fields("vchcode").Value & ""
                            Dim Rs4 As New ADODB.Recordset
                            Rs4 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSqlqry, 1)
                            If Rs4.RecordCount > 0 Then
                                RowData(tmpcolumn) = Rs4.Fields("op1").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op2").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op3").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op4").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op5").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op6").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op7").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op8").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op9").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op10").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op11").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op12").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op13").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op14").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op15").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op16").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op17").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op18").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op19").Value : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = Rs4.Fields("op20").Value : tmpcolumn = tmpcolumn + 1
                            End If
                        End If
                        itmX = New ListViewItem(RowData)
                        ' The Tag packs vchcode;seriescode;VchType;voucher serial;voucher count;
                        ' with a trailing semicolon. For example, the third voucher counted out of
                        ' 40, with code 101 in series 5, gets 101;5;<VchType>;3;40;.
                        itmX.Tag = Rs2.Fields("vchcode").Value & ";" & Rs2.Fields("seriescode").Value & ";" & VchType & ";" & tmpSrNo1 & ";" & vchcnt & ";"
                        ' Unapproved vouchers are coloured maroon only when the marker column is
                        ' shown, the same condition under which "*" is written.
                        If ReportFilters(11) = "Y" And Rs1.Fields("approvalstatus").Value = 0 Then itmX.ForeColor = Color.Maroon
                        MastList.Items.Add(itmX)
                        ' Cells from 8 on are blanked so later rows do not carry this row's values.
                        For TmpIdx As Integer = 8 To UBound(RowData)
                            RowData(TmpIdx) = ""
                        Next
                        '2D Report
                        '#Serial Wise
                        If ReportFilters(5) = "Y" Then
                            ' Detail rows follow the item row they belong to: a green heading row,
                            ' then brown (Chocolate) rows. They fill cells 0 to 7 starting at
                            ' index 0 with no marker cell and put their text in cell 4. Here the
                            ' query fetches the serial numbers of this item in this voucher and
                            ' date range.
                            Dim TmpSQLquery1 As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & Rs2.Fields("mastercode1").Value & " and vchtype=" & VchType & " and vchcode=" & Rs2.Fields("vchcode").Value & " "
                            TmpSQLquery1 = TmpSQLquery1 & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
                            Dim Rs3 As New ADODB.Recordset
                            Rs3 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSQLquery1, 1)
                            tmpcolumn = 0

                            ' The heading row is added only when at least one serial row came
                            ' back, so an item without serials adds nothing.
                            If Rs3.RecordCount > 0 Then
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "***** serial no. wise details *****" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                itmX = New ListViewItem(RowData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)
                            End If
                            While Rs3.EOF = False : tmpcolumn = 0
                                ' Rows whose vchtype is 0 are skipped and add no line.
                                If Rs3.Fields("vchtype").Value <> 0 Then

                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    If Rs3.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            ' The text is the serial, seven spaces (a space,
                                            ' Space(5) and a space), then the absolute quantity
                                            ' through CalculateAmount with 2. When amounts are
                                            ' shown, the absolute v3 follows in the same way. A
                                            ' mainqty of -2 is shown from 2.
                                            RowData(tmpcolumn) = Rs3.Fields("serialno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = Rs3.Fields("serialno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            RowData(tmpcolumn) = Rs3.Fields("serialno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = Rs3.Fields("serialno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    End If
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    itmX = New ListViewItem(RowData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)

                                End If
                                Rs3.MoveNext()
                            End While
                        End If
                        '#Batch Wise
                        If ReportFilters(6) = "Y" Then
                            ' Batch rows use the same layout as serial rows. Here the item is
                            ' matched through mastercode2, the voucher through vchcode and
                            ' vchtype, and the dates by the same inclusive range.
                            Dim TmpSQLquery1 As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & Rs2.Fields("mastercode1").Value & " and vchtype=" & VchType & " and vchcode=" & Rs2.Fields("vchcode").Value & " "
                            TmpSQLquery1 = TmpSQLquery1 & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
                            Dim Rs3 As New ADODB.Recordset
                            Rs3 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSQLquery1, 1)
                            If Rs3.RecordCount > 0 Then
                                tmpcolumn = 0
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "***** Batch wise details *****" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                itmX = New ListViewItem(RowData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)
                            End If
                            While Rs3.EOF = False
                                If Rs3.Fields("vchtype").Value <> 0 Then
                                    tmpcolumn = 0
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    If Rs3.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            RowData(tmpcolumn) = Rs3.Fields("batchno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = Rs3.Fields("batchno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            RowData(tmpcolumn) = Rs3.Fields("batchno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = Rs3.Fields("batchno").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    End If
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    itmX = New ListViewItem(RowData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)
                                End If
                                Rs3.MoveNext()
                            End While
                        End If
                        '#parameter Wise
                        If ReportFilters(7) = "Y" Then
                            Dim TmpSqlQuery2 As String
                            ' TmpSrNo here is a local Object that hides the class field of the
                            ' same name. Storing the parameter count in it therefore does not
                            ' disturb the progress counter.
                            Dim ParameterFlag As MasterConfig.udtMasterItemGrp, TmpSrNo As Object
                            ' The item's parameter group settings decide where the captions come
                            ' from. ParameterConfigType 0 reads the parameterconfig rows with
                            ' itemgrpcode -1. Any other type reads the rows for the item's parent
                            ' group.
                            ParameterFlag = AllItemGrpMst.LoadItemGrpMaster(MASPOBJ.MasterCode2ParGrpCode(Rs2.Fields("mastercode1").Value))
                            If ParameterFlag.ParameterConfigType = 0 Then
                                TmpSqlQuery2 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                            Else
                                TmpSqlQuery2 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & Rs2.Fields("mastercode1").Value & ")"
                            End If
                            Dim Rs3 As New ADODB.Recordset
                            Rs3 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSqlQuery2, 1)
                            ' Makes one pass per parameterconfig row. Cells 0 to 8 are cleared,
                            ' numberofparameter is kept in TmpSrNo, and the item's parameter lines
                            ' for this voucher and date range are fetched, with the name of the
                            ' item's unit master as munit.
                            While Rs3.EOF = False
                                RowData(0) = "" : RowData(1) = "" : RowData(2) = "" : RowData(3) = "" : RowData(4) = "" : RowData(5) = "" : RowData(6) = "" : RowData(7) = "" : RowData(8) = ""
                                Dim TmpSQLquery3 As String
                                TmpSrNo = Rs3.Fields("numberofparameter").Value
                                TmpSQLquery3 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & Rs2.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & Rs2.Fields("mastercode1").Value & ""
                                TmpSQLquery3 = TmpSQLquery3 & " and vchcode=" & Rs2.Fields("Vchcode").Value & " and vchtype=" & VchType & " "
                                TmpSQLquery3 = TmpSQLquery3 & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
                                Dim Rs4 As New ADODB.Recordset
                                Rs4 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSQLquery3, 1)
                                ' A heading row is added for each configuration row that has
                                ' parameter lines. Configuration rows without lines add nothing.
                                If Rs4.RecordCount > 0 Then
                                    tmpcolumn = 0
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "***** Parameters wise details *****" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    itmX = New ListViewItem(RowData)
                                    itmX.ForeColor = Color.Green
                                    MastList.Items.Add(itmX)

                                    While Rs4.EOF = False
                                        tmpcolumn = 0
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        ' numberofparameter from 1 to 5 selects how many caption
                                        ' and value pairs are written. Each value code is turned
                                        ' into a name by MasterParameterCode2Name. With 2, the
                                        ' cell reads P1(<p1>) : <name> , P2(<p2>) : <name> , Qty :
                                        ' <qty>(<unit>). A negative quantity is shown as its
                                        ' absolute value.
                                        If Rs4.Fields("mainqty").Value >= 0 Then
                                            If TmpSrNo = 1 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 2 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 3 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 4 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & "P4(" & Rs3.Fields("p4").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para4").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 5 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & _
                                                                     "P4(" & Rs3.Fields("p4").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para4").Value) & " , " & "P5(" & Rs3.Fields("p5").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para5").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            End If
                                        Else
                                            If TmpSrNo = 1 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value * -1, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 2 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value * -1, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 3 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value * -1, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 4 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & "P4(" & Rs3.Fields("p4").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para4").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value * -1, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            ElseIf TmpSrNo = 5 Then
                                                RowData(tmpcolumn) = "P1(" & Rs3.Fields("p1").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para1").Value) & " , " & "P2(" & Rs3.Fields("p2").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para2").Value) & " , " & "P3(" & Rs3.Fields("p3").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para3").Value) & " , " & "P4(" & Rs3.Fields("p4").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para4").Value) & " , " & "P5(" & Rs3.Fields("p5").Value & ")" & " : " & MASPOBJ.MasterParameterCode2Name(Rs4.Fields("para5").Value) & " , " & "Qty : " & CalculateAmount(Rs4.Fields("mainqty").Value * -1, 2) & "(" & Rs4.Fields("munit").Value & ")"
                                                tmpcolumn = tmpcolumn + 1
                                            End If
                                        End If
                                        ' This extra step skips cell 5, which stays blank from the
                                        ' clearing above, so the three blanks land in cells 6 to
                                        ' 8.
                                        tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                        itmX = New ListViewItem(RowData)
                                        itmX.ForeColor = Color.Chocolate
                                        MastList.Items.Add(itmX)

                                        Rs4.MoveNext()
                                    End While
                                End If
                                Rs3.MoveNext()
                            End While

                        End If
                        '#MRP Wise
                        If ReportFilters(8) = "Y" Then
                            ' MRP rows use the serial-row layout, with the text prefixed by "MRP:"
                            ' and the item matched through itemcode.
                            Dim TmpSQLquery1 As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & Rs2.Fields("mastercode1").Value & " and vchtype=" & VchType & " and vchcode=" & Rs2.Fields("vchcode").Value & ""
                            TmpSQLquery1 = TmpSQLquery1 & " and dated >= " & FormatDateForQuery(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FormatDateForQuery(CDate(ReportFilters(2)), 0, False) & " "
                            Dim Rs3 As New ADODB.Recordset
                            Rs3 = REPTRANQREYOBJ.RunSqlQueryReturn(TmpSQLquery1, 1)
                            If Rs3.RecordCount > 0 Then
                                tmpcolumn = 0
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "***** MRP wise details *****" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                itmX = New ListViewItem(RowData)
                                itmX.ForeColor = Color.Green
                                MastList.Items.Add(itmX)

                            End If
                            While Rs3.EOF = False
                                If Rs3.Fields("vchtype").Value <> 0 Then
                                    tmpcolumn = 0
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    If Rs3.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters(4) = "Y" Then
                                            RowData(tmpcolumn) = "MRP:" & Rs3.Fields("mrp").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = "MRP:" & Rs3.Fields("mrp").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    Else
                                        If ReportFilters(4) = "Y" Then
                                            RowData(tmpcolumn) = "MRP:" & Rs3.Fields("mrp").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("v3").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        Else
                                            RowData(tmpcolumn) = "MRP:" & Rs3.Fields("mrp").Value & " " & Space(5) & " " & CalculateAmount(Rs3.Fields("mainqty").Value * -1, 2)
                                            tmpcolumn = tmpcolumn + 1
                                        End If
                                    End If
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                                    itmX = New ListViewItem(RowData)
                                    itmX.ForeColor = Color.Chocolate
                                    MastList.Items.Add(itmX)

                                End If
                                Rs3.MoveNext()
                            End While
                        End If
                        ' Moves to the next item of the same voucher. When Rs2 is exhausted,
                        ' control returns to the voucher loop.
                        Rs2.MoveNext()
                    End While
                Else
                    ' if the voucher is cancelled
                    If ReportFilters(9) = "Y" Then
                        ' A cancelled voucher appears as a single row only when ReportFilters(9)
                        ' is "Y". The date and number come from the voucher query, "Cancelled"
                        ' fills the Mode Type cell, and blanks follow. The row has no Tag, serial
                        ' or colour, and it adds nothing to the totals.
                        tmpcolumn = 0
                        ' This is a single-line If, so both the blank marker cell and the step
                        ' past it happen only when the marker column exists.
                        If ReportFilters(11) = "Y" Then RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        If AppGlobals.Comp_CompanyDateType = EnglishDate Then
                            RowData(tmpcolumn) = GetDateInFormat(Rs1.Fields("dated").Value)
                        Else
                            RowData(tmpcolumn) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = Trim$(Rs1.Fields("vchno").Value) : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "Cancelled" : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        RowData(tmpcolumn) = "" : tmpcolumn = tmpcolumn + 1
                        itmX = New ListViewItem(RowData)
                        MastList.Items.Add(itmX)
                    End If
                End If
                ' Tmp_VchCode is not touched for cancelled vouchers, so the next item row is
                ' compared against the last voucher that had item rows.
                Rs1.MoveNext()
            End While
            ' Completion sets the same two flags as the early branch. reportAbort stays True until
            ' something outside this method clears it, and DoEvents lets the hidden progress bar
            ' and the filled list repaint.
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        End If
    End Sub


End Class
