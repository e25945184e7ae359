' Builds the list of stock journal vouchers (vchtype 8) in a ListView. First it picks the headers
' and columns from the flags in ReportFilters. It then counts the rows and reads the voucher
' lines, each time with a SQL union of tran2 item lines and cancelled tran1 vouchers, and writes
' one row per line. Within a voucher, only the first line carries the date and number. Rows of
' cancelled vouchers show up as "Canceled" only on request. Serial, batch, parameter and MRP
' detail rows can follow each line. Quantities and amounts are added into Throw_Total_Footer at
' the same index as their column. The shared tmpentercnt and reportAbort flags and the ByRef
' ReportReload let the caller skip a refresh or stop a run part way.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Fills MastList and the header and footer labels in place. The flags used are:
    ''' ReportFilters(0) holds a series name or "--All Series--"; (1) and (2) hold the from and to
    ''' dates; (3) holds a master1 column expression used as the item name. Indices 4 to 14 are
    ''' "Y"/"N" switches for optional columns and detail rows. Throw_Total_Footer must have a slot
    ''' for every column index the row can reach, because totals are written at the same index as
    ''' their cell. SelectedMaster and PrgressBar's minimum are not read here.
    ''' </summary>
    Public Sub loadStkJournalList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Local aliases of the AppGlobals services and settings are used throughout. _g runs every
        ' SQL statement, _as turns codes into names, and _gc and _cur supply the decimal places
        ' for quantity, price and currency.
        Dim _vc As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim _as As GALRAZO.MasterService = AppGlobals.MasterData
        Dim _g As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim _mc As GALRAZO.MasterConfig = AppGlobals.MasterSettings
        Dim master1 As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim _gc As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim _cur As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Comp_CompanyDateType is compared with this constant in three places: the header date
        ' range, each voucher's date cell and each cancelled row's date. On a match, dates go
        ' through FormatCompanyDate; otherwise they use the fixed pattern dd-MM-yyyy.
        Const EntryScreen As String = CompanyDateTypeAD
        ' Holds the optional-window settings for the selected series. It is loaded only when a
        ' single series is chosen. The "--All Series--" path never reads it, and the optional
        ' columns then get the fixed captions Op1 to Op20 instead.
        Dim STKJOptionalSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim pcnt As Long

        ' Vchcode of the last non-cancelled row written. When the next row has a different code,
        ' it is treated as the start of a new voucher and gets full header cells.
        Dim lastvchcode As Double
        Dim lastitemcode As Double
        ' Row buffer used for every list row, main and detail alike. After ReDim it holds indices
        ' 0 to 200. Each cell is written at ColIndex, so its index order must match the column
        ' order built above.
        Dim ReportArray() As String
        ' Count of rows in the count query's union: grouped tran2 item lines plus cancelled tran1
        ' vouchers. It is copied into each main row's Tag after the running voucher number.
        Dim entryNo As Long
        ' Running count of non-cancelled vouchers, increased once per change of vchcode. The first
        ' voucher gets 1. Cancelled vouchers do not increase it.
        Dim Newvch As Long
        ' Position of the next cell in ReportArray and Throw_Total_Footer. It is reset to 0 at the
        ' start of every row and advanced once per cell written, so each column stays at the same
        ' index on every row.
        Dim ColIndex As Double
        Dim Lvitm As ListViewItem
        Dim sqlText As String
        Dim rst As ADODB.Recordset
        Dim rsttran2 As ADODB.Recordset
        Dim rsttran1 As ADODB.Recordset
        Dim rstSerial As ADODB.Recordset
        Dim rstbatch As ADODB.Recordset
        Dim rstparameter As ADODB.Recordset
        Dim rstMRP As ADODB.Recordset
        Dim strDate As String
        Dim Vch As String
        Dim unit As String
        Dim HoldStr As String

        ' OptFld1 to OptFld20 say which of the series' optional field captions become columns.
        ' They all start False and are set only by the cascade below, which runs only for a
        ' specific series.
        Dim OptFld1 As Boolean
        Dim OptFld2 As Boolean
        Dim OptFld3 As Boolean
        Dim OptFld4 As Boolean
        Dim OptFld5 As Boolean
        Dim OptFld6 As Boolean
        Dim OptFld7 As Boolean
        Dim OptFld8 As Boolean
        Dim OptFld9 As Boolean
        Dim OptFld10 As Boolean
        Dim OptFld11 As Boolean
        Dim OptFld12 As Boolean
        Dim OptFld13 As Boolean
        Dim OptFld14 As Boolean
        Dim OptFld15 As Boolean
        Dim OptFld16 As Boolean
        Dim OptFld17 As Boolean
        Dim OptFld18 As Boolean
        Dim OptFld19 As Boolean
        Dim OptFld20 As Boolean

        ' When a refresh is not wanted (RefreshReport checked) and the report has already been
        ' built once (ReportReload True), the list is left as it is. Before returning, the shared
        ' flags are set and the progress bar is hidden, just as at the normal end, and DoEvents
        ' lets the UI repaint.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False

            Application.DoEvents()
            Exit Sub
        End If

        ' Assigning -1 to a String stores the text "-1". If tag series groups are on but no
        ' matching master row is found, the series clauses below become "seriescode in (-1)". If a
        ' row is found, its p1 text is spliced into the IN list unchanged, so it must already be a
        ' comma-separated list of codes.
        Dim reportSeriesList As String = -1
        If master1.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rst1 As New ADODB.Recordset
            rst1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Reads p1 from the first master1 row of mastertype 51 whose code is the user's
            ' TagSeriesGroup. The group code is concatenated directly into the SQL text.
            sqlText = "select top 1 p1 from master1  where mastertype=51 and code =" & master1.GeneralDetails.TagSeriesGroup & " "
            rst1 = _g.RunSqlQueryReturn(sqlText, 1)
            If rst1.RecordCount > 0 Then
                reportSeriesList = rst1.Fields("p1").Value
            End If
        End If
        ' For a specific series, loads its optional-window config and turns OptFld into a run of
        ' flags. A value of n sets OptFld1 through OptFldn. For example, OptFld = 3 sets the first
        ' three flags, so captions udtMasterOptionalFld(0) to (2) become columns. Values outside 1
        ' to 20 set no flag, so no optional caption columns are added.
        If ReportFilters(0) <> "--All Series--" Then
            STKJOptionalSeriesConfig = _vc.LoadVoucherSeriesConfig(_as.MasterSeriesName2Code(ReportFilters(0), 4), "OptionalWindow", 0)
            If STKJOptionalSeriesConfig.OptFld = 1 Then
                OptFld1 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 2 Then
                OptFld1 = True
                OptFld2 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 3 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 4 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 5 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 6 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 7 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 8 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 9 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 10 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 11 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 12 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 13 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 14 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 15 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 16 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 17 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
                OptFld17 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 18 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
                OptFld17 = True
                OptFld18 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 19 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
                OptFld17 = True
                OptFld18 = True
                OptFld19 = True
            ElseIf STKJOptionalSeriesConfig.OptFld = 20 Then
                OptFld1 = True
                OptFld2 = True
                OptFld3 = True
                OptFld4 = True
                OptFld5 = True
                OptFld6 = True
                OptFld7 = True
                OptFld8 = True
                OptFld9 = True
                OptFld10 = True
                OptFld11 = True
                OptFld12 = True
                OptFld13 = True
                OptFld14 = True
                OptFld15 = True
                OptFld16 = True
                OptFld17 = True
                OptFld18 = True
                OptFld19 = True
                OptFld20 = True
            End If
        End If
        ' Marks the report as built for the caller. On the next call with RefreshReport checked,
        ' the early exit above then returns without querying again.
        ReportReload = True
        LableHading.Text = "List of Stock Journal Vouchers"

        ' Both items and columns are cleared, because the column set depends on the filters and
        ' can change between runs.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' Both trackers start at 99999999999.99, a value compared with vchcode and mastercode1.
        ' The first data row then counts as a new voucher, as long as no vchcode equals that
        ' number.
        lastvchcode = CDbl("99999999999.99")
        lastitemcode = CDbl("99999999999.99")

        ' Columns are added in a fixed order that every row builder follows. The order is: an
        ' unnamed marker column (filter 14); Date; Vch No; Open JobCard No (13); W.O. No and
        ' Process Group (11); Item Name; Unit; Material Center (4); Item Generated with Price and
        ' Amount (5); Item Consumed with Price and Amount (5); optional fields (12). Adding,
        ' removing or moving a column here means changing every ColIndex sequence below in the
        ' same way.
        If ReportFilters(14) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("Open JobCard No", 80, HorizontalAlignment.Center)
        End If
        If ReportFilters(11) = "Y" Then
            MastList.Columns.Add("W.O. No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Process Group", 100, HorizontalAlignment.Center)
        End If
        ' Either branch adds the same Item Name column, 330 wide and left aligned, so filters 6 to
        ' 9 do not change this column.
        If ReportFilters(6) = "N" And ReportFilters(7) = "N" And ReportFilters(8) = "N" And ReportFilters(9) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Material Center", 110, HorizontalAlignment.Left)
        End If

        ' The generated and consumed groups each have their own Price and Amount pair, present
        ' only when filter 5 is Y. For example, with filters 14, 13, 11 and 4 all N and filter 5
        ' Y, the indices are Item Name 2, Unit 3, Item Generated 4, Price 5, Amount 6, Item
        ' Consumed 7, Price 8, Amount 9.
        MastList.Columns.Add("Item Generated", 100, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Item Consumed", 100, HorizontalAlignment.Right)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' With a specific series, captions come from the series config, one column per set OptFld
        ' flag, in flag order. With all series, twenty columns named Op1 to Op20 are added. Rows
        ' always fill op1 to op20 from vchotherinfo in order after the consumed group.
        If ReportFilters(12) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If OptFld1 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If OptFld2 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If OptFld3 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If OptFld4 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If OptFld5 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If OptFld6 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If OptFld7 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If OptFld8 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If OptFld9 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If OptFld10 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If OptFld11 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If OptFld12 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If OptFld13 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If OptFld14 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If OptFld15 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If OptFld16 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If OptFld17 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If OptFld18 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If OptFld19 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If OptFld20 = True Then MastList.Columns.Add(STKJOptionalSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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

        ' SetColumnsOrder and SetppReportLayout are both given the list only after all columns
        ' exist. They run before any row is added, so the rows are inserted under the final
        ' layout.
        SetColumnsOrder(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        SetppReportLayout("StkJournalList", MastList)

        ' ReDim without Preserve gives 201 empty slots, indices 0 to 200. That covers the widest
        ' row: about 15 fixed or filtered cells plus 20 optional fields.
        ReDim ReportArray(200)
        entryNo = 0
        Newvch = 0

        ' Counts the rows of a union that has the same shape as the list query below. The first
        ' part groups tran2 item lines (trantype 1, vchtype 8) per voucher, series, date, number,
        ' line, item and mastercode2. The second part adds one row per cancelled tran1 voucher.
        ' Only the count is read, and it goes into entryNo.
        sqlText = " select count(vchcode) as entryno from(select SeriesCode ,dated ,vchcode , vchno ,srno,mastercode1,mastercode2,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel "
        sqlText = sqlText & " from tran2 "
        sqlText = sqlText & " where trantype=1  and vchtype=" & 8 & ""

        ' When filter 14 is N, only vouchers whose tran1 row has v40 non-zero or approvalstatus 0
        ' are kept. When it is Y, all are kept, and rows whose v40 is 0 get the "*" marker and
        ' maroon colour later.
        If ReportFilters(14) = "N" Then
            sqlText = sqlText & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 8 & " )  "
        End If
        ' A named series is turned into its code and matched exactly. All series is either
        ' unrestricted or limited to reportSeriesList when tag series groups are enabled.
        If ReportFilters(0) = "--All Series--" Then
            If master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sqlText = sqlText & " and seriescode in (" & reportSeriesList & ") "
            End If
        Else
            sqlText = sqlText & " and seriescode = " & _as.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
        End If

        ' Both ends of the date range are inclusive. Each date is parsed with CDate from the
        ' filter text and passed through CDate1 before being concatenated into the SQL.
        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
        sqlText = sqlText & "  group by vchcode ,SeriesCode ,dated , vchno,mastercode1,srno,mastercode2 "
        ' UNION ALL keeps duplicates, so a cancelled voucher adds its tran1 row here as well as
        ' any tran2 lines it has. Those tran2 lines also carry a non-zero cancel value, taken from
        ' the correlated subquery.
        sqlText = sqlText & " union all"
        sqlText = sqlText & "  select SeriesCode ,dated ,vchcode , vchno ,0 as srno,0 as mastercode1,v2 as mastercode2, cancelled as cancel "
        sqlText = sqlText & " from tran1 "
        sqlText = sqlText & " where vchtype=" & 8 & " and cancelled<>0 "

        If ReportFilters(14) = "N" Then
            sqlText = sqlText & " and (v40 <> 0 or approvalstatus=0)  "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sqlText = sqlText & " and seriescode in (" & reportSeriesList & ") "
            End If
        Else
            sqlText = sqlText & " and seriescode = " & _as.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
        End If
        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
        sqlText = sqlText & "  ) as v "
        rst = New ADODB.Recordset
        rst = _g.RunSqlQueryReturn(sqlText, 1)
        If rst.RecordCount > 0 Then
            entryNo = rst.Fields("entryno").Value
        End If

        ' The list query gives each tran2 line the voucher fields from tran1 via correlated
        ' subqueries. These are cancelled as cancel, JCrdNo as JobNo, T25 (or '' when null) as
        ' Holdvch, and v40 as approvalstatus. Item name and unit code come from master1, and qty
        ' and amt are sums of v145 and v151.
        sqlText = " select SeriesCode ,dated ,vchcode , vchno ,srno,mastercode1,mastercode2,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, (select  JCrdNo from tran1 as t where t.vchcode = tran2.vchcode ) as JobNo,(select iif(T25 is not null,T25,'')  from tran1 where vchcode=tran2.vchcode) as Holdvch, "
        ' ReportFilters(3) is placed as a column expression in the SELECT list on master1.
        ' Whatever it names decides what the Item Name cell shows.
        sqlText = sqlText & " (select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
        sqlText = sqlText & " sum(v145) as qty,sum(v151) as amt , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
        sqlText = sqlText & " from tran2 "
        sqlText = sqlText & " where trantype=1 and vchtype=" & 8 & ""
        If ReportFilters(14) = "N" Then
            sqlText = sqlText & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 8 & " )  "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sqlText = sqlText & " and seriescode in (" & reportSeriesList & ") "
            End If
        Else
            sqlText = sqlText & " and seriescode = " & _as.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
        End If

        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
        ' v145 and v151 are also in the GROUP BY, so the sums run over rows that share every
        ' grouped value, including identical quantity and amount. Lines of the same item and line
        ' number with different quantities come out as separate rows.
        sqlText = sqlText & "  group by vchcode ,SeriesCode ,dated , vchno,mastercode1,srno,mastercode2,v145,v151 "
        sqlText = sqlText & " union all"
        ' Cancelled vouchers get placeholder values in the same column order: srno 0, item code 0,
        ' itemName '0', unit 0, qty 0 and amt 0. The union types line up, and the loop then sends
        ' these rows down the cancelled branch.
        sqlText = sqlText & "  select SeriesCode ,dated ,vchcode , vchno ,0 as srno,0 as mastercode1,v2 as mastercode2, cancelled as cancel, JCrdNo as JobNo,iif(T25 is not null,T25,'') as Holdvch,  "
        sqlText = sqlText & " '0' as itemName ,0 as unit,"
        sqlText = sqlText & " 0 as qty,0 as amt , v40 as approvalstatus "
        sqlText = sqlText & " from tran1 "
        sqlText = sqlText & " where vchtype=" & 8 & " and cancelled<>0 "
        If ReportFilters(14) = "N" Then
            sqlText = sqlText & " and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If master1.GeneralDetails.EnableTagSeriesGroup = True Then
                sqlText = sqlText & " and seriescode in (" & reportSeriesList & ") "
            End If
        Else
            sqlText = sqlText & " and seriescode = " & _as.MasterSeriesName2Code(ReportFilters(0), 8) & "  "
        End If
        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
        ' Sorting by date, voucher number, vchcode and then srno keeps all rows of one voucher
        ' next to each other. The lastvchcode comparison depends on this to tell a voucher's first
        ' row from the rest. It also puts generated lines (srno below 1001) before consumed lines
        ' (1001 and up) within a voucher.
        sqlText = sqlText & "  order by dated,vchno,vchcode,srno  "

        rst = New ADODB.Recordset
        rsttran1 = New ADODB.Recordset
        rst = _g.RunSqlQueryReturn(sqlText, 1)
        strDate = ""
        ' Ini_ReportHeader is called first, and then Lbl_Header4 and Lbl_Header5 are overwritten.
        ' If the order were swapped, the series name and date range could be reset by that call.
        Ini_ReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' The header range uses the same date-style choice as the row cells. Either
        ' FormatCompanyDate or dd-MM-yyyy is applied to both ends.
        If Comp_CompanyDateType = EntryScreen Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(CDate(ReportFilters(1))) & " To : " & FormatCompanyDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' The footer legend is shown only when unapproved vouchers can appear. That is the same
        ' filter that adds the marker column and lets those vouchers through the SQL.
        If ReportFilters(14) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If
        ' BeginUpdate stops the list repainting during the bulk insert. Every exit after this
        ' point, the abort check and the normal end, calls EndUpdate, and any new early return
        ' must do the same.
        MastList.BeginUpdate()
        Vch = ""
        unit = ""
        HoldStr = ""
        pcnt = 1
        ' reportAbort is checked at the top of each row. If it is already True when the method
        ' starts, the loop stops on the first row and the list stays empty, so the caller has to
        ' clear it before calling. On abort, the rows added so far remain, and the flags are not
        ' reset as they are at the normal end.
        If rst.RecordCount > 0 Then
            Do While rst.EOF = False
                If reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' The progress value is the share of rows started, in percent. With 4 rows it
                ' reads 25, 50, 75 and 100, and with 3 rows the first value is 33.33, converted to
                ' an integer on assignment. pcnt starts at 1, so the last row reaches 100.
                PrgressBar.Value = CDbl(pcnt) / CDbl(rst.RecordCount) * 100
                pcnt = pcnt + 1
                Vch = ""
                unit = ""
                ' For the W.O. columns, looks up vchitemref rows with method 1 whose refcode also
                ' appears in this voucher's method 2 rows. Only the first such row is read: its
                ' vchno becomes Vch, and its process group code (mastertype 206) is turned into a
                ' name in unit. unit is used here as a temporary for the process group name,
                ' separate from the item's own unit cell.
                If ReportFilters(11) = "Y" Then
                    rsttran1 = _g.RunSqlQueryReturn("select vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchcode=" & rst.Fields("vchcode").Value & ")", 1)
                    If rsttran1.RecordCount > 0 Then
                        Vch = Trim(rsttran1.Fields("vchno").Value)
                        If IsDBNull(rsttran1.Fields("processgrp").Value) = False Then
                            unit = _as.MasterCode2Name(rsttran1.Fields("processgrp").Value)
                        End If
                    End If
                End If
                ' Every slot is cleared per row before the row's own path writes its cells and
                ' the item is built.
                ReportArray(0) = ""
                ReportArray(1) = ""
                ReportArray(2) = ""
                ReportArray(3) = ""
                ReportArray(4) = ""
                ReportArray(5) = ""
                ReportArray(6) = ""
                ReportArray(7) = ""
                ReportArray(8) = ""
                ReportArray(9) = ""
                ReportArray(10) = ""
                ReportArray(11) = ""
                ReportArray(12) = ""

                ReportArray(13) = ""
                ReportArray(14) = ""
                ReportArray(15) = ""
                ReportArray(16) = ""
                ' The loop clears indices 17 to 200, so together with the explicit lines every
                ' slot from 0 to 200 starts empty for this row.
                For clearIdx As Integer = 17 To UBound(ReportArray)
                    ReportArray(clearIdx) = ""
                Next
                ' A voucher whose Holdvch (T25) equals exactly "HoldVch" gets " (Hold) " after its
                ' number. This applies only to the first row of that voucher.
                HoldStr = ""
                If rst.Fields("Holdvch").Value = "HoldVch" Then
                    HoldStr = " (Hold) "
                End If

                ColIndex = 0
                ' Rows with cancel 0 belong to live vouchers and become item rows. Any other value
                ' goes to the cancelled branch at the end, which writes a row only when filter 10
                ' is Y.
                If rst.Fields("cancel").Value = 0 Then
                    ' A vchcode that differs from the previous live row starts a new voucher. This
                    ' row gets the date, number, job card and W.O. cells, and Newvch goes up by 1.
                    ' Later rows of the same voucher go to the Else branch and leave those cells
                    ' blank.
                    If lastvchcode <> rst.Fields("vchcode").Value Then
                        Newvch = Newvch + 1
                        ' The marker column is always advanced past when filter 14 is Y, so later
                        ' columns stay aligned. The "*" is written only when approvalstatus (tran1
                        ' v40) is 0.
                        If ReportFilters(14) = "Y" Then
                            If rst.Fields("approvalstatus").Value = 0 Then
                                ReportArray(ColIndex) = "*"
                            End If
                            ColIndex = ColIndex + 1
                        End If
                        If Comp_CompanyDateType = EntryScreen Then
                            ReportArray(ColIndex) = FormatCompanyDate(CDate(rst.Fields("dated").Value))
                        Else
                            ReportArray(ColIndex) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ColIndex = ColIndex + 1
                        ' Trim removes the padding from vchno before any hold suffix is added.
                        ReportArray(ColIndex) = Trim(rst.Fields("vchno").Value) & HoldStr
                        ColIndex = ColIndex + 1
                        If ReportFilters(13) = "Y" Then
                            ' JobNo comes from tran1 JCrdNo through the correlated subquery.
                            ReportArray(ColIndex) = Trim(rst.Fields("JobNo").Value)
                            ColIndex = ColIndex + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            ' Vch is a String at this point, so this check passes and only its
                            ' length decides. An empty Vch gives two blank cells. Otherwise the
                            ' W.O. number and process group name fill the two columns added for
                            ' filter 11.
                            If Not IsDBNull(Trim(Vch)) = True Then
                                If Len(Trim(Vch)) = 0 Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                Else
                                    ReportArray(ColIndex) = Trim(Vch)
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = Trim(unit)
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                        End If
                        ' itemName is the value of the ReportFilters(3) expression. The unit code
                        ' from master1 v1 and the mastercode2 code for the Material Center column
                        ' are both turned into names with MasterCode2Name.
                        ReportArray(ColIndex) = rst.Fields("itemName").Value
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = _as.MasterCode2Name(rst.Fields("unit").Value)
                        ColIndex = ColIndex + 1
                        If ReportFilters(4) = "Y" Then
                            ReportArray(ColIndex) = _as.MasterCode2Name(rst.Fields("mastercode2").Value)
                            ColIndex = ColIndex + 1
                        End If
                        ' Lines with srno below 1001 fill the Item Generated group, and lines at
                        ' 1001 or above leave it blank. A null qty blanks the quantity cell and,
                        ' with filter 5, its price and amount cells. Either way ColIndex moves by
                        ' the same 1 or 3 cells, so the consumed group lands in place.
                        If rst.Fields("srno").Value < 1001 Then
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value, _gc.QtyDecimal)
                                ' An empty footer slot is first set to 0, and then the value is
                                ' added and the sum rounded to 2 places. For example, quantities
                                ' 10 and 2.5 on two generated rows leave "12.5" in the footer slot
                                ' at the Item Generated index.
                                If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                    Throw_Total_Footer(ColIndex) = 0
                                End If
                                Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value), 2)
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ' Price is amount divided by quantity, rounded to
                                    ' ItemPriceDecimal. For example, amt 250 and qty 10 give 25.
                                    ' The amount cell shows amt rounded to CurrencyDecimalPlace,
                                    ' while the footer sums it at 2 places.
                                    ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / rst.Fields("qty").Value)), _gc.ItemPriceDecimal)
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                        Throw_Total_Footer(ColIndex) = 0
                                    End If
                                    Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        Else
                            ' For consumed lines, the generated group is filled with blanks. Both
                            ' the null and the non-null case advance 1 cell, or 3 with filter 5.
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        End If

                        ' Lines with srno 1001 or above fill Item Consumed. A negative quantity is
                        ' shown and summed as a positive number, and its price uses the flipped
                        ' quantity. For example, qty -4 and amt 100 show 4, price 25 and amount
                        ' 100, and they add 4 and 100 to the consumed footer slots.
                        If rst.Fields("srno").Value >= 1001 Then
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ' A zero quantity takes the non-negative branch and is divided
                                ' into amt for the price.
                                If rst.Fields("qty").Value < 0 Then
                                    ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value * -1, _gc.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                        Throw_Total_Footer(ColIndex) = 0
                                    End If
                                    Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value * -1), 2)
                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / (rst.Fields("qty").Value * -1))), _gc.ItemPriceDecimal)
                                        ColIndex = ColIndex + 1
                                        ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                            Throw_Total_Footer(ColIndex) = 0
                                        End If
                                        Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                        ColIndex = ColIndex + 1
                                    End If
                                Else
                                    ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value, _gc.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                        Throw_Total_Footer(ColIndex) = 0
                                    End If
                                    Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value), 2)
                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / rst.Fields("qty").Value)), _gc.ItemPriceDecimal)
                                        ColIndex = ColIndex + 1
                                        ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                            Throw_Total_Footer(ColIndex) = 0
                                        End If
                                        Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                        ColIndex = ColIndex + 1
                                    End If
                                End If
                            End If
                        Else
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        End If

                        ' For filter 12, reads this voucher's vchotherinfo row and writes op1 to
                        ' op20 into the next twenty cells after the consumed group. When the
                        ' voucher has no vchotherinfo row, those cells stay empty from the per-row
                        ' clear.
                        If ReportFilters(12) = "Y" Then
                            sqlText = "select * from vchotherinfo where vchcode=" & rst.Fields("vchcode").Value & ""
                            rsttran2 = New ADODB.Recordset
                            rsttran2 = _g.RunSqlQueryReturn(sqlText, 1)
                            If rsttran2.RecordCount > 0 Then
                                ReportArray(ColIndex) = rsttran2.Fields("op1").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op2").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op3").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op4").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op5").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op6").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op7").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op8").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op9").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op10").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op11").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op12").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op13").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op14").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op15").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op16").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op17").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op18").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op19").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rsttran2.Fields("op20").Value
                                ColIndex = ColIndex + 1
                            End If
                        End If
                    Else
                        ' A further line of the same voucher gets the marker cell with the same
                        ' approval rule as the first line. The date, number, job card and W.O.
                        ' cells are blank, so only item-level values show under the voucher's
                        ' first row.
                        ColIndex = 0
                        If ReportFilters(14) = "Y" Then
                            If rst.Fields("approvalstatus").Value = 0 Then
                                ReportArray(ColIndex) = "*"
                            End If
                            ColIndex = ColIndex + 1
                        End If

                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters(13) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If
                        ReportArray(ColIndex) = rst.Fields("itemName").Value
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = _as.MasterCode2Name(rst.Fields("unit").Value)
                        ColIndex = ColIndex + 1
                        If ReportFilters(4) = "Y" Then
                            ReportArray(ColIndex) = _as.MasterCode2Name(rst.Fields("mastercode2").Value)
                            ColIndex = ColIndex + 1
                        End If
                        ' Same generated-group rules as the first line, with two differences: the
                        ' price is skipped when amt or qty is null, and the amount and its footer
                        ' total are skipped when amt is null. The cell is still stepped over in
                        ' each case.
                        If rst.Fields("srno").Value < 1001 Then
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value, _gc.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                    Throw_Total_Footer(ColIndex) = 0
                                End If
                                Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value), 2)
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    If IsDBNull(rst.Fields("amt").Value) = False AndAlso IsDBNull(rst.Fields("qty").Value) = False Then
                                        ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / rst.Fields("qty").Value)), _gc.ItemPriceDecimal)
                                    End If
                                    ColIndex = ColIndex + 1
                                    If IsDBNull(rst.Fields("amt").Value) = False Then
                                        ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                            Throw_Total_Footer(ColIndex) = 0
                                        End If
                                        Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                    End If
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        Else
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        End If

                        ' Same consumed-group rules as the first line. Negative quantities are
                        ' flipped for the display, the price and the footer, and null amt is
                        ' guarded as in the generated group above.
                        If rst.Fields("srno").Value >= 1001 Then
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                If rst.Fields("qty").Value < 0 Then
                                    ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value * -1, _gc.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                        Throw_Total_Footer(ColIndex) = 0
                                    End If
                                    Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value * -1), 2)

                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        If IsDBNull(rst.Fields("amt").Value) = False AndAlso IsDBNull(rst.Fields("qty").Value) = False Then
                                            ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / (rst.Fields("qty").Value * -1))), _gc.ItemPriceDecimal)
                                        End If
                                        ColIndex = ColIndex + 1
                                        If IsDBNull(rst.Fields("amt").Value) = False Then
                                            ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                                Throw_Total_Footer(ColIndex) = 0
                                            End If
                                            Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                        End If
                                        ColIndex = ColIndex + 1
                                    End If
                                Else
                                    ReportArray(ColIndex) = FormatQty(rst.Fields("qty").Value, _gc.QtyDecimal)
                                    If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                        Throw_Total_Footer(ColIndex) = 0
                                    End If
                                    Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("qty").Value), 2)
                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        If IsDBNull(rst.Fields("amt").Value) = False AndAlso IsDBNull(rst.Fields("qty").Value) = False Then
                                            ReportArray(ColIndex) = rounds(CDbl((rst.Fields("amt").Value / rst.Fields("qty").Value)), _gc.ItemPriceDecimal)
                                        End If
                                        ColIndex = ColIndex + 1
                                        If IsDBNull(rst.Fields("amt").Value) = False Then
                                            ReportArray(ColIndex) = rounds(CDbl(rst.Fields("amt").Value), _cur.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then
                                                Throw_Total_Footer(ColIndex) = 0
                                            End If
                                            Throw_Total_Footer(ColIndex) = rounds(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rst.Fields("amt").Value), 2)
                                        End If
                                        ColIndex = ColIndex + 1
                                    End If
                                End If
                            End If
                        Else
                            If IsDBNull(rst.Fields("qty").Value) = True Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            Else
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                            End If
                        End If
                        ' Optional field values are fetched again for every line of the voucher,
                        ' not just the first, so each row repeats the voucher's op1 to op20.
                        If ReportFilters(12) = "Y" Then
                            sqlText = "select * from vchotherinfo where vchcode=" & rst.Fields("vchcode").Value & ""
                            Dim rst111 As New ADODB.Recordset
                            rst111 = _g.RunSqlQueryReturn(sqlText, 1)
                            If rst111.RecordCount > 0 Then
                                ReportArray(ColIndex) = rst111.Fields("op1").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op2").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op3").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op4").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op5").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op6").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op7").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op8").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op9").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op10").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op11").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op12").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op13").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op14").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op15").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op16").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op17").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op18").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op19").Value
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = rst111.Fields("op20").Value
                                ColIndex = ColIndex + 1
                            End If
                        End If
                    End If
                    ' These are updated only for live rows. A cancelled row in between does not
                    ' change which voucher counts as the last one seen.
                    lastvchcode = rst.Fields("vchcode").Value
                    lastitemcode = rst.Fields("mastercode1").Value

                    ' AddItemsToList gets the filled array and the voucher code. After that, the
                    ' same array is wrapped in a ListViewItem and added to MastList.
                    AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)

                    Lvitm = New ListViewItem(ReportArray)
                    ' The Tag holds five values, each followed by a semicolon: vchcode,
                    ' seriescode, voucher type 8, the running voucher number and the row count.
                    ' For example, "1234;5;8;3;40;" is the third voucher in a result of 40 rows.
                    ' Only main item rows get a Tag; detail and cancelled rows have none.
                    Lvitm.Tag = rst.Fields("Vchcode").Value & ";" & rst.Fields("SeriesCode").Value & ";" & 8 & ";" & Newvch & ";" & entryNo & ";"
                    ' Rows of unapproved vouchers are drawn in maroon, which matches the footer
                    ' legend. This happens only when filter 14 lets such vouchers in.
                    If ReportFilters(14) = "Y" And rst.Fields("approvalstatus").Value = 0 Then
                        Lvitm.ForeColor = Color.Maroon
                    End If
                    MastList.Items.Add(Lvitm)
                    ' Detail rows reuse ReportArray without clearing it first. Cells after the
                    ' last index written here keep the values from the row before, such as the
                    ' main row's optional fields.
                    If ReportFilters(6) = "Y" Then
                        ' Serial numbers are matched on item (itemcode), mastercode2 (mccode),
                        ' voucher type 8, this vchcode and the same date range as the report.
                        Dim serialSql As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rst.Fields("mastercode1").Value & " and mccode=" & rst.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rst.Fields("vchcode").Value & " "

                        serialSql = serialSql & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
                        rstSerial = New ADODB.Recordset
                        rstSerial = _g.RunSqlQueryReturn(serialSql, 1)
                        ' A green section heading row is added only when at least one serial
                        ' exists. Its label sits at index 2, plus 1 for filter 13 and 2 for filter
                        ' 11. For example, with filter 13 Y and filter 11 N it is at index 3. The
                        ' remaining cells of the item and quantity groups are written as blanks.
                        If rstSerial.RecordCount > 0 Then
                            ColIndex = 0
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1

                            If ReportFilters(13) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = "***** serial no. wise details *****"
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If

                            AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Lvitm = New ListViewItem(ReportArray)
                            Lvitm.ForeColor = Color.Green
                            MastList.Items.Add(Lvitm)
                        End If
                        ' One chocolate-coloured row per serial record. The text cell sits at the
                        ' same index as the heading label, and the blanks after it cover the same
                        ' cells the heading row blanks.
                        Do While rstSerial.EOF = False
                            ColIndex = 0
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1

                            If ReportFilters(13) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ' The serial text is the serial number, seven spaces, and the quantity
                            ' rounded to 2 places. Negative quantities are flipped. With filter 5,
                            ' seven more spaces and v3 rounded to 2 places follow; v3 is not
                            ' flipped here. For example, "S1", -2 and 150 give "S1       2
                            ' 150".
                            If rstSerial.Fields("mainqty").Value >= 0 Then
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = rstSerial.Fields("serialno").Value & " " & Space(5) & " " & rounds(rstSerial.Fields("mainqty").Value, 2) & " " & Space(5) & " " & rounds(rstSerial.Fields("v3").Value, 2)
                                Else
                                    ReportArray(ColIndex) = rstSerial.Fields("serialno").Value & " " & Space(5) & " " & rounds(rstSerial.Fields("mainqty").Value, 2)
                                End If
                            Else
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = rstSerial.Fields("serialno").Value & " " & Space(5) & " " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & rounds(rstSerial.Fields("v3").Value, 2)
                                Else
                                    ReportArray(ColIndex) = rstSerial.Fields("serialno").Value & " " & Space(5) & " " & rounds(rstSerial.Fields("mainqty").Value * -1, 2)
                                End If
                            End If
                            ColIndex = ColIndex + 1

                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If

                            AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Lvitm = New ListViewItem(ReportArray)
                            Lvitm.ForeColor = Color.Chocolate
                            MastList.Items.Add(Lvitm)
                            rstSerial.MoveNext()
                        Loop
                    End If

                    ' Batch rows follow the same heading-then-details pattern as serial rows,
                    ' taken from batchdetails for this line and date range.
                    If ReportFilters(7) = "Y" Then
                        ' In batchdetails, the item code is matched against mastercode2 and the
                        ' tran2 mastercode2 against mastercode1. This is the reverse of the tran2
                        ' column naming.
                        sqlText = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rst.Fields("mastercode1").Value & " and mastercode1=" & rst.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rst.Fields("vchcode").Value & " "
                        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
                        rstbatch = New ADODB.Recordset
                        rstbatch = _g.RunSqlQueryReturn(sqlText, 1)
                        If rstbatch.RecordCount > 0 Then
                            ColIndex = 0
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1

                            If ReportFilters(13) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = "***** Batch no. wise details *****"
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If

                            AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Lvitm = New ListViewItem(ReportArray)
                            Lvitm.ForeColor = Color.Green
                            MastList.Items.Add(Lvitm)
                        End If
                        Do While rstbatch.EOF = False
                            ColIndex = 0
                            ' Batch records with vchtype 0 are skipped and add no row, though the
                            ' recordset still moves on. The heading row may therefore appear even
                            ' if every batch record is skipped.
                            If rstbatch.Fields("vchtype").Value <> 0 Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(13) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                If ReportFilters(11) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ' Unlike the serial rows, a negative batch flips both mainqty and
                                ' v3 before rounding, so both numbers show as positive.
                                If rstbatch.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = rstbatch.Fields("batchno").Value & " " & Space(5) & " " & rounds(rstbatch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & rounds(rstbatch.Fields("v3").Value, 2)
                                    Else
                                        ReportArray(ColIndex) = rstbatch.Fields("batchno").Value & " " & Space(5) & " " & rounds(rstbatch.Fields("mainqty").Value, 2)
                                    End If
                                Else
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = rstbatch.Fields("batchno").Value & " " & Space(5) & " " & rounds(rstbatch.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & rounds(rstbatch.Fields("v3").Value * -1, 2)
                                    Else
                                        ReportArray(ColIndex) = rstbatch.Fields("batchno").Value & " " & Space(5) & " " & rounds(rstbatch.Fields("mainqty").Value * -1, 2)
                                    End If
                                End If
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If

                                AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)
                                Lvitm = New ListViewItem(ReportArray)
                                Lvitm.ForeColor = Color.Chocolate
                                MastList.Items.Add(Lvitm)
                            End If
                            rstbatch.MoveNext()
                        Loop
                    End If
                    ' Parameter rows are built for each parameterconfig row found for the item's
                    ' group. Every config row repeats the heading and the full list of
                    ' itemparameterdetails for the line.
                    If ReportFilters(8) = "Y" Then
                        Dim numberofparameter As Object
                        Dim ItemGrp As MasterConfig.udtMasterItemGrp
                        ItemGrp = _mc.LoadItemGrpMaster(_as.MasterCode2ParGrpCode(rst.Fields("mastercode1").Value))
                        ' A ParameterConfigType of 0 makes the query look for itemgrpcode -1.
                        ' Otherwise it uses the item's parent group from master1.
                        If ItemGrp.ParameterConfigType = 0 Then
                            sqlText = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            sqlText = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rst.Fields("mastercode1").Value & ")"
                        End If
                        rstparameter = New ADODB.Recordset
                        rstparameter = _g.RunSqlQueryReturn(sqlText, 1)
                        ' Only indices 0 to 8 are cleared per config row. Higher cells keep
                        ' whatever the previous row left.
                        Do While rstparameter.EOF = False
                            ReportArray(0) = ""
                            ReportArray(1) = ""
                            ReportArray(2) = ""
                            ReportArray(3) = ""
                            ReportArray(4) = ""
                            ReportArray(5) = ""
                            ReportArray(6) = ""
                            ReportArray(7) = ""
                            ReportArray(8) = ""

                            ' numberofparameter decides how many P labels, from 1 to 5, each
                            ' detail line shows. It is read once per config row and used for all
                            ' its detail records.
                            numberofparameter = rstparameter.Fields("numberofparameter").Value

                            ' Reads the item's parameter values and quantity for this line,
                            ' voucher, type 8 and date range, newest ItemSrno first. munit is the
                            ' name of the master1 record whose code is the item's v1 unit code.
                            sqlText = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rst.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rst.Fields("mastercode1").Value & " and mastercode1=" & rst.Fields("mastercode2").Value & ""
                            sqlText = sqlText & " and vchcode=" & rst.Fields("Vchcode").Value & " and vchtype=" & 8 & ""
                            sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & "  order by ItemSrno desc "
                            rstSerial = New ADODB.Recordset
                            rstSerial = _g.RunSqlQueryReturn(sqlText, 1)
                            ColIndex = 0
                            If rstSerial.RecordCount > 0 Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(13) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                If ReportFilters(11) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ReportArray(ColIndex) = "***** Parameter wise details *****"
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)
                                Lvitm = New ListViewItem(ReportArray)
                                Lvitm.ForeColor = Color.Green
                                MastList.Items.Add(Lvitm)


                                Do While rstSerial.EOF = False
                                    ColIndex = 0
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1

                                    If ReportFilters(13) = "Y" Then
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                    End If
                                    If ReportFilters(11) = "Y" Then
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                    End If
                                    ' Each detail text lists "Pn(caption) : value name" for the
                                    ' first numberofparameter parameters, followed by ", Qty :
                                    ' quantity(unit)". For example, with 2 parameters: "P1(Size) :
                                    ' L , P2(Colour) : Red , Qty : 3(Pcs)". Parameter codes become
                                    ' names through MasterParameterCode2Name.
                                    If rstSerial.Fields("mainqty").Value >= 0 Then
                                        If numberofparameter = 1 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                        ElseIf numberofparameter = 2 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                        ElseIf numberofparameter = 3 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                        ElseIf numberofparameter = 4 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , P4(" & rstparameter.Fields("p4").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para4").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                        ElseIf numberofparameter = 5 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , P4(" & rstparameter.Fields("p4").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para4").Value) & " , P5(" & rstparameter.Fields("p5").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para5").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                        End If
                                        ColIndex = ColIndex + 1
                                    Else
                                        ' A negative mainqty is shown flipped to positive. Here
                                        ' the index moves inside each numbered case, so a
                                        ' numberofparameter outside 1 to 5 writes no text and does
                                        ' not advance.
                                        If numberofparameter = 1 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                            ColIndex = ColIndex + 1
                                        ElseIf numberofparameter = 2 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                            ColIndex = ColIndex + 1
                                        ElseIf numberofparameter = 3 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                            ColIndex = ColIndex + 1
                                        ElseIf numberofparameter = 4 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , P4(" & rstparameter.Fields("p4").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para4").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                            ColIndex = ColIndex + 1
                                        ElseIf numberofparameter = 5 Then
                                            ReportArray(ColIndex) = "P1(" & rstparameter.Fields("p1").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para1").Value) & " , P2(" & rstparameter.Fields("p2").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para2").Value) & " , P3(" & rstparameter.Fields("p3").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para3").Value) & " , P4(" & rstparameter.Fields("p4").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para4").Value) & " , P5(" & rstparameter.Fields("p5").Value & ")" & " : " & _as.MasterParameterCode2Name(rstSerial.Fields("para5").Value) & " , Qty : " & rounds(rstSerial.Fields("mainqty").Value * -1, 2) & "(" & rstSerial.Fields("munit").Value & ")"
                                            ColIndex = ColIndex + 1
                                        End If
                                    End If
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                    End If
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                        ReportArray(ColIndex) = ""
                                        ColIndex = ColIndex + 1
                                    End If

                                    AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)
                                    Lvitm = New ListViewItem(ReportArray)
                                    Lvitm.ForeColor = Color.Chocolate
                                    MastList.Items.Add(Lvitm)
                                    rstSerial.MoveNext()
                                Loop
                            End If
                            rstparameter.MoveNext()
                        Loop
                    End If
                    ' MRP rows follow the same heading-then-details pattern, from
                    ' itemmrpwisedetails, matched on item, mastercode2, type 8, voucher and date
                    ' range.
                    If ReportFilters(9) = "Y" Then
                        sqlText = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rst.Fields("mastercode1").Value & " and mastercode1=" & rst.Fields("mastercode2").Value & " and vchtype=" & 8 & " and vchcode=" & rst.Fields("vchcode").Value & ""
                        sqlText = sqlText & " and dated >= " & CDate1(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CDate1(CDate(ReportFilters(2)), 0, False) & " "
                        rstMRP = New ADODB.Recordset
                        rstMRP = _g.RunSqlQueryReturn(sqlText, 1)
                        If rstMRP.RecordCount > 0 Then
                            ColIndex = 0
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1

                            If ReportFilters(13) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            If ReportFilters(11) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = "***** MRP wise details *****"
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            If ReportFilters(5) = "Y" Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                            End If

                            AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Lvitm = New ListViewItem(ReportArray)
                            Lvitm.ForeColor = Color.Green
                            MastList.Items.Add(Lvitm)
                        End If
                        Do While rstMRP.EOF = False
                            ColIndex = 0
                            ' As with batches, MRP records with vchtype 0 produce no row.
                            If rstMRP.Fields("vchtype").Value <> 0 Then
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1

                                If ReportFilters(13) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                If ReportFilters(11) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ' The MRP text is "MRP:", the MRP value, seven spaces, and the
                                ' quantity rounded to 2 places. With filter 5, seven spaces and v3
                                ' follow. Negative records flip both numbers. For example, MRP
                                ' 120, qty -5 and v3 -600 give "MRP:120       5       600".
                                If rstMRP.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = "MRP:" & rstMRP.Fields("mrp").Value & " " & Space(5) & " " & rounds(rstMRP.Fields("mainqty").Value, 2) & " " & Space(5) & " " & rounds(rstMRP.Fields("v3").Value, 2)
                                    Else
                                        ReportArray(ColIndex) = "MRP:" & rstMRP.Fields("mrp").Value & " " & Space(5) & " " & rounds(rstMRP.Fields("mainqty").Value, 2)
                                    End If
                                Else
                                    If ReportFilters(5) = "Y" Then
                                        ReportArray(ColIndex) = "MRP:" & rstMRP.Fields("mrp").Value & " " & Space(5) & " " & rounds(rstMRP.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & rounds(rstMRP.Fields("v3").Value * -1, 2)
                                    Else
                                        ReportArray(ColIndex) = "MRP:" & rstMRP.Fields("mrp").Value & " " & Space(5) & " " & rounds(rstMRP.Fields("mainqty").Value * -1, 2)
                                    End If
                                End If
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If
                                ReportArray(ColIndex) = ""
                                ColIndex = ColIndex + 1
                                If ReportFilters(5) = "Y" Then
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                    ReportArray(ColIndex) = ""
                                    ColIndex = ColIndex + 1
                                End If

                                AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)
                                Lvitm = New ListViewItem(ReportArray)
                                Lvitm.ForeColor = Color.Chocolate
                                MastList.Items.Add(Lvitm)


                            End If
                            rstMRP.MoveNext()
                        Loop
                    End If
                Else
                    ' Rows of cancelled vouchers reach this branch. They do not update lastvchcode
                    ' or Newvch, so the voucher after them is judged only against the last live
                    ' voucher.
                    ColIndex = 0

                    ' Without filter 10, cancelled rows add nothing to the list.
                    If ReportFilters(10) = "Y" Then
                        If ReportFilters(14) = "Y" Then
                            If rst.Fields("approvalstatus").Value = 0 Then
                                ReportArray(ColIndex) = "*"
                            End If
                            ColIndex = ColIndex + 1
                        End If
                        If Comp_CompanyDateType = EntryScreen Then
                            ReportArray(ColIndex) = FormatCompanyDate(CDate(rst.Fields("dated").Value))
                        Else
                            ReportArray(ColIndex) = Format(rst.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        ColIndex = ColIndex + 1
                        ' The cancelled row shows the voucher number without any hold suffix and
                        ' without a job card or W.O. value.
                        ReportArray(ColIndex) = Trim(rst.Fields("vchno").Value)
                        ColIndex = ColIndex + 1
                        If ReportFilters(13) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If
                        If ReportFilters(11) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If
                        ' "Canceled" goes in the cell where live rows show the item name. The
                        ' cells after it are written blank, and nothing is added to the footer
                        ' totals.
                        ReportArray(ColIndex) = "Canceled"
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters(5) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If
                        ReportArray(ColIndex) = ""
                        ColIndex = ColIndex + 1
                        If ReportFilters(5) = "Y" Then
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                            ReportArray(ColIndex) = ""
                            ColIndex = ColIndex + 1
                        End If

                        AddItemsToList(MastList, ReportArray, rst.Fields("Vchcode").Value, 1, 1, 1, 0)
                        Lvitm = New ListViewItem(ReportArray)
                        ' The cancelled row is coloured chocolate and has no Tag.
                        Lvitm.ForeColor = Color.Chocolate
                        MastList.Items.Add(Lvitm)
                    End If
                End If
                ' The same row count feeds the progress bar, whichever branch the row took, so
                ' cancelled rows also move it forward.
                rst.MoveNext()
            Loop
        End If
        ' The normal end closes the BeginUpdate batch so the list repaints once with all rows.
        MastList.EndUpdate()
        ' Both shared flags are left True on a normal finish, just as on the early refresh exit. A
        ' caller that wants to run the report again must clear reportAbort first, or the next run
        ' stops at its first row.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False

        ' DoEvents lets the hidden progress bar and the filled list repaint before control
        ' returns.
        Application.DoEvents()
    End Sub
End Class
