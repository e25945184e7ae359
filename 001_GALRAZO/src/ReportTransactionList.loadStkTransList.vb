' Fills a ListView with a report of voucher type 5 (stock transfer) for a date range and series,
' with optional serial, batch, parameter and MRP detail lines under each item line.
' loadStkTransList first sets the header labels and builds the column set from the ReportFilters
' flags. It then runs one query that lists the vouchers in date order and, for each live voucher,
' a second query that lists its item lines. Every row is assembled in the shared Vchdata buffer
' and added as a ListViewItem, and quantity and amount totals build up in Throw_Total_Footer by
' column position. The shared AppGlobals flags reportAbort and tmpentercnt link the loop to its
' caller, and QuoteColumnName brackets the chosen item name column before it goes into SQL.
Imports ADODB
Imports System.Windows.Forms
Imports System.Data.SQLite
Partial Public Class ReportTransactionList
    ' Sub to load reporting data
    Sub loadStkTransList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ReportFilters is read by position, and each flag is compared with "Y" or "N". Slot 0 is
        ' the series name or "--All Series--", 1 and 2 are the from and to dates, and 3 is the
        ' master1 column used for the item name. The flags switch on: 4 the amount column, 5
        ' serial lines, 6 batch lines, 7 parameter lines, 8 MRP lines, 9 cancelled vouchers, 10
        ' W.O. number and process group, 11 optional fields, 12 job card number, and 13 unapproved
        ' vouchers, which are then included and marked.
        Dim objCompany As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' QtyDecimal from these inventory settings sets the decimal places of every quantity shown
        ' on an item line.
        Dim objInventorySettings As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' When the company date type equals this value, dates are passed through FromSysDate;
        ' otherwise they are formatted as dd-MM-yyyy.
        Const vbBSInEn As String = CompanyDateTypeAD
        ' Holds the optional field setup of the chosen series; it is filled only when a specific
        ' series is picked, and is read only on that path.
        Dim tmpvchseriesoptionalfld As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Counts voucher rows for the progress bar; it is set to 1 just before the loop starts.
        Dim tmpcounter As Long
        ' This Case means for refreshing Master data
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        Dim ComGstNo As String
        ' ComGstNo is a String, so -1 becomes the text "-1". It is used only in the item query's
        ' seriescode IN list, when all series are shown and tag series grouping is on; if the
        ' grouping master has no row, that list stays (-1).
        ComGstNo = -1
        If objCompany.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim oRs As New ADODB.Recordset
            oRs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Reads p1 of the mastertype 51 master whose code is the configured tag series group,
            ' and keeps the first row's value as the series list for the item query.
            oRs = QueryExecutor.RunSqlQueryReturn("select top 1 p1 from master1  where mastertype=51 and code =" & objCompany.GeneralDetails.TagSeriesGroup & " ", 1)
            If oRs.RecordCount > 0 Then
                ComGstNo = oRs.Fields("p1").Value
            End If
        End If

        ' opfld1 to opfld20 record how many optional fields the chosen series defines: OptFld = N
        ' sets the first N flags, so OptFld 3 sets opfld1 to opfld3. A value outside 1 to 20, or
        ' the all-series choice, leaves every flag False.
        Dim opfld1 As Boolean = False
        Dim opfld2 As Boolean = False
        Dim opfld3 As Boolean = False
        Dim opfld4 As Boolean = False
        Dim opfld5 As Boolean = False
        Dim opfld6 As Boolean = False
        Dim opfld7 As Boolean = False
        Dim opfld8 As Boolean = False
        Dim opfld9 As Boolean = False
        Dim opfld10 As Boolean = False
        Dim opfld11 As Boolean = False
        Dim opfld12 As Boolean = False
        Dim opfld13 As Boolean = False
        Dim opfld14 As Boolean = False
        Dim opfld15 As Boolean = False
        Dim opfld16 As Boolean = False
        Dim opfld17 As Boolean = False
        Dim opfld18 As Boolean = False
        Dim opfld19 As Boolean = False
        Dim opfld20 As Boolean = False

        If ReportFilters(0) <> "--All Series--" Then
            ' The series name is turned into its code for voucher type 5 before its optional
            ' window setup is loaded.
            tmpvchseriesoptionalfld = Configuration.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), 5), "OptionalWindow", 0)
            If tmpvchseriesoptionalfld.OptFld = 1 Then
                opfld1 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 2 Then
                opfld1 = True
                opfld2 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 3 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 4 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 5 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 6 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 7 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 8 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 9 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 10 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 11 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 12 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 13 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 14 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 15 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 16 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
                opfld16 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 17 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
                opfld16 = True
                opfld17 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 18 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
                opfld16 = True
                opfld17 = True
                opfld18 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 19 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
                opfld16 = True
                opfld17 = True
                opfld18 = True
                opfld19 = True
            ElseIf tmpvchseriesoptionalfld.OptFld = 20 Then
                opfld1 = True
                opfld2 = True
                opfld3 = True
                opfld4 = True
                opfld5 = True
                opfld6 = True
                opfld7 = True
                opfld8 = True
                opfld9 = True
                opfld10 = True
                opfld11 = True
                opfld12 = True
                opfld13 = True
                opfld14 = True
                opfld15 = True
                opfld16 = True
                opfld17 = True
                opfld18 = True
                opfld19 = True
                opfld20 = True
            End If
        End If

        ' Setting this here is what makes a later call with refresh ticked take the early exit at
        ' the top.
        ReportReload = True
        LableHading.Text = "List of Stock Transfer Vouchers"
        ' Columns are cleared along with items because the column set depends on the current
        ' filters and is rebuilt below.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Intializing all header and footer text
        LoadSubHeadingFooters(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' These run after LoadSubHeadingFooters, so the series name and date range written here
        ' are what Header4 and Header5 end up showing.
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        If AppGlobals.Comp_CompanyDateType = vbBSInEn Then
            ' Both dates go through CDate, so filter slots 1 and 2 must hold text that converts to
            ' a date, or the call fails before any row is loaded.
            Lbl_Header5.Text = "From : " & FromSysDate(CDate(ReportFilters(1))) & " To : " & FromSysDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        ' The footer note is added only when unapproved vouchers are included, matching the marker
        ' column and maroon rows added for them below.
        If ReportFilters(13) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        Dim tmpcnt As Integer = 0
        Dim tmpdc As Integer = 0


        ' The order of Columns.Add calls must match the order in which each row writes Vchdata
        ' slots, because slot i lands in column i. With every flag on there are 12 fixed columns
        ' (marker, date, number, job card, W.O., process group, From, To, item, quantity, amount,
        ' narration) plus 20 optional ones, 32 in all; with every flag off there are 7.
        If ReportFilters(13) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        ' The job card column sits between Vch No and From, and each row writer adds or skips its
        ' slot under the same filter 12 test.
        If ReportFilters(12) = "Y" Then MastList.Columns.Add(" Open JobCard No", 100, HorizontalAlignment.Center)

        If ReportFilters(10) = "Y" Then
            ' Two columns are added together, so every row writer also writes two slots whenever
            ' filter 10 is Y.
            MastList.Columns.Add("W.O. No", 80, HorizontalAlignment.Center)
            MastList.Columns.Add("Process Group", 80, HorizontalAlignment.Center)
        End If
        ' From shows the name of the voucher's gmc master (tran2 lines with srno 1001 or more),
        ' and To shows the cmc master (lines below 1001).
        MastList.Columns.Add("From", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("To", 150, HorizontalAlignment.Left)
        If ReportFilters(5) = "N" And ReportFilters(6) = "N" And ReportFilters(7) = "N" And ReportFilters(8) = "N" Then
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        ' The Quantity and, when shown, Amount columns are the positions whose totals accumulate
        ' in Throw_Total_Footer at the same index.
        MastList.Columns.Add("Quantity", 100, HorizontalAlignment.Right)
        If ReportFilters(4) = "Y" Then MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)

        ' For a specific series, captions come from that series' optional field setup, and only
        ' the first N columns are created. For all series, twenty generic columns Op1 to Op20 are
        ' added. Rows write twenty optional values whenever the voucher has a vchotherinfo row, so
        ' with fewer columns the extra values fall past the last column.
        If ReportFilters(11) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If opfld1 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If opfld2 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If opfld3 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If opfld4 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If opfld5 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If opfld6 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If opfld7 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If opfld8 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If opfld9 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If opfld10 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If opfld11 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If opfld12 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If opfld13 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If opfld14 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If opfld15 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If opfld16 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If opfld17 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If opfld18 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If opfld19 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If opfld20 = True Then MastList.Columns.Add(tmpvchseriesoptionalfld.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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


        SetColumnsInListView(MastList)


        ' One buffer serves every row. It has 201 slots, and the widest layout uses 32. Item
        ' lines and cancelled rows clear every slot first; a detail row overwrites only the slots
        ' it reaches, so a slot it skips keeps its item line's text. ListViewItem(Vchdata) turns
        ' all 201 entries into item text and subitems, and only those with a column are shown.
        Dim Vchdata(0 To 200) As String

        UpdateColPositions("StkTransList", MastList)

        ' Columns and subitems are only displayed in Details view, so the report depends on this
        ' setting.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True


        Dim repcounter As Long
        ' tmpid holds the vchcode of the last item row added; it starts at 0, so the first item
        ' line of each voucher, whose vchcode differs, gets the full voucher heading while later
        ' lines of the same voucher do not.
        Dim tmpid As Double

        ' tmpentryno is the voucher count from the query below, and tmpvchno is the running number
        ' of each voucher as it is listed; both go into every item row's Tag.
        Dim tmpentryno As Long = 0
        Dim tmpvchno As Long = 0
        ' Counts the rows of a union built much like the main query's: one row per distinct date,
        ' voucher, number and series among tran2 lines of trantype 1, plus one per cancelled
        ' voucher in tran1, both within the date range. The cmc and gmc sub-selects do not change
        ' the count.
        Dim tmpsql As String = "select count(vchcode) as entryno from(select dated,vchcode,vchno,seriescode,(select Cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno<1001) as cmc,(select top 1 mastercode2 from tran2 as v where v.vchcode=tran2.vchcode and v.srno>=1001) as gmc from tran2 where vchtype=" & 5 & " and trantype=1 "
        ' With unapproved vouchers excluded, only vouchers whose tran1 row has v40 non-zero or
        ' approvalstatus 0 are counted; the same condition is applied to each part of both
        ' queries.
        If ReportFilters(13) = "N" Then
            tmpsql = tmpsql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 5 & " )  "
        End If
        ' Both date bounds are inclusive, and the dates are spliced in as text returned by
        ' GetSysFormatDate.
        tmpsql = tmpsql & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " group by dated,vchcode,vchno,seriescode"
        tmpsql = tmpsql & " union all "
        tmpsql = tmpsql & " select dated,vchcode,vchno,seriescode,cancelled as cancel,0 as cmc,0 as gmc from tran1 where vchtype=" & 5 & " and cancelled<>0 "
        If ReportFilters(13) = "N" Then
            tmpsql = tmpsql & " and (v40 <> 0 or approvalstatus=0) "
        End If
        tmpsql = tmpsql & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " "
        tmpsql = tmpsql & " group by dated,vchcode,vchno,seriescode,cancelled) as v"
        Dim rptRs As New Recordset
        rptRs = QueryExecutor.RunSqlQueryReturn(tmpsql, 1)
        ' When the query returns no row, tmpentryno stays 0 and that value goes into the Tags.
        If rptRs.RecordCount > 0 Then tmpentryno = rptRs.Fields("entryno").Value

        ' Lists one row per voucher. The first part groups the voucher's tran2 lines of trantype
        ' 1, joined to tran1. It takes cmc as the largest mastercode2 on lines with srno below
        ' 1001 and gmc as the largest on lines with srno 1001 or more, and turns a null T25 into
        ' an empty Holdvch. The second part adds each cancelled voucher from tran1, with cmc and
        ' gmc set to 0.
        Dim sqlstringnew As String = " SELECT * FROM ( SELECT  t2.dated, t2.vchcode, t2.vchno, t2.seriescode, t1.v40 AS approvalstatus, IIF(t1.T25 IS NOT NULL, t1.T25, '') AS Holdvch, t1.Cancelled AS cancel,"
        sqlstringnew = sqlstringnew & " MAX(IIF(t2.trantype = 1 AND t2.srno < 1001,   t2.mastercode2,    NULL)) AS cmc,"
        sqlstringnew = sqlstringnew & " MAX(IIF(t2.trantype = 1 AND t2.srno >= 1001,   t2.mastercode2,   NULL)) AS gmc  FROM tran2 AS t2"
        sqlstringnew = sqlstringnew & "   INNER JOIN tran1 AS t1 ON t1.vchcode = t2.vchcode "
        ' No series condition appears in this query; the series is applied in the per-voucher item
        ' query, so a voucher of another series yields no item rows there.
        sqlstringnew = sqlstringnew & "  WHERE    t2.vchtype = " & 5 & " AND t2.trantype = 1 AND t2.dated >=" & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  AND t2.dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & "  "
        If ReportFilters(13) = "N" Then
            sqlstringnew = sqlstringnew & "AND (t1.v40 <> 0 OR t1.approvalstatus = 0)"
        End If

        sqlstringnew = sqlstringnew & " GROUP BY   t2.dated, t2.vchcode, t2.vchno, t2.seriescode, t1.v40, t1.T25, t1.Cancelled"

        sqlstringnew = sqlstringnew & "     UNION ALL"
        sqlstringnew = sqlstringnew & " SELECT  t1.dated, t1.vchcode, t1.vchno, t1.seriescode, t1.v40 AS approvalstatus,"
        sqlstringnew = sqlstringnew & "  IIF(t1.T25 IS NOT NULL, t1.T25, '') AS Holdvch,t1.cancelled AS cancel,  0 AS cmc,  0 AS gmc  FROM tran1 AS t1"
        sqlstringnew = sqlstringnew & " WHERE     t1.vchtype =  " & 5
        If ReportFilters(13) = "N" Then
            sqlstringnew = sqlstringnew & " AND (t1.v40 <> 0 OR t1.approvalstatus = 0)  "
        End If
        sqlstringnew = sqlstringnew & " AND t1.cancelled <> 0    AND t1.dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "     AND t1.dated <=" & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & "  ) AS v"
        ' Rows come back by date, then voucher number, then vchcode, which sets both the display
        ' order and the order in which tmpvchno numbers the vouchers.
        sqlstringnew = sqlstringnew & " ORDER BY dated, vchno, vchcode;"


        Dim Sql As String = ""


        Dim rsEntry As New ADODB.Recordset
        Dim rsentry1 As New ADODB.Recordset
        rsEntry = QueryExecutor.RunSqlQueryReturn(sqlstringnew, 1)
        tmpcounter = 1
        ' BeginUpdate suspends redrawing while rows are added, and only the EndUpdate after the
        ' loop resumes it, so an exception in between leaves the list without redrawing.
        MastList.BeginUpdate()

        While rsEntry.EOF = False
            ' reportAbort is checked before each voucher, and this method sets it True when it
            ' finishes, so the caller must set it False before calling, or the loop stops before
            ' the first row.
            If AppGlobals.reportAbort = True Then Exit While
            ' tmpcounter is still 1 on the first pass, so with 4 vouchers the bar reads 25, 50, 75
            ' and 100; with 3, the first value 33.33 becomes 33 when assigned to the Integer
            ' property. Inside the loop RecordCount is at least 1, since EOF is False.
            PrgressBar.Value = (tmpcounter / rsEntry.RecordCount) * 100
            tmpcounter = tmpcounter + 1
            ' A cancel value of 0 marks a live voucher, whose item lines are listed; any other
            ' value goes to the cancelled branch, which adds one row only when filter 9 is Y.
            If rsEntry.Fields("cancel").Value = 0 Then
                Dim sqlString As String

                ' Lists the voucher's item lines, one row per srno and item. gqty and gamt sum
                ' v145 and v151 over lines with the same voucher, item and srno whose mastercode2
                ' equals the voucher's cmc, so any other line gives null. GMC and CMC turn the
                ' voucher's gmc and cmc codes into names, and itemName reads the master1 column
                ' named in filter 3, bracketed by QuoteColumnName.
                sqlString = " select SeriesCode ,dated ,vchcode , vchno , mastercode1,srno,(select iif(T25 is not null,T25,'')  from tran1 where vchcode=tran2.vchcode) as Holdvch," _
                  & "(select top 1 JCrdNo from tran1 as v where v.vchcode = tran2.vchcode ) as JobNo," _
                    & " (select " & QuoteColumnName(ReportFilters(3)) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit," _
                    & " (select name from master1 where code in (" & rsEntry.Fields("gmc").Value & ")) as GMC,(select name from master1 where code in (" & rsEntry.Fields("cmc").Value & ")) as CMC," _
                    & " (select sum(v145) from tran2 as t  where t.mastercode2=" & rsEntry.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode " _
                    & " and t.srno=tran2.srno " _
                    & " and t.trantype=1 and srno<1001 and t.vchtype=" & 5 & "  and t.dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " ) as gqty, " _
                    & " (select sum(v151) from tran2 as t  where t.mastercode2=" & rsEntry.Fields("cmc").Value & " and t.mastercode1=tran2.mastercode1 and t.vchcode=tran2.vchcode " _
                    & " and t.srno=tran2.srno " _
                    & " and t.trantype=1 and srno<1001 and t.vchtype=" & 5 & "  and t.dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "   and t.dated <=  " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " ) as gamt "

                sqlString = sqlString & " from tran2 "
                sqlString = sqlString & " where trantype=1  and vchcode = " & rsEntry.Fields("vchcode").Value & " and vchtype=" & 5 & ""
                ' With all series shown, the series list from ComGstNo is applied only when tag
                ' series grouping is on, and no series condition is added when it is off; a single
                ' chosen series limits the lines to that series' code.
                If ReportFilters(0) = "--All Series--" Then
                    If objCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                        sqlString = sqlString & " and seriescode in (" & ComGstNo & ") "
                    End If
                Else
                    sqlString = sqlString & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), 5) & "  "
                End If
                ' srno up to 1000 keeps only the lines whose mastercode2 feeds cmc; lines with
                ' srno 1001 or more supply gmc and are not listed as items.
                sqlString = sqlString & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " and srno<=1000 "
                ' Sorting by srno within the voucher decides which item line comes first and so
                ' carries the voucher heading.
                sqlString = sqlString & "  group by vchcode ,SeriesCode ,dated ,vchcode,srno , vchno,mastercode1 order by dated,vchno,vchcode,srno "

                Dim rsItem As New Recordset
                rsItem = QueryExecutor.RunSqlQueryReturn(sqlString, 1)
                Dim number As String = ""

                ' Invnumber is reset for each item line, but procgr only once per voucher, so a
                ' null process group on a later line keeps the name found on an earlier line of
                ' the same voucher.
                Dim Invnumber As String = ""
                Dim procgr As String = ""
                While rsItem.EOF = False
                    Invnumber = ""
                    Dim rsConsPurc As ADODB.Recordset
                    ' Finds vchitemref rows with method 1 that share a refcode with this voucher's
                    ' method 2 rows. The first row gives the W.O. number (its vchno), and the
                    ' process group is the parent group of the mastertype 206 master coded in v4.
                    ' The query depends only on the voucher, so every item line of a voucher gets
                    ' the same result.
                    rsConsPurc = QueryExecutor.RunSqlQueryReturn("select vchno,(select parentgrp from master1 as m where m.mastertype=206 and m.code= v.v4) as processgrp from vchitemref as v where v.method=1 and v.refcode in(Select refcode from vchitemref where method=2 and vchtype=" & 5 & " and vchcode=" & rsItem.Fields("vchcode").Value & ")", 1)
                    If rsConsPurc.RecordCount > 0 Then
                        Invnumber = Trim(rsConsPurc.Fields("vchno").Value)
                        If IsDBNull(rsConsPurc.Fields("processgrp").Value) = False Then
                            procgr = MasterData.MasterCode2Name(rsConsPurc.Fields("processgrp").Value)
                        End If
                    End If


                    Vchdata(0) = ""
                    Vchdata(1) = ""
                    Vchdata(2) = ""
                    Vchdata(3) = ""
                    Vchdata(4) = ""
                    Vchdata(5) = ""
                    Vchdata(6) = ""
                    Vchdata(7) = ""
                    Vchdata(8) = ""
                    Vchdata(9) = ""
                    Vchdata(10) = ""
                    Vchdata(11) = ""
                    Vchdata(12) = ""
                    Vchdata(13) = ""
                    Vchdata(14) = ""
                    Vchdata(15) = ""
                    Vchdata(16) = ""
                    For clearIdx As Integer = 17 To UBound(Vchdata)
                        Vchdata(clearIdx) = ""
                    Next


                    Dim tmpHold As String = ""
                    ' Only a T25 of exactly "HoldVch" adds " (Hold) " after the voucher number;
                    ' Holdvch is never null here, because the query turns null into an empty
                    ' string.
                    If rsItem.Fields("Holdvch").Value = "HoldVch" Then tmpHold = " (Hold) "


                    ' tmpinc is the next slot to write: it starts at 0 and moves forward one slot
                    ' per field, so slot numbers follow the column order built above. VB converts
                    ' this Double to an integer index.
                    Dim tmpinc As Double = 0
                    If tmpid <> rsItem.Fields("vchcode").Value Then
                        ' tmpvchno counts only vouchers that reach an item line; cancelled rows
                        ' and vouchers with no matching item lines do not advance it.
                        tmpvchno = tmpvchno + 1


                        If (ReportFilters(13) = "Y") Then


                            ' approvalstatus here is tran1's v40 as renamed by the main query; a
                            ' value of 0 puts * in the marker slot, and the slot is left blank
                            ' otherwise.
                            If rsEntry.Fields("approvalstatus").Value = 0 Then
                                Vchdata(tmpinc) = "*"
                            End If
                            tmpinc = tmpinc + 1

                        End If


                        If AppGlobals.Comp_CompanyDateType = vbBSInEn Then
                            Vchdata(tmpinc) = FromSysDate(rsItem.Fields("dated").Value)
                        Else
                            Vchdata(tmpinc) = Format(rsItem.Fields("dated").Value, "dd-MM-yyyy")
                        End If

                        tmpinc = tmpinc + 1
                        ' The number is trimmed before the hold suffix is added, so a stored " 12
                        ' " on a held voucher shows as "12 (Hold) ".
                        Vchdata(tmpinc) = Trim(rsItem.Fields("vchno").Value) & tmpHold
                        tmpinc = tmpinc + 1


                        ' Job card number comes from JCrdNo of the voucher's tran1 row and is
                        ' shown only on the voucher's first item line.
                        If ReportFilters(12) = "Y" Then
                            Vchdata(tmpinc) = Trim(rsItem.Fields("JobNo").Value)
                            tmpinc = tmpinc + 1
                        End If


                        If ReportFilters(10) = "Y" Then
                            ' An empty W.O. number writes two blanks; otherwise the W.O. number
                            ' and the process group name are written. Both paths leave tmpinc two
                            ' slots further on, in step with the two columns added for filter 10.
                            If IsDBNull(Trim(Invnumber)) = False Then
                                If Len(Trim(Invnumber)) = 0 Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                Else
                                    Vchdata(tmpinc) = Trim(Invnumber)
                                    tmpinc += 1
                                    Vchdata(tmpinc) = Trim(procgr)
                                End If
                                tmpinc += 1
                            Else
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If
                        End If

                        ' The From slot gets the gmc master's name, and the To slot below gets the
                        ' cmc name, or a blank when it is null.
                        Vchdata(tmpinc) = rsItem.Fields("gmc").Value
                        tmpinc += 1

                        If IsDBNull(rsItem.Fields("cmc").Value) = False Then Vchdata(tmpinc) = rsItem.Fields("cmc").Value
                        If IsDBNull(rsItem.Fields("cmc").Value) = True Then Vchdata(tmpinc) = ""
                        tmpinc = tmpinc + 1


                        ' The item name text comes from whichever master1 column filter 3
                        ' selected.
                        Vchdata(tmpinc) = rsItem.Fields("itemName").Value
                        tmpinc = tmpinc + 1


                        ' Quantities are shown as positive numbers: a gqty of -12.5 with
                        ' QtyDecimal 2 shows "12.50", and 12.5 is added to Throw_Total_Footer at
                        ' the Quantity slot index. An empty footer slot is set to 0 first so that
                        ' CDbl can read it, and each running total goes through RoundAmount with
                        ' 2. A null gqty shows RoundAmount(0, 2) and leaves the total unchanged.
                        If IsDBNull(rsItem.Fields("gqty").Value) = False Then
                            If rsItem.Fields("gqty").Value >= 0 Then
                                Vchdata(tmpinc) = FormatNumber(CStr(rsItem.Fields("gqty").Value), objInventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gqty").Value), 2)
                                tmpinc += 1
                            Else
                                Vchdata(tmpinc) = FormatNumber(CStr(rsItem.Fields("gqty").Value * -1), objInventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gqty").Value * -1), 2)
                                tmpinc += 1
                            End If
                        Else
                            Vchdata(tmpinc) = RoundAmount(0, 2)
                            tmpinc = tmpinc + 1
                        End If

                        ' Amounts are shown as positive values, passed through RoundAmount with
                        ' the currency's decimal places, while the running total at the Amount
                        ' slot index is passed through RoundAmount with 2. A null gamt shows
                        ' RoundAmount(0, 2) and adds nothing.
                        If ReportFilters(4) = "Y" Then
                            If IsDBNull(rsItem.Fields("gamt").Value) = False Then
                                If rsItem.Fields("gamt").Value >= 0 Then
                                    Vchdata(tmpinc) = RoundAmount(rsItem.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                    Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gamt").Value), 2)
                                    tmpinc += 1
                                Else
                                    Vchdata(tmpinc) = RoundAmount(rsItem.Fields("gamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                    Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gamt").Value * -1), 2)
                                    tmpinc += 1
                                End If
                            Else
                                Vchdata(tmpinc) = RoundAmount(0, 2)
                                tmpinc = tmpinc + 1
                            End If
                        End If

                        ' The Short Narration slot is always written blank.
                        Vchdata(tmpinc) = ""
                        tmpinc = tmpinc + 1


                        ' When optional fields are on and the voucher has a vchotherinfo row, op1
                        ' to op20 are each turned into a name by MasterOptFldCode2Name and written
                        ' to twenty consecutive slots, whatever the series defines. With no such
                        ' row, those slots keep the blanks written at the start of this item line.
                        If ReportFilters(11) = "Y" Then
                            Sql = "select * from vchotherinfo where vchcode=" & rsItem.Fields("vchcode").Value & ""
                            Dim rsOpFld As New ADODB.Recordset
                            rsOpFld = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                            If rsOpFld.RecordCount > 0 Then
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op1").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op2").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op3").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op4").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op5").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op6").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op7").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op8").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op9").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op10").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op11").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op12").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op13").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op14").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op15").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op16").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op17").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op18").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op19").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op20").Value)
                                tmpinc = tmpinc + 1
                            End If
                        End If

                    Else
                        ' Later item lines of the same voucher leave the marker, date, number, job
                        ' card and W.O. slots blank so the heading appears once per voucher. They
                        ' still fill From, To, item, quantity, amount, narration and optional
                        ' slots exactly as the first line does, and add to the same footer totals.
                        tmpinc = 0
                        If ReportFilters(13) = "Y" Then
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                        End If
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                        If ReportFilters(12) = "Y" Then
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                        End If

                        If ReportFilters(10) = "Y" Then
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                        End If
                        ' From and To are repeated on every item line, since they describe the
                        ' voucher and not the item.
                        Vchdata(tmpinc) = rsItem.Fields("gmc").Value
                        tmpinc += 1

                        If IsDBNull(rsItem.Fields("cmc").Value) = False Then Vchdata(tmpinc) = rsItem.Fields("cmc").Value
                        If IsDBNull(rsItem.Fields("cmc").Value) = True Then Vchdata(tmpinc) = ""
                        tmpinc = tmpinc + 1


                        Vchdata(tmpinc) = rsItem.Fields("itemName").Value
                        tmpinc = tmpinc + 1


                        If IsDBNull(rsItem.Fields("gqty").Value) = False Then
                            If rsItem.Fields("gqty").Value >= 0 Then
                                Vchdata(tmpinc) = FormatNumber(CStr(rsItem.Fields("gqty").Value), objInventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gqty").Value), 2)
                                tmpinc += 1
                            Else
                                Vchdata(tmpinc) = FormatNumber(CStr(rsItem.Fields("gqty").Value * -1), objInventorySettings.QtyDecimal)
                                If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gqty").Value * -1), 2)
                                tmpinc += 1
                            End If
                        Else
                            Vchdata(tmpinc) = RoundAmount(0, 2)
                            tmpinc = tmpinc + 1
                        End If

                        If ReportFilters(4) = "Y" Then
                            If IsDBNull(rsItem.Fields("gamt").Value) = False Then
                                If rsItem.Fields("gamt").Value >= 0 Then
                                    Vchdata(tmpinc) = RoundAmount(rsItem.Fields("gamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                    Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gamt").Value), 2)
                                    tmpinc += 1
                                Else
                                    Vchdata(tmpinc) = RoundAmount(rsItem.Fields("gamt").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(tmpinc))) = 0 Then Throw_Total_Footer(tmpinc) = 0
                                    Throw_Total_Footer(tmpinc) = RoundAmount(CDbl(Throw_Total_Footer(tmpinc)) + CDbl(rsItem.Fields("gamt").Value * -1), 2)
                                    tmpinc += 1
                                End If
                            Else
                                Vchdata(tmpinc) = RoundAmount(0, 2)
                                tmpinc = tmpinc + 1
                            End If
                        End If

                        Vchdata(tmpinc) = ""
                        tmpinc = tmpinc + 1


                        ' The optional field lookup uses only vchcode, so each item line of a
                        ' voucher repeats the same twenty values.
                        If ReportFilters(11) = "Y" Then
                            Sql = "select * from vchotherinfo where vchcode=" & rsItem.Fields("vchcode").Value & ""
                            Dim rsOpFld As New ADODB.Recordset
                            rsOpFld = QueryExecutor.RunSqlQueryReturn(Sql, 1)
                            If rsOpFld.RecordCount > 0 Then
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op1").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op2").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op3").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op4").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op5").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op6").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op7").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op8").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op9").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op10").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op11").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op12").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op13").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op14").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op15").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op16").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op17").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op18").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op19").Value)
                                tmpinc = tmpinc + 1
                                Vchdata(tmpinc) = MasterData.MasterOptFldCode2Name(rsOpFld.Fields("op20").Value)
                                tmpinc = tmpinc + 1
                            End If
                        End If
                    End If

                    ' Updated before the detail rows are added, so the next item line compares
                    ' against this voucher.
                    tmpid = rsItem.Fields("vchcode").Value
                    ' InsertDataInListNew gets the buffer as it stands for this row, just before
                    ' it is copied into a ListViewItem; the same call comes before every detail
                    ' row but not before the cancelled row.
                    InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)

                    Dim lvitm As New ListViewItem(Vchdata)


                    ' The Tag holds vchcode, series code, the voucher type 5, the running voucher
                    ' number and the total count, each followed by a semicolon: vchcode 1042 in
                    ' series 7, listed third of 18, gives "1042;7;5;3;18;". Detail and cancelled
                    ' rows get no Tag.
                    lvitm.Tag = rsItem.Fields("vchcode").Value & ";" & rsItem.Fields("seriescode").Value & ";" & 5 & ";" & tmpvchno & ";" & tmpentryno & ";"


                    ' The test reads approvalstatus from the voucher row and not the item row, so
                    ' every item line of an unapproved voucher is shown in maroon.
                    If ReportFilters(13) = "Y" And rsEntry.Fields("approvalstatus").Value = 0 Then
                        lvitm.ForeColor = Color.Maroon
                    End If


                    MastList.Items.Add(lvitm)


                    ' Serial lines come from itemserialnumer for this item, voucher and date
                    ' range. A green heading row is added once when any row exists, then each row
                    ' with non-zero vchtype adds a chocolate-coloured line.
                    If ReportFilters(5) = "Y" Then
                        Dim Sql1 As String
                        Sql1 = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsItem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & rsItem.Fields("vchcode").Value & " "
                        Sql1 = Sql1 & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Dim rsSrialNumber As New ADODB.Recordset
                        rsSrialNumber = QueryExecutor.RunSqlQueryReturn(Sql1, 1)

                        If rsSrialNumber.RecordCount > 0 Then
                            ' Detail rows count their slots from 0 with two blanks, then the job
                            ' card and W.O. blanks when shown, and no marker slot, so the text
                            ' goes to slot 2 plus those optional slots. With no marker, job card
                            ' or W.O. columns and the amount shown, slots 0 to 5 are written, and
                            ' slot 6 still holds the item line's amount, so it repeats on every
                            ' detail row.
                            tmpinc = 0
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            If ReportFilters(12) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If

                            If ReportFilters(10) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If

                            Vchdata(tmpinc) = "***** serial no. wise details *****"
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            ' Each detail row is a new ListViewItem built from the buffer, so
                            ' later changes to Vchdata do not alter rows already added.
                            InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                            lvitm = New ListViewItem(Vchdata)
                            lvitm.ForeColor = Color.Green
                            MastList.Items.Add(lvitm)
                        End If

                        While rsSrialNumber.EOF = False
                            If rsSrialNumber.Fields("vchtype").Value <> 0 Then
                                tmpinc = 0
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                If ReportFilters(12) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If ReportFilters(10) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If rsSrialNumber.Fields("mainqty").Value >= 0 Then
                                    If ReportFilters(4) = "Y" Then
                                        ' The line joins serial number, quantity and, with amounts
                                        ' shown, value, using a space, five spaces and a space
                                        ' between parts (seven spaces in all): serial "A1" with
                                        ' quantity 2 gives "A1" followed by seven spaces and the
                                        ' rounded 2. A negative quantity makes both the quantity
                                        ' and the value shown positive.
                                        Vchdata(tmpinc) = rsSrialNumber.Fields("serialno").Value & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("v3").Value, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = rsSrialNumber.Fields("serialno").Value & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("mainqty").Value, 2)
                                        tmpinc += 1
                                    End If
                                Else
                                    If ReportFilters(4) = "Y" Then
                                        Vchdata(tmpinc) = rsSrialNumber.Fields("serialno").Value & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("v3").Value * -1, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = rsSrialNumber.Fields("serialno").Value & " " & Space(5) & " " & RoundAmount(rsSrialNumber.Fields("mainqty").Value * -1, 2)
                                        tmpinc += 1
                                    End If
                                End If

                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                                lvitm = New ListViewItem(Vchdata)
                                lvitm.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm)
                            End If
                            ' The cursor advances even for rows skipped by the vchtype test, which
                            ' keeps the loop from stalling.
                            rsSrialNumber.MoveNext()
                        End While
                    End If
                    If ReportFilters(6) = "Y" Then
                        Dim Sql1 As String
                        ' Batch rows are matched on mastercode2 holding the item code; the
                        ' heading, line layout, signs and colours follow the serial lines above.
                        Sql1 = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsItem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & rsItem.Fields("vchcode").Value & " "
                        Sql1 = Sql1 & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Dim rsBatchNumber As New ADODB.Recordset
                        rsBatchNumber = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
                        If rsBatchNumber.RecordCount > 0 Then
                            tmpinc = 0
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            If ReportFilters(12) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If

                            If ReportFilters(10) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If

                            Vchdata(tmpinc) = "***** Batch no. wise details *****"
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                            lvitm = New ListViewItem(Vchdata)
                            lvitm.ForeColor = Color.Green
                            MastList.Items.Add(lvitm)
                        End If

                        While rsBatchNumber.EOF = False
                            If rsBatchNumber.Fields("vchtype").Value <> 0 Then
                                tmpinc = 0
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                If ReportFilters(12) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If ReportFilters(10) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If rsBatchNumber.Fields("mainqty").Value >= 0 Then

                                    If ReportFilters(4) = "Y" Then
                                        Vchdata(tmpinc) = rsBatchNumber.Fields("batchno").Value & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("v3").Value, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = rsBatchNumber.Fields("batchno").Value & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("mainqty").Value, 2)
                                        tmpinc += 1
                                    End If
                                Else

                                    If ReportFilters(4) = "Y" Then
                                        Vchdata(tmpinc) = rsBatchNumber.Fields("batchno").Value & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("v3").Value * -1, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = rsBatchNumber.Fields("batchno").Value & " " & Space(5) & " " & RoundAmount(rsBatchNumber.Fields("mainqty").Value * -1, 2)
                                        tmpinc += 1
                                    End If
                                End If

                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                                lvitm = New ListViewItem(Vchdata)
                                lvitm.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm)
                            End If
                            rsBatchNumber.MoveNext()
                        End While
                    End If


                    If ReportFilters(7) = "Y" Then
                        Dim sqlstring2 As String

                        ' The item's group setting decides which parameterconfig rows apply:
                        ' ParameterConfigType 0 uses rows with itemgrpcode -1, and any other value
                        ' uses the rows for the item's parent group. Each matching config row
                        ' repeats the detail lookup below.
                        Dim vchgr As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(rsItem.Fields("mastercode1").Value))

                        If vchgr.ParameterConfigType = 0 Then
                            sqlstring2 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                        Else
                            sqlstring2 = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & rsItem.Fields("mastercode1").Value & ")"
                        End If
                        Dim rsParaItem As New Recordset
                        rsParaItem = QueryExecutor.RunSqlQueryReturn(sqlstring2, 1)
                        Do While rsParaItem.EOF = False

                            Dim tmpinc1 As Object
                            ' Only slots 0 to 8 are cleared for each config row; higher slots keep
                            ' whatever the item line or earlier detail rows left there.
                            Vchdata(0) = ""
                            Vchdata(1) = ""
                            Vchdata(2) = ""
                            Vchdata(3) = ""
                            Vchdata(4) = ""
                            Vchdata(5) = ""
                            Vchdata(6) = ""
                            Vchdata(7) = ""
                            Vchdata(8) = ""

                            ' numberofparameter decides how many parameter labels the line shows;
                            ' only values 1 to 5 build a line. tmpinc1 is an Object, so the
                            ' comparisons below are resolved at run time.
                            tmpinc1 = rsParaItem.Fields("numberofparameter").Value
                            Dim Sql3 As String
                            ' Parameter details are matched on item, voucher and the item line's
                            ' srno, so two lines of the same item in one voucher keep separate
                            ' details. munit is the name of the master whose code is the item's
                            ' v1.
                            Sql3 = "Select para1,para2,para3,para4,para5, mainqty,(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsItem.Fields("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsItem.Fields("mastercode1").Value & ""
                            Sql3 = Sql3 & " and vchcode=" & rsItem.Fields("Vchcode").Value & " and itemsrno=" & rsItem.Fields("srno").Value & " and vchtype=" & 5 & " "
                            Sql3 = Sql3 & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Dim rsParaDet As New Recordset
                            rsParaDet = QueryExecutor.RunSqlQueryReturn(Sql3, 1)
                            If rsParaDet.RecordCount > 0 Then
                                tmpinc = 0
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                If ReportFilters(12) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If ReportFilters(10) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                Vchdata(tmpinc) = "***** Parameter wise details *****"
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                                lvitm = New ListViewItem(Vchdata)
                                lvitm.ForeColor = Color.Green
                                MastList.Items.Add(lvitm)
                                Do While rsParaDet.EOF = False
                                    tmpinc = 0
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    If ReportFilters(12) = "Y" Then
                                        Vchdata(tmpinc) = ""
                                        tmpinc += 1
                                    End If

                                    If ReportFilters(10) = "Y" Then
                                        Vchdata(tmpinc) = ""
                                        tmpinc += 1
                                        Vchdata(tmpinc) = ""
                                        tmpinc += 1
                                    End If


                                    If rsParaDet.Fields("mainqty").Value >= 0 Then
                                        ' With numberofparameter 2, the line reads "P1(" + config
                                        ' p1 + ") : " + name of para1 + " , P2(" + config p2 + ")
                                        ' : " + name of para2 + " , Qty : " + quantity + "(" +
                                        ' unit + ")". A negative mainqty is shown positive in the
                                        ' branch below.
                                        If tmpinc1 = 1 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 2 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 3 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 4 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , " & "P4(" & rsParaItem.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para4").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 5 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , " & "P4(" & rsParaItem.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para4").Value) & " , " & "P5(" & rsParaItem.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para5").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        End If
                                    Else
                                        If tmpinc1 = 1 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value * -1, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 2 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value * -1, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 3 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value * -1, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 4 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , " & "P4(" & rsParaItem.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para4").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value * -1, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        ElseIf tmpinc1 = 5 Then
                                            Vchdata(tmpinc) = "P1(" & rsParaItem.Fields("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para1").Value) & " , " & "P2(" & rsParaItem.Fields("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para2").Value) & " , " & "P3(" & rsParaItem.Fields("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para3").Value) & " , " & "P4(" & rsParaItem.Fields("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para4").Value) & " , " & "P5(" & rsParaItem.Fields("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsParaDet.Fields("para5").Value) & " , Qty : " & RoundAmount(rsParaDet.Fields("mainqty").Value * -1, 2) & "(" & rsParaDet.Fields("munit").Value & ")"
                                            tmpinc += 1
                                        End If
                                    End If

                                    ' Each branch above has already advanced tmpinc, so this extra
                                    ' step skips one slot. The three blanks then cover two to four
                                    ' slots past the text, and the slot just after the text keeps
                                    ' the blank the heading row wrote there.
                                    tmpinc = tmpinc + 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                                    lvitm = New ListViewItem(Vchdata)
                                    lvitm.ForeColor = Color.Chocolate
                                    MastList.Items.Add(lvitm)
                                    rsParaDet.MoveNext()
                                Loop

                            End If
                            rsParaItem.MoveNext()
                        Loop
                    End If
                    If ReportFilters(8) = "Y" Then
                        Dim Sql1 As String
                        ' MRP rows prefix the rate with "MRP:"; the heading, layout, signs and
                        ' colours follow the serial lines above.
                        Sql1 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsItem.Fields("mastercode1").Value & " and vchtype=" & 5 & " and vchcode=" & rsItem.Fields("vchcode").Value & " "
                        Sql1 = Sql1 & " and dated >= " & GetSysFormatDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSysFormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Dim rsmrp As New ADODB.Recordset
                        rsmrp = QueryExecutor.RunSqlQueryReturn(Sql1, 1)
                        If rsmrp.RecordCount > 0 Then
                            tmpinc = 0
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            If ReportFilters(12) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If

                            If ReportFilters(10) = "Y" Then
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                            End If
                            Vchdata(tmpinc) = "***** MRP wise details *****"
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            Vchdata(tmpinc) = ""
                            tmpinc += 1
                            InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                            lvitm = New ListViewItem(Vchdata)
                            lvitm.ForeColor = Color.Green
                            MastList.Items.Add(lvitm)
                        End If

                        While rsmrp.EOF = False
                            If rsmrp.Fields("vchtype").Value <> 0 Then
                                tmpinc = 0
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                If ReportFilters(12) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If

                                If ReportFilters(10) = "Y" Then
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                    Vchdata(tmpinc) = ""
                                    tmpinc += 1
                                End If
                                If rsmrp.Fields("mainqty").Value >= 0 Then

                                    If ReportFilters(4) = "Y" Then
                                        Vchdata(tmpinc) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("mainqty").Value, 2) & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("v3").Value, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("mainqty").Value, 2)
                                        tmpinc += 1
                                    End If
                                Else
                                    If ReportFilters(4) = "Y" Then
                                        Vchdata(tmpinc) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("mainqty").Value * -1, 2) & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("v3").Value * -1, 2)
                                        tmpinc += 1
                                    Else
                                        Vchdata(tmpinc) = "MRP:" & rsmrp.Fields("mrp").Value & " " & Space(5) & " " & RoundAmount(rsmrp.Fields("mainqty").Value * -1, 2)
                                        tmpinc += 1
                                    End If
                                End If

                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                Vchdata(tmpinc) = ""
                                tmpinc += 1
                                InsertDataInListNew(MastList, Vchdata, rsItem.Fields("Vchcode").Value, 1, 1, 1, 0)
                                lvitm = New ListViewItem(Vchdata)
                                lvitm.ForeColor = Color.Chocolate
                                MastList.Items.Add(lvitm)
                            End If
                            rsmrp.MoveNext()
                        End While
                    End If
                    ' Moving to the next item line happens only after all of this line's detail
                    ' sections, so detail rows always follow their own item line.
                    rsItem.MoveNext()
                End While
            Else
                ' Cancelled vouchers show only when filter 9 is Y, as one row with the date and
                ' number from the voucher row (no hold suffix) and "Cancelled" in the From slot.
                ' The row gets no Tag, no running number and no colour, adds nothing to the totals
                ' and is not passed to InsertDataInListNew. The main query has no series
                ' condition, so cancelled vouchers of every series are listed.
                If ReportFilters(9) = "Y" Then
                    Dim tmpinc As Double = 0
                    For clearIdx As Integer = 0 To UBound(Vchdata)
                        Vchdata(clearIdx) = ""
                    Next
                    ' Unlike the detail rows, this row writes the marker slot when it exists, so
                    ' its date and number line up with the Date and Vch No columns.
                    If ReportFilters(13) = "Y" Then
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                    End If
                    If AppGlobals.Comp_CompanyDateType = vbBSInEn Then
                        Vchdata(tmpinc) = FromSysDate(rsEntry.Fields("dated").Value)
                    Else
                        Vchdata(tmpinc) = Format(rsEntry.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    tmpinc += 1
                    Vchdata(tmpinc) = Trim(rsEntry.Fields("vchno").Value)
                    tmpinc += 1
                    If ReportFilters(12) = "Y" Then
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                    End If

                    If ReportFilters(10) = "Y" Then
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                        Vchdata(tmpinc) = ""
                        tmpinc += 1
                    End If
                    ' With no marker, job card or W.O. columns this is slot 2, the From column;
                    ' each optional column shown before it moves it one slot right.
                    Vchdata(tmpinc) = "Cancelled"
                    tmpinc += 1
                    Vchdata(tmpinc) = ""
                    tmpinc += 1

                    Vchdata(tmpinc) = ""
                    tmpinc = tmpinc + 1
                    Vchdata(tmpinc) = ""
                    tmpinc = tmpinc + 1
                    Vchdata(tmpinc) = ""
                    tmpinc = tmpinc + 1
                    Vchdata(tmpinc) = ""
                    tmpinc = tmpinc + 1

                    Dim lvitm As New ListViewItem(Vchdata)
                    MastList.Items.Add(lvitm)
                End If
            End If
            ' The cursor advances for every voucher row, whether listed, cancelled or skipped by
            ' filter 9.
            rsEntry.MoveNext()
        End While

        ' EndUpdate also runs after an abort, because the abort only leaves the loop; the flags
        ' set next match the state left by the early exit at the top.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Processes pending window messages so the hidden progress bar and the finished list
        ' repaint before control returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Builds a bracket-quoted column name from the filter value: trims it, removes one outer pair
    ''' of brackets if present, doubles every remaining closing bracket and wraps the result in
    ''' brackets. "Name" and "[Name]" both give "[Name]", and "a]b" gives "[a]]b]".
    ''' </summary>
    Private Shared Function QuoteColumnName(ByVal columnName As Object) As String
        Dim name As String = Trim(CStr(columnName))
        ' Only one outer pair is removed: "[[x]]" becomes "[x]", whose closing bracket is then
        ' doubled, so the result is "[[x]]]".
        If name.StartsWith("[") AndAlso name.EndsWith("]") AndAlso name.Length >= 2 Then
            name = name.Substring(1, name.Length - 2)
        End If
        ' Doubling ] is how a bracket-delimited identifier holds a literal closing bracket, so the
        ' value cannot end the identifier early inside the item query.
        Return "[" & name.Replace("]", "]]") & "]"
    End Function
End Class
