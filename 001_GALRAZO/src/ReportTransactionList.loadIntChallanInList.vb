' Fills a details-view ListView with one row per item of each vchtype 41 voucher in a date range,
' and keeps absolute quantity and amount totals in the caller's Throw_Total_Footer array.
' ReportFilters supplies, by position, the series, the dates, the item-name column, and Y or N
' switches for amounts, sub-rows, cancelled vouchers, optional fields and approval filtering. The
' columns are built first, then a count query runs, then a loop goes over the vouchers, running
' one item query for each voucher and further lookups for each item row. AppGlobals.reportAbort is
' polled once per voucher. It and AppGlobals.tmpentercnt are set True both on completion and on
' the stop path.
Imports ADODB
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' Two paths are chosen by RefreshReport and ReportReload. With the box checked and
    ''' ReportReload already True, the method only signals a stop and hides the progress bar.
    ''' Otherwise it clears and rebuilds MastList and sets ReportReload True. Because ReportReload
    ''' is ByRef and set True on every rebuild, a later call with RefreshReport checked takes the
    ''' stop path unless the caller resets ReportReload to False first. MastList,
    ''' Throw_Total_Footer, Lbl_Header4 and Lbl_Header5 are written in place.
    ''' </summary>
    Public Sub loadIntChallanInList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim gVoucherConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        ' Only GeneralDetails.EnableTagSeriesGroup and GeneralDetails.TagSeriesGroup are read from
        ' these user settings, to build the series IN-list used by the item query.
        Dim gConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Only QtyDecimal is read from these settings; it is the decimal count used when
        ' quantities are formatted for the Quantity column.
        Dim gQtySettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Loaded only when a specific series is chosen. Its OptFld count and its
        ' udtMasterOptionalFld captions decide which optional-field columns are added. With "--All
        ' Series--" it stays unassigned and is not read.
        Dim VchSeriesCfg As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim cnt As Long
        Dim SearchFlds, k As String
        ' Twenty flags, one per optional-field column. Each starts False and can be set by the
        ' OptFld ladder below. Each flag set True adds the column whose caption comes from
        ' udtMasterOptionalFld at the matching position.
        Dim showfld41 As Boolean
        Dim showfldop1 As Boolean
        Dim showfldop2 As Boolean
        Dim showfldop3 As Boolean
        Dim showfldop4 As Boolean
        Dim showfldop5 As Boolean
        Dim showfldop6 As Boolean
        Dim showfldop7 As Boolean
        Dim showfldop8 As Boolean
        Dim showfldop9 As Boolean
        Dim showfldop10 As Boolean
        Dim showfldop11 As Boolean
        Dim showfldop12 As Boolean
        Dim showfldop13 As Boolean
        Dim showfldop14 As Boolean
        Dim showfldop15 As Boolean
        Dim showfldop16 As Boolean
        Dim showfldop17 As Boolean
        Dim showfldop18 As Boolean
        Dim showfldop19 As Boolean
        ' Code of the voucher that produced the previous item row. It starts at 0 and persists
        ' across vouchers, so a change in value marks the first item row of a new voucher.
        Dim vchcodechk As Double
        ' Running write position in tempstr for the row being built. It is a Double used as an
        ' array index, which Visual Basic converts to Integer on each access.
        Dim gtcnt As Double
        Dim gssql As String
        Dim gen As ADODB.Recordset
        ' Stop path, taken when the refresh box is checked and a report has already been loaded.
        ' It sets AppGlobals.reportAbort, the flag the voucher loop below polls before each
        ' voucher. It then hides the progress bar and pumps pending window messages with DoEvents
        ' so the change is painted.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' If the tag series group is enabled but no matching row is found, k stays "-1" and
            ' the item query filters on seriescode in (-1).
            k = CStr(-1)
            ' When the group is enabled, only the first master1 row with mastertype 51 and code
            ' equal to the configured group is read. Its p1 value is later pasted verbatim between
            ' the parentheses of an IN clause, so p1 must hold a comma-separated list of numeric
            ' series codes for the item query to be valid SQL.
            If gConfig.GeneralDetails.EnableTagSeriesGroup Then
                gen = New Recordset
                gen.CursorLocation = CursorLocationEnum.adUseClient
                SearchFlds = "select top 1 p1 from master1  where mastertype=" & 51 & " and code =" & gConfig.GeneralDetails.TagSeriesGroup & " "
                gen = QueryExecutor.RunSqlQueryReturn(SearchFlds, 1)
                If gen.RecordCount > 0 Then
                    k = gen.Fields("p1").Value
                End If

            End If
            ' For a specific series, the optional-field columns come from that series'
            ' configuration. For "--All Series--" this ladder is skipped and the fixed Op1 to Op20
            ' headings are used instead.
            If ReportFilters.Item(0) <> "--All Series--" Then
                ' The series name is turned into its code with 41 as the second argument, the same
                ' value used as vchtype throughout, before the series configuration is loaded.
                VchSeriesCfg = gVoucherConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 41), "OptionalWindow", 0)
                ' Each OptFld value n from 1 to 20 sets showfld41 and showfldop1 up to
                ' showfldop(n-1), so n is the number of optional columns. For example, OptFld 3
                ' sets showfld41, showfldop1 and showfldop2, which later give columns for
                ' udtMasterOptionalFld(0) to (2), provided ReportFilters position 10 is "Y". Any
                ' value outside 1 to 20, including 0, sets no flag.
                If VchSeriesCfg.OptFld = 1 Then
                    showfld41 = True
                ElseIf VchSeriesCfg.OptFld = 2 Then
                    showfld41 = True
                    showfldop1 = True
                ElseIf VchSeriesCfg.OptFld = 3 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                ElseIf VchSeriesCfg.OptFld = 4 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                ElseIf VchSeriesCfg.OptFld = 5 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                ElseIf VchSeriesCfg.OptFld = 6 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                ElseIf VchSeriesCfg.OptFld = 7 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                ElseIf VchSeriesCfg.OptFld = 8 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                ElseIf VchSeriesCfg.OptFld = 9 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                ElseIf VchSeriesCfg.OptFld = 10 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                ElseIf VchSeriesCfg.OptFld = 11 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                ElseIf VchSeriesCfg.OptFld = 12 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                ElseIf VchSeriesCfg.OptFld = 13 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                ElseIf VchSeriesCfg.OptFld = 14 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                ElseIf VchSeriesCfg.OptFld = 15 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                ElseIf VchSeriesCfg.OptFld = 16 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                    showfldop15 = True
                ElseIf VchSeriesCfg.OptFld = 17 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                    showfldop15 = True
                    showfldop16 = True
                ElseIf VchSeriesCfg.OptFld = 18 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                    showfldop15 = True
                    showfldop16 = True
                    showfldop17 = True
                ElseIf VchSeriesCfg.OptFld = 19 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                    showfldop15 = True
                    showfldop16 = True
                    showfldop17 = True
                    showfldop18 = True
                ElseIf VchSeriesCfg.OptFld = 20 Then
                    showfld41 = True
                    showfldop1 = True
                    showfldop2 = True
                    showfldop3 = True
                    showfldop4 = True
                    showfldop5 = True
                    showfldop6 = True
                    showfldop7 = True
                    showfldop8 = True
                    showfldop9 = True
                    showfldop10 = True
                    showfldop11 = True
                    showfldop12 = True
                    showfldop13 = True
                    showfldop14 = True
                    showfldop15 = True
                    showfldop16 = True
                    showfldop17 = True
                    showfldop18 = True
                    showfldop19 = True
                End If
            End If
            ' Set before the list is rebuilt. The next call with the refresh box checked therefore
            ' takes the stop path even if this fill leaves early through the abort check.
            ReportReload = True
            LableHading.Text = "List of Internal Challan In Vouchers"
            ' Items and columns are both cleared because the column set depends on this call's
            ' filters. The subitem order built into tempstr below must match the column order
            ' added here.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' Runs before any row is built. The quantity and amount totals later add onto whatever
            ' Throw_Total_Footer holds, treating blank entries as zero.
            Call ClearMasterHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' The fixed columns, in subitem order, are: 0 Date, 1 Vch No, 2 Type, 3 From, 4 To, 5
            ' Item Name, 6 Quantity, and then 7 Amount only when amounts are on. The
            ' Throw_Total_Footer slots that hold totals use the same indices: 6 for quantity and 7
            ' for amount.
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
            MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("To", 150, HorizontalAlignment.Left)
            If ReportFilters.Item(5) = "N" And ReportFilters.Item(6) = "N" And ReportFilters.Item(7) = "N" And ReportFilters.Item(8) = "N" Then
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            Else
                MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
            ' ReportFilters position 4 equal to "Y" adds the Amount column. The row builder checks
            ' the same flag, so the Short Narration slot moves from index 7 to index 8 when
            ' amounts are on.
            If ReportFilters.Item(4) = "Y" Then
                MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
            End If
            ' Every item row fills this column with an empty string.
            MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
            ' Optional columns are added only when position 10 is "Y". Rows append the
            ' vchotherinfo values under the same test.
            If ReportFilters.Item(10) = "Y" Then
                ' With a single series, the columns added are the leading ones enabled by the
                ' ladder above, captioned from the series configuration in position order 0 to 19.
                If ReportFilters.Item(0) <> "--All Series--" Then
                    If showfld41 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop1 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop2 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop3 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop4 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop5 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop6 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop7 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop8 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop9 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop10 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop11 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop12 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop13 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop14 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop15 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop16 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop17 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop18 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                    End If
                    If showfldop19 = True Then
                        MastList.Columns.Add(VchSeriesCfg.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                    End If
                Else
                    ' With all series selected, twenty columns are added with the fixed headings
                    ' Op1 to Op20, matching the twenty vchotherinfo values (op1 to op20) that each
                    ' row can append.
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


            ' A shared row buffer of 201 strings (indices 0 to 200), reused for every ListView
            ' row. Each ListViewItem is built from the buffer's current contents, so any slot a
            ' row does not overwrite keeps the value left by the previous row.
            Dim tempstr(200) As String
            Call DisableListHandler("IntChallanInList", MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MastList.MultiSelect = True
            ' totalentries and cntr go into every item row's Tag: totalentries is the voucher
            ' count from the count query, and cntr is the 1-based position of the row's voucher
            ' among the vouchers that produced item rows.
            Dim totalentries As Long = 0
            Dim cntr As Long = 0
            Dim rst As ADODB.Recordset
            Dim grptransql As String
            Dim tst1 As ADODB.Recordset
            Dim othersql As String
            Dim itmtransql As String
            Dim itmtrans As ADODB.Recordset
            Dim lvitem As System.Windows.Forms.ListViewItem

            ' Counts vouchers for the Tag. The inner union has two parts: tran2 lines with
            ' trantype 1, grouped to one row per voucher, and tran1 headers whose cancelled value
            ' is nonzero. The outer count adds the rows of both parts; for example, 5 grouped
            ' vouchers plus 2 cancelled headers give an entryno of 7.
            grptransql = "select count(vchcode) as entryno from(select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & 41 & " and trantype=1"
            ' Position 11 equal to "N" keeps only vouchers whose tran1 row has v40 nonzero or
            ' approvalstatus equal to 0. With "Y" no approval filter is applied, and rows whose
            ' v40 is 0 are coloured later instead.
            If ReportFilters.Item(11) = "N" Then
                grptransql = grptransql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 41 & " )  "
            End If
            ' The dates come from ReportFilters positions 1 and 2 through CDate and are rendered
            ' for SQL by FormatDateField. The range is inclusive at both ends, and the same pair
            ' is reapplied to every query below.
            grptransql = grptransql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
            grptransql = grptransql & " group by dated,vchcode,vchno,seriescode"

            grptransql = grptransql & " union all "
            ' The second part of the union lists cancelled vouchers straight from the tran1
            ' headers. It also groups on cancelled, v1 and v2 because those columns appear in its
            ' select list.
            grptransql = grptransql & " select dated,vchcode,vchno,seriescode,cancelled as cancel,(select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & 41 & " and cancelled<>0 "
            If ReportFilters.Item(11) = "N" Then
                grptransql = grptransql & " and (v40 <> 0 or approvalstatus=0) "
            End If
            grptransql = grptransql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
            grptransql = grptransql & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2) as v"
            rst = New ADODB.Recordset
            ' If the count query returns no row, totalentries stays 0.
            rst = QueryExecutor.RunSqlQueryReturn(grptransql, 1)
            If rst.RecordCount > 0 Then
                totalentries = CLng(rst.Fields("entryno").Value)
            End If
            ' Source for the outer loop: the same two-part union as the count query, without the
            ' outer count and with v40 carried as approvalstatus. Each row gives one voucher's
            ' date, number, series, cancel value, and the master names for tran1.v1 (cmc) and
            ' tran1.v2 (gmc).
            itmtransql = "select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus, (select name from master1 where code=(select v1 from tran1 where tran1.vchcode=tran2.vchcode)) as cmc,(select name from master1 where code=(select v2 from tran1 where tran1.vchcode=tran2.vchcode)) as gmc from tran2 where vchtype=" & 41 & " and trantype=1 "
            If ReportFilters.Item(11) = "N" Then
                itmtransql = itmtransql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 41 & " )  "
            End If
            itmtransql = itmtransql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
            itmtransql = itmtransql & " group by dated,vchcode,vchno,seriescode"

            itmtransql = itmtransql & " union all "
            itmtransql = itmtransql & " select dated,vchcode,vchno,seriescode,cancelled as cancel, v40 as approvalstatus ,  (select name from master1 where code=tran1.v1) as cmc,(select name from master1 where code=tran1.v2) as gmc from tran1 where vchtype=" & 41 & " and cancelled<>0 "
            If ReportFilters.Item(11) = "N" Then
                itmtransql = itmtransql & " and (v40 <> 0 or approvalstatus=0) "
            End If
            itmtransql = itmtransql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
            ' v40 is added to the grouping here because the cancelled part selects it as
            ' approvalstatus.
            itmtransql = itmtransql & " group by dated,vchcode,vchno,seriescode,cancelled,v1,v2 ,v40  "
            itmtrans = New ADODB.Recordset
            itmtrans = QueryExecutor.RunSqlQueryReturn(itmtransql, 1)
            ' cnt is 1-based and is advanced after the bar is set, so with 4 voucher rows the bar
            ' shows 25, 50, 75 and 100.
            cnt = 1
            Do While itmtrans.EOF = False
                ' The shared abort flag is checked once per voucher, and leaving here skips the
                ' final block that sets the flags and hides the progress bar. This method only
                ' ever sets reportAbort to True, so rows are drawn only if reportAbort is False on
                ' entry.
                If AppGlobals.reportAbort = True Then
                    Exit Sub
                End If
                ' Percentage of vouchers reached, rounded by CInt. It relies on
                ' itmtrans.RecordCount giving the row count; with a count of 3, the values shown
                ' are 33, 67 and 100.
                PrgressBar.Value = CInt((cnt / itmtrans.RecordCount) * 100)
                cnt = cnt + 1
                ' Vouchers with cancel equal to 0 are expanded into item rows. Cancelled vouchers
                ' can only produce the single Cancelled row handled by the Else branch further
                ' down.
                If itmtrans.Fields("cancel").Value = 0 Then
                    ' Builds one row per item of this voucher. Quantities (v145) and amounts
                    ' (v151) are summed per mastercode1. The item name is taken from the master1
                    ' column named by ReportFilters position 3, which is pasted into the SQL as a
                    ' column expression.
                    gssql = " select SeriesCode ,dated ,vchcode , vchno ,rectype, mastercode1,"
                    gssql = gssql & " (select " & ReportFilters.Item(3) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"
                    gssql = gssql & " sum(v145) as gqty, "
                    gssql = gssql & " sum(v151) as gamt "
                    gssql = gssql & " from tran2 "
                    ' The voucher code from the outer row, together with 41 as vchtype, limits the
                    ' sums to this voucher's trantype 1 lines.
                    gssql = gssql & " where trantype=1  and vchcode = " & itmtrans.Fields("vchcode").Value & " and vchtype=" & 41 & ""
                    ' The series filter is applied here, once per voucher, and not in the outer
                    ' query. A voucher outside the chosen series or tag group returns no rows here
                    ' and adds nothing to the list, though it still advances the progress bar.
                    If ReportFilters.Item(0) <> "--All Series--" Then
                        gssql = gssql & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 41) & "  "
                    Else
                        If gConfig.GeneralDetails.EnableTagSeriesGroup Then
                            gssql = gssql & " and seriescode in (" & k & ") "
                        End If
                    End If
                    gssql = gssql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False)
                    gssql = gssql & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
                    ' Rows come back ordered by date, number and voucher code. Because the query
                    ' names one vchcode, every row in this result shares it.
                    gssql = gssql & "  group by vchcode ,SeriesCode ,dated ,vchcode ,rectype, vchno,mastercode1 order by dated,vchno,vchcode "
                    gen = New Recordset
                    gen = QueryExecutor.RunSqlQueryReturn(gssql, 1)
                    ' The header labels are rewritten for every active voucher with the same text
                    ' taken from the filters. Dates use FormatTallyDateFinancial when the company
                    ' date type is FinancialDateType, and dd-MM-yyyy otherwise.
                    Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
                    If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                        Lbl_Header5.Text = "From : " & FormatTallyDateFinancial(CDate(ReportFilters.Item(1))) & " To : " & FormatTallyDateFinancial(CDate(ReportFilters.Item(2)))
                    Else

                        Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
                    End If
                    Do While gen.EOF = False
                        ' Every slot of tempstr is blanked before an item row is built, so a main
                        ' row never carries text from a sub-row or an earlier item.
                        tempstr(0) = ""
                        tempstr(1) = ""
                        tempstr(2) = ""
                        tempstr(3) = ""
                        tempstr(4) = ""
                        tempstr(5) = ""
                        tempstr(6) = ""
                        tempstr(7) = ""
                        tempstr(8) = ""
                        tempstr(9) = ""
                        tempstr(10) = ""
                        tempstr(11) = ""
                        tempstr(12) = ""
                        tempstr(13) = ""
                        tempstr(14) = ""
                        tempstr(15) = ""
                        tempstr(16) = ""
                        For ClearIndex As Integer = 17 To UBound(tempstr)
                            tempstr(ClearIndex) = ""
                        Next
                        ' The write position restarts at 0. Each step below writes one slot and
                        ' advances the position, keeping the slots aligned with the column order.
                        gtcnt = 0

                        ' The first item row of a voucher carries its date, number and type and
                        ' counts the voucher in cntr. Later items of the same voucher leave those
                        ' three slots empty. For a voucher with items A and B, A's row shows all
                        ' three fields and B's row starts with three blanks; both rows repeat
                        ' From, To and the item fields.
                        If vchcodechk <> gen.Fields("vchcode").Value Then
                            cntr = cntr + 1

                            If AppGlobals.Comp_CompanyDateType = FinancialDateType Then
                                tempstr(gtcnt) = FormatTallyDateFinancial(CDate(gen.Fields("dated").Value))
                            Else

                                tempstr(gtcnt) = Format(gen.Fields("dated").Value, "dd-MM-yyyy")
                            End If
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = Trim(gen.Fields("vchno").Value)
                            gtcnt = gtcnt + 1
                            ' A rectype of 46 is labelled Stock Transfer; any other rectype is
                            ' labelled Process.
                            If gen.Fields("rectype").Value = 46 Then
                                tempstr(gtcnt) = "Stock Transfer"
                                gtcnt = gtcnt + 1
                            Else
                                tempstr(gtcnt) = "Process"
                                gtcnt = gtcnt + 1
                            End If
                            ' The From column receives gmc, the master name for tran1.v2, and the
                            ' To column receives cmc, the name for tran1.v1. Both come from the
                            ' outer voucher row.
                            tempstr(gtcnt) = itmtrans.Fields("gmc").Value
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = itmtrans.Fields("cmc").Value
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = gen.Fields("itemName").Value
                            gtcnt = gtcnt + 1
                            ' Quantities are shown and totalled as absolute values, because a
                            ' negative sum is multiplied by -1 first. The display uses QtyDecimal
                            ' decimals. The total in slot 6 is read back with CDbl, increased, and
                            ' rewritten through Mainformat with 2 decimals, so a blank slot is
                            ' first set to 0. For example, a blank slot and a gqty of -5 leave the
                            ' slot holding Mainformat(5, 2); a following gqty of 3 makes it
                            ' Mainformat(8, 2).
                            If gen.Fields("gqty").Value >= 0 Then
                                tempstr(gtcnt) = FormatIndianNumbers(gen.Fields("gqty").Value, gQtySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                    Throw_Total_Footer(gtcnt) = 0
                                End If
                                Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gqty").Value), 2)
                                gtcnt = gtcnt + 1
                            Else
                                tempstr(gtcnt) = FormatIndianNumbers((gen.Fields("gqty").Value * -1), gQtySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                    Throw_Total_Footer(gtcnt) = 0
                                End If
                                Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gqty").Value * -1), 2)
                                gtcnt = gtcnt + 1
                            End If
                            ' The amount slot is filled only when the Amount column is on. Like
                            ' the quantity, it is shown and totalled as an absolute value. It is
                            ' displayed with DefaultInfoSettings.CurrencyDecimalPlace decimals and
                            ' accumulated into Throw_Total_Footer slot 7 with 2 decimals.
                            If ReportFilters.Item(4) = "Y" Then
                                If gen.Fields("gamt").Value >= 0 Then
                                    tempstr(gtcnt) = Mainformat(gen.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                        Throw_Total_Footer(gtcnt) = 0
                                    End If
                                    Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gamt").Value), 2)
                                    gtcnt = gtcnt + 1
                                Else
                                    tempstr(gtcnt) = Mainformat((gen.Fields("gamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                        Throw_Total_Footer(gtcnt) = 0
                                    End If
                                    Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gamt").Value * -1), 2)
                                    gtcnt = gtcnt + 1
                                End If
                            End If
                            ' Writes the empty Short Narration value. After it, gtcnt points at
                            ' the first optional-field slot: 8 without amounts, or 9 with them.
                            tempstr(gtcnt) = ""
                            gtcnt = gtcnt + 1
                        Else
                            ' Continuation row for another item of the same voucher. The date,
                            ' number and type slots stay empty, and the remaining slots and totals
                            ' are filled exactly as for the first item row.
                            tempstr(gtcnt) = ""
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = ""
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = ""
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = itmtrans.Fields("gmc").Value
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = itmtrans.Fields("cmc").Value
                            gtcnt = gtcnt + 1
                            tempstr(gtcnt) = gen.Fields("itemName").Value
                            gtcnt = gtcnt + 1
                            If gen.Fields("gqty").Value >= 0 Then
                                tempstr(gtcnt) = FormatIndianNumbers(gen.Fields("gqty").Value, gQtySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                    Throw_Total_Footer(gtcnt) = 0
                                End If
                                Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gqty").Value), 2)
                                gtcnt = gtcnt + 1
                            Else
                                tempstr(gtcnt) = FormatIndianNumbers((gen.Fields("gqty").Value * -1), gQtySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                    Throw_Total_Footer(gtcnt) = 0
                                End If
                                Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gqty").Value * -1), 2)
                                gtcnt = gtcnt + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                If gen.Fields("gamt").Value >= 0 Then
                                    tempstr(gtcnt) = Mainformat(gen.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                        Throw_Total_Footer(gtcnt) = 0
                                    End If
                                    Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gamt").Value), 2)
                                    gtcnt = gtcnt + 1
                                Else
                                    tempstr(gtcnt) = Mainformat((gen.Fields("gamt").Value * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(gtcnt))) = 0 Then
                                        Throw_Total_Footer(gtcnt) = 0
                                    End If
                                    Throw_Total_Footer(gtcnt) = Mainformat(CDbl(Throw_Total_Footer(gtcnt)) + CDbl(gen.Fields("gamt").Value * -1), 2)
                                    gtcnt = gtcnt + 1
                                End If
                            End If
                            tempstr(gtcnt) = ""
                            gtcnt = gtcnt + 1
                        End If
                        ' Remembered after every item row so the next row can tell whether it
                        ' starts a new voucher.
                        vchcodechk = gen.Fields("vchcode").Value


                        ' Optional-field values are read from vchotherinfo for the row's voucher,
                        ' once per item row. When a row is found, all twenty values op1 to op20
                        ' are appended from the current write position, whatever number of
                        ' optional columns was added. With no row found, these slots stay blank.
                        If ReportFilters.Item(10) = "Y" Then
                            othersql = "select * from vchotherinfo where vchcode=" & gen.Fields("vchcode").Value & ""
                            tst1 = New ADODB.Recordset
                            tst1 = QueryExecutor.RunSqlQueryReturn(othersql, 1)
                            If tst1.RecordCount > 0 Then
                                tempstr(gtcnt) = tst1.Fields("op1").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op2").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op3").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op4").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op5").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op6").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op7").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op8").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op9").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op10").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op11").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op12").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op13").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op14").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op15").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op16").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op17").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op18").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op19").Value
                                gtcnt = gtcnt + 1
                                tempstr(gtcnt) = tst1.Fields("op20").Value
                                gtcnt = gtcnt + 1
                            End If
                        End If
                        lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                        ' The Tag format is vchcode;seriescode;41;cntr;totalentries; with a
                        ' trailing semicolon. For example, 123;7;41;2;15; is the second voucher of
                        ' 15 counted. Only item rows get a Tag; sub-rows and Cancelled rows have
                        ' none.
                        lvitem.Tag = gen.Fields("vchcode").Value & ";" & gen.Fields("seriescode").Value & ";" & 41 & ";" & cntr & ";" & totalentries & ";"
                        ' With position 11 set to "Y" (no approval filter), rows whose voucher has
                        ' v40 equal to 0 are drawn in maroon.
                        If ReportFilters.Item(11) = "Y" And itmtrans.Fields("approvalstatus").Value = 0 Then
                            lvitem.ForeColor = Color.Maroon
                        End If
                        MastList.Items.Add(lvitem)
                        ' Serial sub-rows for this item and voucher, within the same date range. A
                        ' green heading row is added if any serial record exists, followed by one
                        ' chocolate row per record with a nonzero vchtype.
                        If ReportFilters.Item(5) = "Y" Then
                            Dim qrystr As String = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & gen.Fields("mastercode1").Value & " and vchtype=" & 41 & " and vchcode=" & gen.Fields("vchcode").Value & " "
                            qrystr = qrystr & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
                            Dim serrst As Recordset
                            serrst = New Recordset
                            serrst = QueryExecutor.RunSqlQueryReturn(qrystr, 1)
                            ' Sub-rows rewrite only slots 0 to 7. Slot 4, under the To column,
                            ' carries the text, and slots 8 and above keep whatever the item row
                            ' above left there.
                            If serrst.RecordCount > 0 Then
                                tempstr(0) = ""
                                tempstr(1) = ""
                                tempstr(2) = ""
                                tempstr(3) = ""
                                tempstr(4) = "***** serial no. wise details *****"
                                tempstr(5) = ""
                                tempstr(6) = ""
                                tempstr(7) = ""
                                lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                lvitem.ForeColor = Color.Green
                                MastList.Items.Add(lvitem)
                            End If
                            Do While serrst.EOF = False
                                ' Records with vchtype 0 produce no row, though they still count
                                ' toward the RecordCount test that added the heading.
                                If serrst.Fields("vchtype").Value <> 0 Then

                                    tempstr(0) = ""
                                    tempstr(1) = ""
                                    tempstr(2) = ""
                                    tempstr(3) = ""
                                    ' The text is the serial number, seven spaces, and the
                                    ' absolute quantity with 2 decimals; when amounts are on,
                                    ' seven more spaces and the absolute v3 value follow. For
                                    ' serial S1 with a mainqty of -2 and amounts off, the text is
                                    ' S1, seven spaces, then Mainformat(2, 2).
                                    If serrst.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = serrst.Fields("serialno").Value & " " & Space(5) & " " & Mainformat(serrst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Mainformat(serrst.Fields("v3").Value, 2)
                                        Else
                                            tempstr(4) = serrst.Fields("serialno").Value & " " & Space(5) & " " & Mainformat(serrst.Fields("mainqty").Value, 2)
                                        End If
                                    Else
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = serrst.Fields("serialno").Value & " " & Space(5) & " " & Mainformat((serrst.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & Mainformat((serrst.Fields("v3").Value * -1), 2)
                                        Else
                                            tempstr(4) = serrst.Fields("serialno").Value & " " & Space(5) & " " & Mainformat((serrst.Fields("mainqty").Value * -1), 2)
                                        End If
                                    End If

                                    tempstr(5) = ""
                                    tempstr(6) = ""
                                    tempstr(7) = ""
                                    lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                    lvitem.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvitem)
                                End If
                                serrst.MoveNext()
                            Loop
                        End If

                        ' Batch sub-rows follow the serial pattern. They match batchdetails rows
                        ' whose mastercode2 equals the item code, and the batch number leads the
                        ' text.
                        If ReportFilters.Item(6) = "Y" Then
                            Dim qrystr As String = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & gen.Fields("mastercode1").Value & " and vchtype=" & 41 & " and vchcode=" & gen.Fields("vchcode").Value & " "
                            qrystr = qrystr & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
                            Dim batchrst As Recordset
                            batchrst = New Recordset
                            batchrst = QueryExecutor.RunSqlQueryReturn(qrystr, 1)
                            If batchrst.RecordCount > 0 Then
                                tempstr(0) = ""
                                tempstr(1) = ""
                                tempstr(2) = ""
                                tempstr(3) = ""
                                tempstr(4) = "***** Batch wise details *****"
                                tempstr(5) = ""
                                tempstr(6) = ""
                                tempstr(7) = ""
                                lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                lvitem.ForeColor = Color.Green
                                MastList.Items.Add(lvitem)
                            End If
                            Do While batchrst.EOF = False
                                If batchrst.Fields("vchtype").Value <> 0 Then
                                    tempstr(0) = ""
                                    tempstr(1) = ""
                                    tempstr(2) = ""
                                    tempstr(3) = ""
                                    If batchrst.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = batchrst.Fields("batchno").Value & " " & Space(5) & " " & Mainformat(batchrst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Mainformat(batchrst.Fields("v3").Value, 2)
                                        Else
                                            tempstr(4) = batchrst.Fields("batchno").Value & " " & Space(5) & " " & Mainformat(batchrst.Fields("mainqty").Value, 2)
                                        End If
                                    Else
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = batchrst.Fields("batchno").Value & " " & Space(5) & " " & Mainformat((batchrst.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & Mainformat((batchrst.Fields("v3").Value * -1), 2)
                                        Else
                                            tempstr(4) = batchrst.Fields("batchno").Value & " " & Space(5) & " " & Mainformat((batchrst.Fields("mainqty").Value * -1), 2)
                                        End If
                                    End If

                                    tempstr(5) = ""
                                    tempstr(6) = ""
                                    tempstr(7) = ""
                                    lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                    lvitem.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvitem)
                                End If
                                batchrst.MoveNext()
                            Loop
                        End If

                        ' Parameter sub-rows. The settings of the item's group decide which
                        ' parameterconfig rows apply: ParameterConfigType 0 reads the entry stored
                        ' with itemgrpcode -1, and any other value reads the entry for the item's
                        ' parentgrp in master1.
                        If ReportFilters.Item(7) = "Y" Then
                            Dim parRST As Recordset
                            Dim itemgrp As String
                            Dim ic As MasterConfig.udtMasterItemGrp
                            ' MasterCode2ParGrpCode supplies the group code for the item, and that
                            ' group's settings are loaded to read ParameterConfigType.
                            ic = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(gen.Fields("mastercode1").Value))
                            If ic.ParameterConfigType = 0 Then
                                itemgrp = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                            Else
                                itemgrp = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & gen.Fields("mastercode1").Value & ")"
                            End If
                            parRST = New Recordset
                            parRST = QueryExecutor.RunSqlQueryReturn(itemgrp, 1)
                            Dim Param As Object
                            Dim paramsql As String
                            Dim paramrst As ADODB.Recordset
                            ' For each parameterconfig row, the item's parameter details for this
                            ' voucher and date range are listed with that row's labels. The
                            ' details query itself does not use the config row, so several config
                            ' rows list the same details, each with its own labels.
                            Do While parRST.EOF = False
                                tempstr(0) = ""
                                tempstr(1) = ""
                                tempstr(2) = ""
                                tempstr(3) = ""
                                tempstr(4) = ""
                                tempstr(5) = ""
                                tempstr(6) = ""
                                tempstr(7) = ""
                                tempstr(8) = ""
                                ' numberofparameter, read as an Object, selects how many labels
                                ' (p1 to p5) and values (para1 to para5) go into the text. Values
                                ' other than 1 to 5 write nothing new into slot 4.
                                Param = parRST.Fields("numberofparameter").Value
                                ' munit is the name of the item's unit, found through the item's
                                ' v1 column in master1. It is shown in brackets after the
                                ' quantity.
                                paramsql = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & gen.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & gen.Fields("mastercode1").Value & ""
                                paramsql = paramsql & " and vchcode=" & gen.Fields("Vchcode").Value & " and vchtype=" & 41 & ""
                                paramsql = paramsql & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
                                paramrst = New ADODB.Recordset
                                paramrst = QueryExecutor.RunSqlQueryReturn(paramsql, 1)
                                ' The green heading and its details are added only when at least
                                ' one parameter detail row exists for this item in this voucher.
                                If paramrst.RecordCount > 0 Then
                                    tempstr(0) = ""
                                    tempstr(1) = ""
                                    tempstr(2) = ""
                                    tempstr(3) = ""
                                    tempstr(4) = "***** Parameters wise details *****"
                                    tempstr(5) = ""
                                    tempstr(6) = ""
                                    tempstr(7) = ""
                                    lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                    lvitem.ForeColor = Color.Green
                                    MastList.Items.Add(lvitem)
                                    Do While paramrst.EOF = False
                                        ' Slots 0 to 3 are emptied, and then slot 4 gets text of
                                        ' the form P1(label) : value , P2(label) : value , Qty :
                                        ' q(unit). For example, with numberofparameter 2, labels
                                        ' Color and Size, parameter codes whose names are Red and
                                        ' L, and a mainqty of -3 in unit Pcs, the text reads
                                        ' P1(Color) : Red , P2(Size) : L , Qty : followed by
                                        ' Mainformat(3, 2) and (Pcs).
                                        gtcnt = 0
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        If paramrst.Fields("mainqty").Value >= 0 Then
                                            If Param = 1 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , Qty : " & Mainformat(paramrst.Fields("mainqty").Value, 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 2 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , Qty : " & Mainformat(paramrst.Fields("mainqty").Value, 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 3 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , Qty : " & Mainformat(paramrst.Fields("mainqty").Value, 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 4 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , P4(" & parRST.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para4").Value) & " , Qty : " & Mainformat(paramrst.Fields("mainqty").Value, 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 5 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , P4(" & parRST.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para4").Value) & " , P5(" & parRST.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para5").Value) & " , Qty : " & Mainformat(paramrst.Fields("mainqty").Value, 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            End If

                                        Else
                                            If Param = 1 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , Qty : " & Mainformat((paramrst.Fields("mainqty").Value * -1), 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 2 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , Qty : " & Mainformat((paramrst.Fields("mainqty").Value * -1), 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 3 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , Qty : " & Mainformat((paramrst.Fields("mainqty").Value * -1), 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 4 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , P4(" & parRST.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para4").Value) & " , Qty : " & Mainformat((paramrst.Fields("mainqty").Value * -1), 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            ElseIf Param = 5 Then
                                                tempstr(gtcnt) = "P1(" & parRST.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para1").Value) & " , P2(" & parRST.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para2").Value) & " , P3(" & parRST.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para3").Value) & " , P4(" & parRST.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para4").Value) & " , P5(" & parRST.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(paramrst.Fields("para5").Value) & " , Qty : " & Mainformat((paramrst.Fields("mainqty").Value * -1), 2) & "(" & paramrst.Fields("munit").Value & ")"
                                                gtcnt = gtcnt + 1
                                            End If
                                        End If
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        tempstr(gtcnt) = ""
                                        gtcnt = gtcnt + 1
                                        ' Each detail row is chocolate and is added directly below
                                        ' the heading for its config row.
                                        lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                        lvitem.ForeColor = Color.Chocolate
                                        MastList.Items.Add(lvitem)
                                        paramrst.MoveNext()
                                    Loop
                                End If
                                parRST.MoveNext()
                            Loop
                        End If
                        ' MRP sub-rows follow the serial pattern over itemmrpwisedetails. The text
                        ' starts with MRP: and the mrp value, followed by the absolute quantity
                        ' and, when amounts are on, the absolute v3 value.
                        If ReportFilters.Item(8) = "Y" Then
                            Dim qrystr As String = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & gen.Fields("mastercode1").Value & " and vchtype=" & 41 & " and vchcode=" & gen.Fields("vchcode").Value & " "
                            qrystr = qrystr & " and dated >= " & FormatDateField(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateField(CDate(ReportFilters.Item(2)), 0, False) & " "
                            Dim mrprst As Recordset
                            mrprst = New Recordset
                            mrprst = QueryExecutor.RunSqlQueryReturn(qrystr, 1)
                            If mrprst.RecordCount > 0 Then
                                tempstr(0) = ""
                                tempstr(1) = ""
                                tempstr(2) = ""
                                tempstr(3) = ""
                                tempstr(4) = "***** MRP wise details *****"
                                tempstr(5) = ""
                                tempstr(6) = ""
                                tempstr(7) = ""
                                lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                lvitem.ForeColor = Color.Green
                                MastList.Items.Add(lvitem)
                            End If
                            Do While mrprst.EOF = False
                                If mrprst.Fields("vchtype").Value <> 0 Then
                                    tempstr(0) = ""
                                    tempstr(1) = ""
                                    tempstr(2) = ""
                                    tempstr(3) = ""
                                    If mrprst.Fields("mainqty").Value >= 0 Then
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = "MRP:" & mrprst.Fields("mrp").Value & " " & Space(5) & " " & Mainformat(mrprst.Fields("mainqty").Value, 2) & " " & Space(5) & " " & Mainformat(mrprst.Fields("v3").Value, 2)
                                        Else
                                            tempstr(4) = "MRP:" & mrprst.Fields("mrp").Value & " " & Space(5) & " " & Mainformat(mrprst.Fields("mainqty").Value, 2)
                                        End If
                                    Else
                                        If ReportFilters.Item(4) = "Y" Then
                                            tempstr(4) = "MRP:" & mrprst.Fields("mrp").Value & " " & Space(5) & " " & Mainformat((mrprst.Fields("mainqty").Value * -1), 2) & " " & Space(5) & " " & Mainformat((mrprst.Fields("v3").Value * -1), 2)
                                        Else
                                            tempstr(4) = "MRP:" & mrprst.Fields("mrp").Value & " " & Space(5) & " " & Mainformat((mrprst.Fields("mainqty").Value * -1), 2)
                                        End If
                                    End If
                                    tempstr(5) = ""
                                    tempstr(6) = ""
                                    tempstr(7) = ""
                                    lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                                    lvitem.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvitem)
                                End If
                                mrprst.MoveNext()
                            Loop
                        End If
                        ' Moves to the next item of this voucher. When gen is exhausted, the outer
                        ' loop moves on to the next voucher.
                        gen.MoveNext()
                    Loop
                Else
                    ' Cancelled vouchers appear only when position 9 is "Y". They get one row with
                    ' the date, the number and the word Cancelled in the Type column, with no Tag
                    ' and the default colour, and they do not change cntr or the totals.
                    If ReportFilters.Item(9) = "Y" Then
                        ' Only slots 0 to 7 are written here, so slots 8 and above keep whatever
                        ' the previous row left in tempstr.
                        gtcnt = 0
                        If AppGlobals.Comp_CompanyDateType = FinancialDateType Then

                            tempstr(gtcnt) = FormatTallyDateFinancial(CDate(itmtrans.Fields("dated").Value))
                        Else

                            tempstr(gtcnt) = Format(itmtrans.Fields("dated").Value, "dd-MM-yyyy")
                        End If
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = Trim(itmtrans.Fields("vchno").Value)
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = "Cancelled"
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = ""
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = ""
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = ""
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = ""
                        gtcnt = gtcnt + 1
                        tempstr(gtcnt) = ""
                        gtcnt = gtcnt + 1
                        lvitem = New System.Windows.Forms.ListViewItem(tempstr)
                        MastList.Items.Add(lvitem)
                    End If

                End If
                ' Advances to the next voucher in the union, whether or not the current one
                ' produced any rows.
                itmtrans.MoveNext()
            Loop
            ' Completion sets the same flags as the stop path and hides the progress bar, and
            ' DoEvents lets the finished list paint.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub
End Class
