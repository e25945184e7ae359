' Builds a details-view ListView report of vouchers of type 31, one row per item line. Optional
' green and chocolate sub-rows list serial numbers, batches, parameters and MRP for each line.
' Filters arrive by position in ReportFilters, and columns are added in the same order in which
' each row's string array is later filled. Control runs from a count query and a per-voucher
' driver query into a per-voucher item query, then into nested detail queries for each item line.
' Column totals build up in Throw_Total_Footer, while ReportReload and AppGlobals.reportAbort let
' the caller skip or stop a load. Option Strict Off lets the code compare recordset values and
' assign numbers to strings without explicit conversions.
Option Strict Off
Option Explicit On

Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Every argument is ByRef, so changes reach the caller: ReportReload is set to True, the
    ''' header and footer labels are rewritten, and Throw_Total_Footer collects per-column totals.
    ''' ReportFilters is read by index. Item 0 is the series name or "--All Series--", items 1 and 2
    ''' are the inclusive date range, and item 3 is a master1 column name used for the item text.
    ''' Items 4 to 9 are "Y"/"N" switches for amount, serial, batch, parameter, MRP and
    ''' optional-field output. Item 10 picks a requisition kind, and item 11 controls unapproved
    ''' vouchers and the marker column.
    ''' </summary>
    Public Sub loadIndentList_Old(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' These locals are aliases of the application-wide objects in AppGlobals. All queries,
        ' name lookups, voucher-series settings, user rights and decimal settings used below come
        ' through them.
        Dim g_VoucherSeriesTable As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim g_Master As GALRAZO.MasterService = AppGlobals.MasterData
        Dim g_General As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim g_GeneralSettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim g_VoucherConfig As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        Dim g_Company As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' The company date type is compared against this constant in two places, for the header
        ' range and for each row date. When they match, dates go through ConvertDateToNepali
        ' instead of the dd-MM-yyyy format.
        Const NepaliCalendarType As String = CompanyDateTypeAD
        Dim g_VoucherSeries As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim i As Long
        ' Skips the whole load when the refresh box is ticked and a load has already happened.
        ' ReportReload is set to True further down, so the first call runs (with ReportReload
        ' False) and later calls return here until the caller clears the flag or the box. The same
        ' closing steps as the normal end of the method run here, and DoEvents lets the form
        ' repaint once the progress bar is hidden.
        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim qrystr As String

        ' Flags for up to twenty optional voucher fields. Each one that is True adds a column
        ' captioned from the matching udtMasterOptionalFld entry, so flag N maps to entry N-1.
        Dim bFound1 As Boolean
        Dim bFound2 As Boolean
        Dim bFound3 As Boolean
        Dim bFound4 As Boolean
        Dim bFound5 As Boolean
        Dim bFound6 As Boolean
        Dim bFound7 As Boolean
        Dim bFound8 As Boolean
        Dim bFound9 As Boolean
        Dim bFound10 As Boolean
        Dim bFound11 As Boolean
        Dim bFound12 As Boolean
        Dim bFound13 As Boolean
        Dim bFound14 As Boolean
        Dim bFound15 As Boolean
        Dim bFound16 As Boolean
        Dim bFound17 As Boolean
        Dim bFound18 As Boolean
        Dim bFound19 As Boolean
        Dim bFound20 As Boolean

        ' Holds the text spliced into "seriescode in (...)" when all series are listed with tag
        ' series groups on. Option Strict Off turns the numeric initial value into the string
        ' "-1", which stays in place when the lookup below finds no row.
        Dim Previous_Tag_Group As String = -1
        If g_GeneralSettings.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rs_prvgroup As New ADODB.Recordset
            rs_prvgroup.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim previousgroupstr As String
            ' Reads p1 of the first master1 row of master type 51 whose code is the configured tag
            ' series group. That p1 text is later used directly as an SQL in-list of series codes.
            previousgroupstr = "select top 1 p1 from master1  where mastertype=51 and code =" & g_GeneralSettings.GeneralDetails.TagSeriesGroup & " "
            rs_prvgroup = g_General.RunSqlQueryReturn(previousgroupstr, 1)
            If rs_prvgroup.RecordCount > 0 Then
                Previous_Tag_Group = rs_prvgroup.Fields("p1").Value
            End If
        End If
        ' For a single chosen series, its voucher-series configuration is loaded and OptFld
        ' decides how many optional-field flags to raise. The flags form a prefix: OptFld = 3 sets
        ' bFound1 to bFound3, which gives three columns captioned from entries 0, 1 and 2. An
        ' OptFld of 0, a negative value or a value above 20 leaves every flag False, and with
        ' "--All Series--" g_VoucherSeries is never loaded at all.
        If ReportFilters.Item(0) <> "--All Series--" Then
            g_VoucherSeries = g_VoucherSeriesTable.LoadVoucherSeriesConfig(g_Master.MasterSeriesName2Code(ReportFilters.Item(0), 31), "OptionalWindow", 0)
            If g_VoucherSeries.OptFld = 1 Then
                bFound1 = True
            ElseIf g_VoucherSeries.OptFld = 2 Then
                bFound1 = True
                bFound2 = True
            ElseIf g_VoucherSeries.OptFld = 3 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
            ElseIf g_VoucherSeries.OptFld = 4 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
            ElseIf g_VoucherSeries.OptFld = 5 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
            ElseIf g_VoucherSeries.OptFld = 6 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
            ElseIf g_VoucherSeries.OptFld = 7 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
            ElseIf g_VoucherSeries.OptFld = 8 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
            ElseIf g_VoucherSeries.OptFld = 9 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
            ElseIf g_VoucherSeries.OptFld = 10 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
            ElseIf g_VoucherSeries.OptFld = 11 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
            ElseIf g_VoucherSeries.OptFld = 12 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
            ElseIf g_VoucherSeries.OptFld = 13 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
            ElseIf g_VoucherSeries.OptFld = 14 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
            ElseIf g_VoucherSeries.OptFld = 15 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
            ElseIf g_VoucherSeries.OptFld = 16 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
                bFound16 = True
            ElseIf g_VoucherSeries.OptFld = 17 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
                bFound16 = True
                bFound17 = True
            ElseIf g_VoucherSeries.OptFld = 18 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
                bFound16 = True
                bFound17 = True
                bFound18 = True
            ElseIf g_VoucherSeries.OptFld = 19 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
                bFound16 = True
                bFound17 = True
                bFound18 = True
                bFound19 = True
            ElseIf g_VoucherSeries.OptFld = 20 Then
                bFound1 = True
                bFound2 = True
                bFound3 = True
                bFound4 = True
                bFound5 = True
                bFound6 = True
                bFound7 = True
                bFound8 = True
                bFound9 = True
                bFound10 = True
                bFound11 = True
                bFound12 = True
                bFound13 = True
                bFound14 = True
                bFound15 = True
                bFound16 = True
                bFound17 = True
                bFound18 = True
                bFound19 = True
                bFound20 = True
            End If
        End If
        ' From here on the caller's ReportReload is True, which lets the early exit at the top of
        ' the method take effect on the next call while the refresh box is ticked.
        ReportReload = True
        LableHading.Text = "List of Indent Vouchers"
        ' The items and the columns are both cleared before any column is added. Row arrays are
        ' positional, so leftover columns from an earlier report would shift every value into the
        ' wrong header.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The shared heading routine runs first, and Lbl_Header4, Lbl_Header5 and Lbl_Footer3 are
        ' overwritten afterwards with this report's own series, date range and unapproved-voucher
        ' text.
        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim lvIndex As Integer = 0
        Dim ii As Integer
        ii = 0
        ' When unapproved vouchers are included, a narrow unnamed first column is added, and every
        ' row array then starts its real data at index 1 instead of 0. The same check on item 11
        ' is repeated when rows are built, so the two must change together.
        If ReportFilters.Item(11) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)

        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)

        ' Both branches add the same 330-wide Item Name column. Serial, batch, parameter and MRP
        ' sub-rows put their text into array slot 4, which falls under this column only when the
        ' marker column is absent.
        If (ReportFilters.Item(5) = "N") And (ReportFilters.Item(6) = "N") And (ReportFilters.Item(7) = "N") And (ReportFilters.Item(8) = "N") Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        ' The Amount column exists only when item 4 is "Y". The row builder checks the same
        ' switch, so the Short Narration and optional columns shift left by one when amounts are
        ' hidden.
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)

        ' Optional-field columns follow Short Narration. For one series they take their captions
        ' from the series configuration, up to OptFld columns. For all series, twenty generic Op1
        ' to Op20 headers are added, since no single series configuration applies.
        If (ReportFilters.Item(9) = "Y") Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If bFound1 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound2 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound3 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound4 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound5 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound6 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound7 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound8 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound9 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound10 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound11 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound12 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound13 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound14 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound15 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound16 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound17 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound18 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound19 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If bFound20 = True Then
                    MastList.Columns.Add(g_VoucherSeries.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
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

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' One reusable array of 201 strings backs every row added to the list. A ListViewItem
        ' built from it gets one subitem per slot, so rows carry trailing empty cells beyond the
        ' visible columns.
        Dim lvItemArray(200) As String
        ' UpdateMasterListItem is given the report key and the list after all columns exist and
        ' before any row is added. The view settings are then applied again.
        Call UpdateMasterListItem("IndentList", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Dim RecCount As Long
        Dim Entryno As Long

        Dim Arr As String
        Dim cmast, gmast As Long
        RecCount = 0
        Entryno = 0
        ' Counts the distinct voucher and series pairs of type 31 with trantype 1 in the date
        ' range. The count is stored in each row's Tag as the total beside the running Entryno.
        ' The cmc and gmc subqueries in this query only shape the inner rows and do not affect the
        ' count.
        Arr = "select count(vchcode) as entryno from(select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype=1 "

        ' With item 11 set to "N", only vouchers whose tran1 row has v40 non-zero or
        ' approvalstatus zero are kept. With "Y", the condition is dropped and every voucher in
        ' range qualifies. The same clause is added to the driver query below, so the count and
        ' the driver see the same set.
        If ReportFilters.Item(11) = "N" Then
            Arr = Arr & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 31 & " )  "
        End If

        ' Both bounds are inclusive. The dates are converted by getDateForDB and concatenated into
        ' the SQL text, and the same pair of bounds is repeated in every later query so that
        ' detail rows stay inside the report range.
        Arr = Arr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "

        Arr = Arr & " group by vchcode,seriescode ) as v"
        Dim rs As New ADODB.Recordset
        rs = g_General.RunSqlQueryReturn(Arr, 1)

        ' A single aggregate row is expected. If the query returns nothing, RecCount stays 0 and
        ' the Tag strings carry 0 as the total.
        If rs.RecordCount > 0 Then
            RecCount = rs.Fields("entryno").Value
        End If

        Dim rs1 As New ADODB.Recordset

        Dim Arr1 As String

        ' The driver query returns one row per voucher and series pair. cmc is the mastercode2 of
        ' the first trantype-1 line with srno below 1001, gmc is the first with srno 1001 or
        ' above, and approvalstatus is tran1.v40 of the voucher. These three values are read again
        ' for every item row of that voucher.
        Arr1 = "select vchcode,seriescode,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode  and v.trantype=1 and v.srno<1001) as cmc, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus  , (select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.trantype=1 and v.srno>=1001) as gmc from tran2 where vchtype=" & 31 & " and trantype=1 "

        If ReportFilters.Item(11) = "N" Then
            Arr1 = Arr1 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 31 & " )  "
        End If

        Arr1 = Arr1 & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "

        ' Ordering by vchcode makes vouchers arrive in code order. PreviousVchCode then sees each
        ' voucher's lines together, so its date, number, From and To cells print once at the top
        ' of its block.
        Arr1 = Arr1 & " group by vchcode,seriescode order by vchcode"
        rs1 = g_General.RunSqlQueryReturn(Arr1, 1)

        ' Starts at 0 and is never reset between vouchers. A voucher's first item row always
        ' differs from the previous voucher's code, so it shows the header cells, unless a voucher
        ' code is 0 on the very first row.
        Dim PreviousVchCode As Double

        Dim j As Double
        ' i counts driver rows for the progress bar and starts at 1, so the first update already
        ' shows a share. With 4 vouchers the bar reads 25, 50, 75 and then 100.
        i = 1
        'SERIAL NUMBER WISE
        Dim tserialstr As String

        'BATCH NO WISE
        Dim tbatchstr As String

        'MRP WISE
        Dim tMRPstr As String

        Call loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Overwrites the shared heading with the series name exactly as passed in, including the
        ' "--All Series--" text.
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

        ' The header date range uses the same calendar choice as the row dates, so the two always
        ' match in format.
        If AppGlobals.Comp_CompanyDateType = NepaliCalendarType Then

            Lbl_Header5.Text = "From : " & ConvertDateToNepali(CDate(ReportFilters.Item(1))) & " To : " & ConvertDateToNepali(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        ' The maroon footer matches the maroon colour given to unapproved rows further down, which
        ' acts as the legend for that colour.
        If ReportFilters.Item(11) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Drawing.Color.Maroon
        End If

        Dim GroupFilter As String
        GroupFilter = ""
        ' The outer loop walks the driver rows. Each pass builds and runs one item query for that
        ' voucher, then moves to the next voucher.
        Do While (rs1.EOF <> True)

            ' Checked once per voucher, not per item line. Setting the flag elsewhere stops the
            ' load before the next voucher, rows already added stay in the list, and the closing
            ' steps at the end of the method do not run.
            If AppGlobals.reportAbort = True Then Exit Sub
            ' The value is a percentage of driver rows, computed before the counter is raised. For
            ' example, 3 of 8 vouchers gives (3 / 8) * 100 = 37.5, stored as 38 by the implicit
            ' conversion to Integer.
            PrgressBar.Value = (i / rs1.RecordCount) * 100
            i = i + 1

            qrystr = " select SeriesCode ,dated ,vchcode , vchno , mastercode1,"
            ' The item text comes from whichever master1 column is named in item 3, spliced into
            ' the SQL as given. The unit is read from master1.v1 but is not placed in any row
            ' cell.
            qrystr = qrystr & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ," & _
                "(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
            ' The gmc and cmc codes from rs1 are spliced into "code in (...)", null where the voucher
            ' has no line on that side. The gmc name is shown under From and the cmc name under To.
            Dim GmcCode As String = If(IsDBNull(rs1.Fields("gmc").Value), "null", CStr(rs1.Fields("gmc").Value))
            Dim CmcCode As String = If(IsDBNull(rs1.Fields("cmc").Value), "null", CStr(rs1.Fields("cmc").Value))
            qrystr = qrystr & " (select name from master1 where code in (" & GmcCode & ")) as GMC," & _
                        "(select name from master1 where code in (" & CmcCode & ")) as CMC,"

            ' gqty sums v145 over lines of the same voucher, item and srno whose mastercode2
            ' equals the voucher's cmc, limited to the report dates. When cmc is null the text
            ' becomes "t.mastercode2=null", which SQL never treats as true, so gqty is null and
            ' the Quantity cell stays blank.
            qrystr = qrystr & " (select sum(v145) from tran2 as t " & _
                        " where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1" & _
                        " and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 31 & "" & _
                        " and t.dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "   and t.dated <=  " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and t.srno = tran2.srno) as gqty, "
            ' gamt works like gqty but sums v151. It feeds the Amount column only when item 4 is
            ' "Y".
            qrystr = qrystr & " (select sum(v151) from tran2 as t " & _
                        " where t.mastercode2=" & CmcCode & " and t.srno<1000 and t.mastercode1=tran2.mastercode1" & _
                        " and t.vchcode=tran2.vchcode and t.trantype=1 and t.vchtype=" & 31 & "" & _
                        " and t.dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "   and t.dated <=  " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & "  and t.srno = tran2.srno ) as gamt "

            qrystr = qrystr & " from tran2 "
            ' The item query is restricted to the single voucher code from the current driver row.
            qrystr = qrystr & " where trantype=1  and vchcode = " & rs1.Fields("vchcode").Value & " and vchtype=" & 31 & " "

            ' The requisition filter maps its text to rectype: "Purchase Requisition" to 38,
            ' "In-House Requisition" to 37 and "Production Order" to 39. Any other text adds no
            ' rectype condition, so every kind of item line is listed.
            If ReportFilters.Item(10) = "Purchase Requisition" Then
                qrystr = qrystr & " and rectype in (" & 38 & ")"
            ElseIf ReportFilters.Item(10) = "In-House Requisition" Then
                qrystr = qrystr & " and rectype in (" & 37 & ")"
            ElseIf ReportFilters.Item(10) = "Production Order" Then
                qrystr = qrystr & " and rectype = 39"
            End If

            ' For all series, the query is limited to the tag group's in-list when tag series
            ' groups are on, and otherwise excludes series code 1488. For one series, the name is
            ' converted back to its code for type 31.
            If ReportFilters.Item(0) = "--All Series--" Then
                If g_GeneralSettings.GeneralDetails.EnableTagSeriesGroup = True Then
                    qrystr = qrystr & " and seriescode in (" & Previous_Tag_Group & ") "
                End If
                If g_GeneralSettings.GeneralDetails.EnableTagSeriesGroup = False Then
                    qrystr = qrystr & " and seriescode <> 1488  "
                End If
            Else
                qrystr = qrystr & " and seriescode = " & g_Master.MasterSeriesName2Code(ReportFilters.Item(0), 31) & "  "
            End If

            ' Only lines with srno below 1000 are listed as items.
            qrystr = qrystr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " and srno < 1000 "

            ' Grouping by srno keeps each item line as its own row, even when one item appears on
            ' several lines of a voucher. The rows then come out by date, voucher number and
            ' voucher code.
            qrystr = qrystr & "  group by vchcode ,SeriesCode ,dated ,vchcode , vchno,mastercode1,srno  order by dated,vchno,vchcode"
            Dim rd_serial As New ADODB.Recordset
            rd_serial = g_General.RunSqlQueryReturn(qrystr, 1)

            Do While rd_serial.EOF <> True
                ' Every slot is reset for each item line, so no value from an earlier row is
                ' carried over.
                lvItemArray(0) = ""
                lvItemArray(1) = ""
                lvItemArray(2) = ""
                lvItemArray(3) = ""
                lvItemArray(4) = ""
                lvItemArray(5) = ""
                lvItemArray(6) = ""
                lvItemArray(7) = ""
                lvItemArray(8) = ""
                lvItemArray(9) = ""
                lvItemArray(10) = ""
                lvItemArray(11) = ""
                lvItemArray(12) = ""
                lvItemArray(13) = ""
                lvItemArray(14) = ""
                lvItemArray(15) = ""
                lvItemArray(16) = ""
                For k As Integer = 17 To UBound(lvItemArray)
                    lvItemArray(k) = ""
                Next
                ' j is the write position in the row array and moves in step with the column
                ' order. With item 11 "N" and amounts shown: Date 0, Vch No 1, From 2, To 3, Item
                ' Name 4, Quantity 5, Amount 6, Short Narration 7, optional fields from 8. With
                ' item 11 "Y", each position moves up by one.
                j = 0

                ' Slot 0 belongs to the marker column and stays empty whatever the status, and j
                ' skips it in either case. The approval state is shown through the row colour
                ' instead.
                If ReportFilters.Item(11) = "Y" Then
                    If rs1.Fields("approvalstatus").Value = 0 Then
                        lvItemArray(j) = ""
                    End If
                    j = j + 1
                End If

                ' Only the first item row of a voucher fills Date, Vch No, From and To, and
                ' Entryno counts vouchers at that moment. For a voucher with three lines, the
                ' first row shows the header cells and the next two leave those four cells blank
                ' but keep the same Entryno.
                If PreviousVchCode <> rd_serial.Fields("vchcode").Value Then
                    Entryno = Entryno + 1
                    If AppGlobals.Comp_CompanyDateType = NepaliCalendarType Then
                        lvItemArray(j) = ConvertDateToNepali(CDate(rd_serial.Fields("dated").Value))
                    Else
                        lvItemArray(j) = Format(rd_serial.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    j = j + 1

                    If Not IsDBNull(rd_serial.Fields("vchno").Value) Then
                        lvItemArray(j) = Trim(CStr(rd_serial.Fields("vchno").Value))
                    End If
                    j = j + 1

                    If Not IsDBNull(rd_serial.Fields("gmc").Value) Then
                        lvItemArray(j) = CStr(rd_serial.Fields("gmc").Value)
                    End If
                    j = j + 1

                    If Not IsDBNull(rd_serial.Fields("cmc").Value) Then
                        lvItemArray(j) = CStr(rd_serial.Fields("cmc").Value)
                    End If
                    j = j + 1
                Else
                    lvItemArray(j) = ""
                    j = j + 1
                    lvItemArray(j) = ""
                    j = j + 1
                    lvItemArray(j) = ""
                    j = j + 1
                    lvItemArray(j) = ""
                    j = j + 1

                End If

                ' Remembering the code after the cells are written is what makes the next row of
                ' the same voucher take the blank branch. Because the variable lives outside the
                ' outer loop, the comparison also works across driver rows.
                PreviousVchCode = CDbl(rd_serial.Fields("vchcode").Value)

                If Not IsDBNull(rd_serial.Fields("itemName").Value) Then
                    lvItemArray(j) = CStr(rd_serial.Fields("itemName").Value)
                End If

                j = j + 1

                ' A null quantity leaves its cell blank but still advances j, so the later cells
                ' keep their columns. Negative quantities are shown and totalled as their absolute
                ' value: lines of 3 and -2 both display as positive and add up to a column total
                ' of 5.
                If IsDBNull(rd_serial.Fields("gqty").Value) Then
                    j = j + 1
                ElseIf rd_serial.Fields("gqty").Value >= 0 Then
                    lvItemArray(j) = FormatQty(CStr(rd_serial.Fields("gqty").Value), g_VoucherConfig.QtyDecimal)
                    ' A footer slot that is still blank is first set to 0 so that the addition
                    ' works. With Option Strict Off, the stored text and the Double are added as
                    ' numbers, and FormatNumber_New then stores the new total at two decimals
                    ' under the same column index.
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatNumber_New(Throw_Total_Footer(j) + CDbl(rd_serial.Fields("gqty").Value), 2)
                    j = j + 1
                Else
                    lvItemArray(j) = FormatQty(CStr(rd_serial.Fields("gqty").Value * (-1)), g_VoucherConfig.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                    Throw_Total_Footer(j) = FormatNumber_New(Throw_Total_Footer(j) + CDbl(rd_serial.Fields("gqty").Value * (-1)), 2)
                    j = j + 1
                End If

                ' Runs only when amounts are shown. This keeps j in line with the Amount column
                ' added earlier under the same switch, and totals are kept as absolute values in
                ' the same way as quantities.
                If ReportFilters.Item(4) = "Y" Then
                    If IsDBNull(rd_serial.Fields("gamt").Value) Then
                        j = j + 1
                    ElseIf rd_serial.Fields("gamt").Value >= 0 Then
                        lvItemArray(j) = FormatNumber_New(CDbl(rd_serial.Fields("gamt").Value), g_Company.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatNumber_New(Throw_Total_Footer(j) + CDbl(rd_serial.Fields("gamt").Value), 2)
                        j = j + 1
                    Else
                        lvItemArray(j) = FormatNumber_New(CDbl(rd_serial.Fields("gamt").Value * (-1)), g_Company.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
                        Throw_Total_Footer(j) = FormatNumber_New(Throw_Total_Footer(j) + CDbl(rd_serial.Fields("gamt").Value * (-1)), 2)
                        j = j + 1
                    End If
                End If

                ' The Short Narration cell is always written empty here, and j moves past it so
                ' optional fields land under their own headers.
                lvItemArray(j) = ""
                j = j + 1

                ' Optional values are read from vchotherinfo for the voucher and written to twenty
                ' consecutive cells starting after Short Narration. When no row exists, those
                ' cells stay empty from the reset at the top of the line.
                If ReportFilters.Item(9) = "Y" Then
                    Dim rs_query As String
                    rs_query = "select * from vchotherinfo where vchcode=" & rd_serial.Fields("vchcode").Value & ""
                    Dim rs_otherinfo As New ADODB.Recordset
                    rs_otherinfo = g_General.RunSqlQueryReturn(rs_query, 1)
                    If rs_otherinfo.RecordCount > 0 Then
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op1").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op2").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op3").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op4").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op5").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op6").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op7").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op8").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op9").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op10").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op11").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op12").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op13").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op14").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op15").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op16").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op17").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op18").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op19").Value)
                        j = j + 1
                        lvItemArray(j) = CStr(rs_otherinfo.Fields("op20").Value)
                        j = j + 1
                    End If

                End If

                ' The item row is added before its detail sub-rows, so each block of serial,
                ' batch, parameter and MRP rows appears directly under the line it belongs to.
                Dim itmX As New ListViewItem(lvItemArray)
                ' Every row, including sub-rows, carries the Tag
                ' "vchcode;seriescode;31;Entryno;RecCount;". Selecting any row therefore leads to
                ' its voucher, and the last two fields give the voucher's position and the total
                ' count.
                itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"

                ' Maroon marks vouchers whose driver-row approvalstatus is 0, and only when
                ' unapproved vouchers were asked for through item 11.
                If ReportFilters.Item(11) = "Y" And rs1.Fields("approvalstatus").Value = 0 Then
                    itmX.ForeColor = Drawing.Color.Maroon
                End If
                MastList.Items.Add(itmX)
                ' Serial-number details are looked up by item code, voucher and the report dates.
                ' A green caption row is added only when at least one record exists.
                If ReportFilters.Item(5) = "Y" Then
                    tserialstr = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rd_serial.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rd_serial.Fields("vchcode").Value & " "
                    tserialstr = tserialstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "
                    Dim rs_serial As New ADODB.Recordset
                    rs_serial = g_General.RunSqlQueryReturn(tserialstr, 1)

                    ' Header and sub-rows reuse the same array, clearing only their leading slots
                    ' before writing. The caption goes into slot 4, which is the Item Name column
                    ' when no marker column is present.
                    If rs_serial.RecordCount > 0 Then
                        lvItemArray(0) = ""
                        lvItemArray(1) = ""
                        j = 2
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = "***** serial no. wise details *****"
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        itmX = New ListViewItem(lvItemArray)
                        itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                        itmX.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(itmX)
                    End If
                    Do While rs_serial.EOF <> True

                        ' Records with vchtype 0 are skipped without adding a row but are still
                        ' stepped past, and the caption row above may still appear when every
                        ' record has vchtype 0.
                        If rs_serial.Fields("vchtype").Value <> 0 Then
                            lvItemArray(0) = ""
                            lvItemArray(1) = ""

                            j = 2
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            ' Each detail text joins the serial number, seven spaces, the
                            ' quantity, and the value from v3 when amounts are shown. A negative
                            ' quantity and value are flipped, so mainqty -2 with v3 -150 is
                            ' formatted from 2 and 150.
                            If (rs_serial.Fields("mainqty").Value >= 0) Then
                                If ReportFilters.Item(4) = "Y" Then
                                    lvItemArray(j) = rs_serial.Fields("serialno").Value & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("v3").Value, 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = rs_serial.Fields("serialno").Value & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("mainqty").Value, 2)
                                    j = j + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    lvItemArray(j) = rs_serial.Fields("serialno").Value & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("v3").Value * (-1), 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = rs_serial.Fields("serialno").Value & " " & Space(5) & " " & FormatNumber_New(rs_serial.Fields("mainqty").Value * (-1), 2)
                                    j = j + 1
                                End If
                            End If

                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            itmX = New ListViewItem(lvItemArray)
                            itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                            itmX.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(itmX)
                        End If
                        rs_serial.MoveNext()
                    Loop

                End If

                ' Batch details match the item through batchdetails.mastercode2 instead of an item
                ' code column. Otherwise they follow the same caption, skip and sign rules as the
                ' serial rows.
                If ReportFilters.Item(6) = "Y" Then
                    'rs_batch
                    tbatchstr = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rd_serial.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rd_serial.Fields("vchcode").Value & ""
                    tbatchstr = tbatchstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "
                    Dim rs_batch As New ADODB.Recordset
                    rs_batch = g_General.RunSqlQueryReturn(tbatchstr, 1)

                    If rs_batch.RecordCount > 0 Then
                        lvItemArray(0) = ""
                        lvItemArray(1) = ""
                        j = 2
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = "***** Batch wise details *****"
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        itmX = New ListViewItem(lvItemArray)
                        itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                        itmX.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(itmX)
                    End If
                    Do While rs_batch.EOF <> True

                        If rs_batch.Fields("vchtype").Value <> 0 Then
                            lvItemArray(0) = ""
                            lvItemArray(1) = ""

                            j = 2
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            If (rs_batch.Fields("mainqty").Value >= 0) Then
                                If ReportFilters.Item(4) = "Y" Then
                                    lvItemArray(j) = rs_batch.Fields("batchno").Value & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("v3").Value, 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = rs_batch.Fields("batchno").Value & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("mainqty").Value, 2)
                                    j = j + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    lvItemArray(j) = rs_batch.Fields("batchno").Value & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("v3").Value * (-1), 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = rs_batch.Fields("batchno").Value & " " & Space(5) & " " & FormatNumber_New(rs_batch.Fields("mainqty").Value * (-1), 2)
                                    j = j + 1
                                End If
                            End If

                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            itmX = New ListViewItem(lvItemArray)
                            itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                            itmX.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(itmX)
                        End If
                        rs_batch.MoveNext()
                    Loop
                End If

                ' Parameter details first find the parameter configuration for the item's group.
                ' Each configuration row found repeats the detail query and adds its own caption
                ' and rows.
                If ReportFilters.Item(7) = "Y" Then
                    'rs_param
                    Dim varrs As ADODB.Recordset

                    Dim tpara, tstr As String
                    Dim udtGrpinfo As MasterConfig.udtMasterItemGrp
                    ' The item's parent group code is resolved through MasterCode2ParGrpCode, and
                    ' that group's settings decide which parameterconfig rows apply.
                    udtGrpinfo = MasterSettings.LoadItemGrpMaster(g_Master.MasterCode2ParGrpCode(rd_serial.Fields("mastercode1").Value))

                    ' Group setting 0 reads the configuration stored under item group -1. Any
                    ' other value reads the configuration of the item's own parent group in
                    ' master1.
                    If udtGrpinfo.ParameterConfigType = 0 Then
                        tstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        tstr = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rd_serial.Fields("mastercode1").Value & ")"
                    End If

                    varrs = New ADODB.Recordset
                    varrs = g_General.RunSqlQueryReturn(tstr, 1)

                    ' The first nine array slots are cleared for each configuration row, which
                    ' also clears the item row's values from those positions before the caption is
                    ' written.
                    Do While varrs.EOF <> True

                        lvItemArray(0) = ""
                        lvItemArray(1) = ""
                        lvItemArray(2) = ""
                        lvItemArray(3) = ""
                        lvItemArray(4) = ""
                        lvItemArray(5) = ""
                        lvItemArray(6) = ""
                        lvItemArray(7) = ""
                        lvItemArray(8) = ""

                        Dim ptype As Object
                        ' numberofparameter decides how many P labels each detail row shows.
                        ' Values 1 to 5 print that many, and any other value leaves slot 4 as
                        ' cleared above.
                        ptype = varrs.Fields("numberofparameter").Value

                        ' munit is the name of the master1 row whose code is the item's v1, shown
                        ' after each quantity. The details are read for this item and voucher
                        ' within the report dates.
                        tpara = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rd_serial.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rd_serial.Fields("mastercode1").Value & ""
                        tpara = tpara & " and vchcode=" & rd_serial.Fields("Vchcode").Value & " and vchtype=" & 31 & " "

                        tpara = tpara & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "

                        Dim rs_param As New ADODB.Recordset
                        rs_param = g_General.RunSqlQueryReturn(tpara, 1)

                        ' No caption or rows are added when the item has no parameter details in
                        ' this voucher.
                        If rs_param.RecordCount > 0 Then
                            lvItemArray(0) = ""
                            lvItemArray(1) = ""
                            j = 2
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = "***** Parameters wise details *****"
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            itmX = New ListViewItem(lvItemArray)
                            itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                            itmX.ForeColor = Drawing.Color.Green
                            MastList.Items.Add(itmX)
                            Do While rs_param.EOF <> True
                                lvItemArray(0) = ""
                                lvItemArray(1) = ""

                                j = 2
                                lvItemArray(j) = ""
                                j = j + 1
                                lvItemArray(j) = ""
                                j = j + 1

                                If (rs_param.Fields("mainqty").Value >= 0) Then

                                    ' Each Pn label takes its caption from parameterconfig (p1 to
                                    ' p5) and its value by turning the stored para code into a
                                    ' name. With two parameters a row reads "P1(caption) : name ,
                                    ' P2(caption) : name , Qty : quantity(unit)".
                                    If ptype = 1 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value, 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 2 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value, 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 3 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value, 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 4 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , P4(" & varrs.Fields("p4").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para4").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value, 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 5 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , P4(" & varrs.Fields("p4").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para4").Value) & " , P5(" & varrs.Fields("p5").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para5").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value, 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    End If

                                Else
                                    If ptype = 1 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value * (-1), 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 2 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value * (-1), 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 3 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value * (-1), 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 4 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , P4(" & varrs.Fields("p4").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para4").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value * (-1), 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    ElseIf ptype = 5 Then
                                        lvItemArray(j) = "P1(" & varrs.Fields("p1").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para1").Value) & " , P2(" & varrs.Fields("p2").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para2").Value) & " , P3(" & varrs.Fields("p3").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para3").Value) & " , P4(" & varrs.Fields("p4").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para4").Value) & " , P5(" & varrs.Fields("p5").Value & ")" & " : " & g_Master.MasterParameterCode2Name(rs_param.Fields("para5").Value) & " , Qty : " & FormatNumber_New(rs_param.Fields("mainqty").Value * (-1), 2) & "(" & rs_param.Fields("munit").Value & ")"
                                        j = j + 1
                                    End If

                                End If
                                j = j + 1
                                lvItemArray(j) = ""
                                j = j + 1
                                lvItemArray(j) = ""
                                j = j + 1
                                lvItemArray(j) = ""
                                j = j + 1

                                itmX = New ListViewItem(lvItemArray)
                                itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                                itmX.ForeColor = Drawing.Color.Chocolate
                                MastList.Items.Add(itmX)
                                rs_param.MoveNext()
                            Loop
                        End If
                        varrs.MoveNext()
                    Loop
                End If

                ' MRP details follow the serial-row pattern, with the MRP value prefixed by "MRP:"
                ' in place of a serial number.
                If ReportFilters.Item(8) = "Y" Then
                    'rs_MRP
                    tMRPstr = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rd_serial.Fields("mastercode1").Value & " and vchtype=" & 31 & " and vchcode=" & rd_serial.Fields("vchcode").Value & " "
                    tMRPstr = tMRPstr & " and dated >= " & getDateForDB(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & getDateForDB(CDate(ReportFilters.Item(2)), 0, False) & " "
                    Dim rs_MRP As New ADODB.Recordset
                    rs_MRP = g_General.RunSqlQueryReturn(tMRPstr, 1)

                    If rs_MRP.RecordCount > 0 Then
                        lvItemArray(0) = ""
                        lvItemArray(1) = ""
                        j = 2
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = "***** MRP wise details *****"
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        lvItemArray(j) = ""
                        j = j + 1
                        itmX = New ListViewItem(lvItemArray)
                        itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                        itmX.ForeColor = Drawing.Color.Green
                        MastList.Items.Add(itmX)
                    End If
                    Do While rs_MRP.EOF <> True

                        ' As with serials and batches, records with vchtype 0 add no row.
                        If rs_MRP.Fields("vchtype").Value <> 0 Then
                            lvItemArray(0) = ""
                            lvItemArray(1) = ""

                            j = 2
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            If (rs_MRP.Fields("mainqty").Value >= 0) Then
                                If ReportFilters.Item(4) = "Y" Then
                                    ' With amounts shown, the text holds the MRP, the quantity and
                                    ' the v3 value. A negative mainqty flips the sign of both
                                    ' numbers, just as in the other detail kinds.
                                    lvItemArray(j) = "MRP:" & rs_MRP.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("mainqty").Value, 2) & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("v3").Value, 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = "MRP:" & rs_MRP.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("mainqty").Value, 2)
                                    j = j + 1
                                End If
                            Else
                                If ReportFilters.Item(4) = "Y" Then
                                    lvItemArray(j) = "MRP:" & rs_MRP.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("mainqty").Value * (-1), 2) & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("v3").Value * (-1), 2)
                                    j = j + 1
                                Else
                                    lvItemArray(j) = "MRP:" & rs_MRP.Fields("mrp").Value & " " & Space(5) & " " & FormatNumber_New(rs_MRP.Fields("mainqty").Value * (-1), 2)
                                    j = j + 1
                                End If
                            End If

                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1
                            lvItemArray(j) = ""
                            j = j + 1

                            itmX = New ListViewItem(lvItemArray)
                            itmX.Tag = rd_serial.Fields("vchcode").Value & ";" & rd_serial.Fields("seriescode").Value & ";" & 31 & ";" & Entryno & ";" & RecCount & ";"
                            itmX.ForeColor = Drawing.Color.Chocolate
                            MastList.Items.Add(itmX)
                        End If
                        rs_MRP.MoveNext()
                    Loop
                End If

                ' Moving the item cursor only after all of a line's detail queries have finished
                ' keeps rd_serial valid for the Tag strings and the codes those queries use.
                rd_serial.MoveNext()
            Loop
            rs1.MoveNext()
        Loop

        ' These closing steps match the early exit at the top. They leave reportAbort True after a
        ' full load and hide the progress bar, and DoEvents lets the form repaint before control
        ' returns to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
