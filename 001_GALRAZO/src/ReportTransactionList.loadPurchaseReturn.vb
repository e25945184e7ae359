' Builds a purchase return listing in a details-view ListView. Each live line of voucher type 10
' in the chosen series and date range becomes one row, which can be followed by serial, batch,
' parameter and MRP detail rows and by rows for cancelled vouchers. The method checks a reload
' guard, builds the columns from the ReportFilters switches, runs a count query and a main query
' through QueryExecutor, then walks the ordered line recordset once and fills one shared string
' array for each row it adds. Column positions are not fixed: a running index moves forward as
' each optional cell is written. That same index adds quantity and amount into the caller's
' Throw_Total_Footer array, so each total sits under its own column. The AppGlobals reportAbort
' and tmpentercnt flags and the caller's ReportReload flag link this method to its caller, and the
' method sets them on its early exit and on a normal finish.
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by position. Entry 0 is a series name or "--All Series--", and entries
    ''' 1 and 2 are the from and to dates. Entries 3 and 4 are master1 column names pasted into the
    ''' party and item subqueries. Entries 5 to 13 are "Y"/"N" switches: material centre, price and
    ''' amount, tax number, serial, batch, parameter and MRP details, cancelled vouchers, and
    ''' optional fields. ReportReload and the elements of Throw_Total_Footer are written back to the
    ''' caller. The controls passed in are modified in place and none of the ByRef arguments is
    ''' reassigned.
    ''' </summary>
    Public Sub loadPurchaseReturn(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Both settings objects are read once here. The voucher series configuration is loaded
        ' from the first one only when a single series is chosen, and the second one supplies the
        ' tag series group switch and code.
        Dim objVoucherSeriesConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim objGeneralSetting As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Const strADDateType As String = CompanyDateTypeAD
        Dim udtVchSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim pbrCnt As Long
        ' When the refresh box is ticked and a previous call has already set ReportReload, no
        ' rebuild is done. Only the same closing steps as a normal finish run, so the rows already
        ' in MastList stay as they are. A first call, with ReportReload False, passes this guard
        ' and sets the flag further down.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' Pending window messages are processed so the hidden progress bar is repainted before
            ' control goes back to the caller.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' The default is "-1", so the seriescode IN lists built below are still valid SQL when tag
        ' groups are off or the lookup finds nothing. In that case they match only a series code
        ' of -1.
        Dim strTagSeriesGrpCode As String = CStr(-1)

        ' bln1 to bln20 decide which of the twenty optional caption columns are added when one
        ' series is chosen. They all start False.
        Dim bln1 As Boolean
        Dim bln2 As Boolean
        Dim bln3 As Boolean
        Dim bln4 As Boolean
        Dim bln5 As Boolean
        Dim bln6 As Boolean
        Dim bln7 As Boolean
        Dim bln8 As Boolean
        Dim bln9 As Boolean
        Dim bln10 As Boolean
        Dim bln11 As Boolean
        Dim bln12 As Boolean
        Dim bln13 As Boolean
        Dim bln14 As Boolean
        Dim bln15 As Boolean
        Dim bln16 As Boolean
        Dim bln17 As Boolean
        Dim bln18 As Boolean
        Dim bln19 As Boolean
        Dim bln20 As Boolean
        ' dblTmpVchcode keeps the voucher code of the previous line row so that voucher headings
        ' are printed once per voucher. dblVch is the running slot and column index used for every
        ' row built below.
        Dim dblTmpVchcode As Double
        Dim dblVch As Double
        Dim strArrInf() As String
        Dim tmpitem As ListViewItem
        Dim TmpString As String
        Dim tmpCnt As Long
        Dim tmpentrycnt As Long
        Dim tmpsql1 As String
        Dim rsEntry As ADODB.Recordset
        Dim tmpsql2 As String
        Dim rsPRList As ADODB.Recordset
        Dim tmpCrAcc As String
        Dim rsg As ADODB.Recordset
        Dim strSql As String

        ' With tag series groups on, the p1 value of the group's master1 record (mastertype 51)
        ' becomes the body of the IN list used when all series are requested. It is pasted in
        ' unchanged, so it has to read as one code or a comma-separated list of codes for the
        ' queries to run.
        If objGeneralSetting.GeneralDetails.EnableTagSeriesGroup Then
            rsg = New ADODB.Recordset
            rsg.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            strSql = "select top 1 p1 from master1  where mastertype=51 and code =" & objGeneralSetting.GeneralDetails.TagSeriesGroup & " "
            rsg = QueryExecutor.RunSqlQueryReturn(strSql, 1)
            ' Only one row can come back because of top 1. With no row, the "-1" default stays.
            If rsg.RecordCount > 0 Then
                strTagSeriesGrpCode = CStr(rsg("p1").Value)
            End If
        End If

        ' The flags are set only for a single series. OptFld n switches on bln1 through bln n. For
        ' example, OptFld 3 sets bln1, bln2 and bln3 and leaves bln4 to bln20 False. An OptFld of
        ' 0, or any value above 20, leaves all twenty False, and no caption columns are added even
        ' when filter 13 is "Y".
        If ReportFilters(0) <> "--All Series--" Then
            ' The series name is turned into its code for voucher type 10 before its configuration
            ' is loaded. udtVchSeriesConfig is assigned only on this path, and its captions are
            ' read later only under the same single-series condition.
            udtVchSeriesConfig = objVoucherSeriesConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 10), "OptionalWindow", 0)
            If udtVchSeriesConfig.OptFld = 1 Then
                bln1 = True
            ElseIf udtVchSeriesConfig.OptFld = 2 Then
                bln1 = True
                bln2 = True
            ElseIf udtVchSeriesConfig.OptFld = 3 Then
                bln1 = True
                bln2 = True
                bln3 = True
            ElseIf udtVchSeriesConfig.OptFld = 4 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
            ElseIf udtVchSeriesConfig.OptFld = 5 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
            ElseIf udtVchSeriesConfig.OptFld = 6 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
            ElseIf udtVchSeriesConfig.OptFld = 7 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
            ElseIf udtVchSeriesConfig.OptFld = 8 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
            ElseIf udtVchSeriesConfig.OptFld = 9 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
            ElseIf udtVchSeriesConfig.OptFld = 10 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
            ElseIf udtVchSeriesConfig.OptFld = 11 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
            ElseIf udtVchSeriesConfig.OptFld = 12 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
            ElseIf udtVchSeriesConfig.OptFld = 13 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
            ElseIf udtVchSeriesConfig.OptFld = 14 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
            ElseIf udtVchSeriesConfig.OptFld = 15 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
            ElseIf udtVchSeriesConfig.OptFld = 16 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
                bln16 = True
            ElseIf udtVchSeriesConfig.OptFld = 17 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
                bln16 = True
                bln17 = True
            ElseIf udtVchSeriesConfig.OptFld = 18 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
                bln16 = True
                bln17 = True
                bln18 = True
            ElseIf udtVchSeriesConfig.OptFld = 19 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
                bln16 = True
                bln17 = True
                bln18 = True
                bln19 = True
            ElseIf udtVchSeriesConfig.OptFld = 20 Then
                bln1 = True
                bln2 = True
                bln3 = True
                bln4 = True
                bln5 = True
                bln6 = True
                bln7 = True
                bln8 = True
                bln9 = True
                bln10 = True
                bln11 = True
                bln12 = True
                bln13 = True
                bln14 = True
                bln15 = True
                bln16 = True
                bln17 = True
                bln18 = True
                bln19 = True
                bln20 = True
            End If
        End If

        ' Setting the caller's flag here is what makes the guard at the top skip the next call
        ' while the refresh box stays ticked.
        ReportReload = True

        LableHading.Text = "List of Purchase Return Vouchers"
        ' Columns are cleared as well as items because the column set depends on the filters and
        ' can differ from the last report shown in this ListView.
        MastList.Columns.Clear()
        MastList.Items.Clear()
        MastList.Refresh()
        ' This starting value is compared with the first line's vchcode. Any vchcode that differs
        ' from the stored value marks the start of a new voucher and gets the heading cells.
        dblTmpVchcode = CDbl("99999999999.99")

        ' Columns are added in the order the row loop fills strArrInf: date, voucher number,
        ' party, tax number, material centre, item, quantity, unit, price, amount, then the
        ' optional fields. Keeping the two in step is what keeps cells under the right headings.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 80, HorizontalAlignment.Center)
        MastList.Columns.Add("Party Name", 330, HorizontalAlignment.Left)

        ' The heading of the tax number column depends on the company country. Under either
        ' heading, the row loop fills it from the same gstno field.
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

        ''Item Name
        If ReportFilters(8) = "N" And ReportFilters(9) = "N" And ReportFilters(10) = "N" And ReportFilters(11) = "N" Then
            ' Both branches add the same column, so filters 8 to 11 do not change the layout. The
            ' serial, batch, parameter and MRP detail text is later written into this column.
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        Else
            MastList.Columns.Add("Item Name", 330, HorizontalAlignment.Left)
        End If
        ' Qty and Unit are always present, right after the item column, so their slots are always
        ' the item slot plus one and plus two.
        MastList.Columns.Add("Qty", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Unit", 70, HorizontalAlignment.Left)

        ' Price and Amount are added as a pair. Every row builder below also writes two extra
        ' cells when filter 6 is "Y", so the later cells stay aligned with these headings.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Price", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        End If

        ' With one series chosen, one column is added for each set bln flag, titled with the
        ' configured caption. With all series there is no single configuration, so twenty generic
        ' Op1 to Op20 headings are added instead.
        If ReportFilters(13) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If bln1 = True Then
                    ' udtMasterOptionalFld is indexed from 0, so bln1 maps to element 0 and bln20
                    ' to element 19.
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln2 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln3 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln4 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln5 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln6 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln7 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln8 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln9 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln10 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln11 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln12 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln13 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln14 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln15 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln16 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln17 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln18 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln19 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If

                If bln20 = True Then
                    MastList.Columns.Add(udtVchSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else
                ' These twenty headings match the twenty op values that the row loop writes when a
                ' vchotherinfo row exists.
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

        ' The added columns only show in Details view. Rows can be selected whole and several at a
        ' time, and each voucher line row carries its keys in Tag.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        'Get Listview Settings
        Call ListViewSetting("PurchReturnList", MastList)

        ' The row buffer has slots 0 to 90. The widest layout needs 30: 3 fixed cells, 2 optional
        ' heading cells, item, quantity, unit, 2 price cells and 20 optional fields. The same
        ' array is reused for every row, so it is blanked between uses.
        ReDim strArrInf(90)
        ' tmpCnt counts vouchers as their first line is met, and tmpentrycnt gets the total from
        ' the count query. Both end up in each voucher line row's Tag.
        tmpCnt = 0
        tmpentrycnt = 0
        ' The count query collects the distinct voucher codes of trantype 1 lines of type 10, adds
        ' the codes of cancelled type 10 vouchers under the same series and date filter, and
        ' counts the combined rows. Because of UNION ALL, a code found in both halves is counted
        ' once per half. Cancelled vouchers are counted whether or not filter 12 lists them.
        tmpsql1 = " select count(vchcode) as entryno from(" & _
                    "select vchcode from tran2 where trantype=1 " & _
                    " and vchtype=" & 10 & " "
        ' With all series, only the tag group IN list narrows the result, and only when tag groups
        ' are on. Otherwise every series passes. With one series, its code is matched exactly.
        ' This block is repeated for each SELECT below so that every half sees the same series
        ' set.
        If ReportFilters(0) = "--All Series--" Then
            If objGeneralSetting.GeneralDetails.EnableTagSeriesGroup Then
                tmpsql1 = tmpsql1 & " and seriescode in (" & strTagSeriesGrpCode & ") "
            End If
        Else
            tmpsql1 = tmpsql1 & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 10) & "  "
        End If
        ' Both date bounds are inclusive. They are built by FormatDate from the filter strings
        ' after CDate, so ReportFilters(1) and (2) must convert to dates or CDate throws before
        ' any query runs.
        tmpsql1 = tmpsql1 & _
                    " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                    "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
        tmpsql1 = tmpsql1 & "  group by vchcode "

        tmpsql1 = tmpsql1 & " union all "
        ' Cancelled vouchers come from the header table, where cancelled is non-zero, not from the
        ' line table.
        tmpsql1 = tmpsql1 & " select vchcode from tran1 where vchtype=" & 10 & " and cancelled<>0"
        If ReportFilters(0) = "--All Series--" Then
            If objGeneralSetting.GeneralDetails.EnableTagSeriesGroup Then
                tmpsql1 = tmpsql1 & " and seriescode in (" & strTagSeriesGrpCode & ") "
            End If
        Else
            tmpsql1 = tmpsql1 & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 10) & "  "
        End If
        tmpsql1 = tmpsql1 & _
                    " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                    "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
        tmpsql1 = tmpsql1 & "  group by vchcode ) as v  "
        rsEntry = New ADODB.Recordset
        ' The query text is run through the shared executor, and the count comes back as the
        ' single entryno column.
        rsEntry = QueryExecutor.RunSqlQueryReturn(tmpsql1, 1)
        ' With no row, tmpentrycnt stays 0.
        If rsEntry.RecordCount > 0 Then
            tmpentrycnt = CLng(rsEntry("entryno").Value)
        End If

        ' The main query returns one row per transaction line, with names looked up by correlated
        ' subqueries. cancel comes from the voucher header in tran1, party from v80, item and unit
        ' from mastercode1, material centre from mastercode2, and the tax number from the party's
        ' t10. ReportFilters(3) and (4) are placed in the SQL as column names, so they choose
        ' which master1 column is shown as the party and item name.
        tmpsql2 = " select * from(select SeriesCode ,dated ,vchcode ,srno, vchno ,mastercode1,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        tmpsql2 = tmpsql2 & " (select " & ReportFilters(3) & " from master1 where code in (tran2.v80)) as partyName,"
        tmpsql2 = tmpsql2 & " (select " & ReportFilters(4) & " from master1 where code in (tran2.mastercode1)) as itemName ,(Select v1 from master1 as m  where m.code=tran2.mastercode1) as unit,"

        tmpsql2 = tmpsql2 & " (select name from master1 where code in (tran2.mastercode2)) as MC,"
        tmpsql2 = tmpsql2 & "    (select t10 from master1 where code = tran2.v80) as gstno,"
        tmpsql2 = tmpsql2 & " v1  as qty , v43 as price,v151  as amount"
        tmpsql2 = tmpsql2 & " from tran2 "
        ' Only trantype 1 lines of voucher type 10 are listed, the same lines the count query
        ' counts.
        tmpsql2 = tmpsql2 & " where trantype=1  and vchtype=10"
        If ReportFilters(0) = "--All Series--" Then
            If objGeneralSetting.GeneralDetails.EnableTagSeriesGroup Then
                tmpsql2 = tmpsql2 & " and seriescode in (" & strTagSeriesGrpCode & ") "
            End If
        Else
            tmpsql2 = tmpsql2 & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 10) & "  "
        End If
        tmpsql2 = tmpsql2 & _
                " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "

        ' With filter 12, cancelled voucher headers from tran1 are appended in the shape of line
        ' rows: srno 0, item name '0', unit and quantities zero, and cancel non-zero so that the
        ' loop sends them to the Cancelled branch. Both halves must keep the same column order for
        ' UNION ALL to line up.
        If ReportFilters(12) = "Y" Then
            tmpsql2 = tmpsql2 & " union all "
            tmpsql2 = tmpsql2 & " select SeriesCode ,dated ,vchcode ,0 as srno, vchno ,0 as mastercode1,cancelled as cancel,   "
            ' Party and material centre for a cancelled header come from tran1's v1 and v2, not
            ' from the line fields used in the first half.
            tmpsql2 = tmpsql2 & " (select " & ReportFilters(3) & " from master1 where code=tran1.v1) as partyName,"
            tmpsql2 = tmpsql2 & " '0' as itemName ,0 as unit,"
            tmpsql2 = tmpsql2 & " (select name from master1 where code=tran1.v2) as MC,"
            tmpsql2 = tmpsql2 & "   (select t10 from master1 where code = tran1.v1) as gstno,"
            tmpsql2 = tmpsql2 & " 0 as qty , 0 as price,0  as amount"
            tmpsql2 = tmpsql2 & " from tran1 "
            tmpsql2 = tmpsql2 & " where vchtype=" & 10 & " and cancelled<>0 "
            If ReportFilters(0) = "--All Series--" Then
                If objGeneralSetting.GeneralDetails.EnableTagSeriesGroup Then
                    tmpsql2 = tmpsql2 & " and seriescode in (" & strTagSeriesGrpCode & ") "
                End If
            Else
                tmpsql2 = tmpsql2 & " and seriescode = " & MasterData.MasterSeriesName2Code(CStr(ReportFilters(0)), 10) & "  "
            End If
            tmpsql2 = tmpsql2 & _
                " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
        End If
        ' Ordering by date, voucher number, voucher code and line number keeps every voucher's
        ' lines together. The vchcode comparison in the loop relies on this to print each voucher
        ' heading only once.
        tmpsql2 = tmpsql2 & " ) as v order by dated,vchno,vchcode,srno "
        rsPRList = New ADODB.Recordset
        rsPRList = QueryExecutor.RunSqlQueryReturn(tmpsql2, 1)
        tmpCrAcc = ""

        Call CommonReportHeadertrn(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' When the company date type equals the constant, dates go through ConvertDate. Otherwise
        ' they are formatted as dd-MM-yyyy. The row loop uses the same rule for each voucher date.
        If AppGlobals.Comp_CompanyDateType = strADDateType Then
            Lbl_Header5.Text = "From : " & ConvertDate(CDate(ReportFilters(1))) & " To : " & ConvertDate(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        'progress bar fill
        pbrCnt = 1
        Do While rsPRList.EOF = False
            ' reportAbort must be False when the loop starts, because nothing in this method
            ' clears it and both exits set it True. When it is True, the loop stops at the next
            ' row, keeps the rows added so far, and skips the closing steps below.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' Progress is pbrCnt over all fetched rows; for example, the 3rd of 12 rows gives 25.
            PrgressBar.Value = CInt((pbrCnt / rsPRList.RecordCount) * 100)
            pbrCnt = pbrCnt + 1
            'end progress bar
            strArrInf(0) = ""
            strArrInf(1) = ""
            strArrInf(2) = ""
            strArrInf(3) = ""
            strArrInf(4) = ""
            strArrInf(5) = ""
            strArrInf(6) = ""
            strArrInf(7) = ""
            strArrInf(8) = ""
            strArrInf(9) = ""
            dblVch = 0

            ' A cancel value of 0 marks a live line. Any other value goes to the Cancelled branch
            ' at the bottom of the loop, which adds a row only when filter 12 is "Y".
            If rsPRList("cancel").Value = 0 Then
                ' On the first line of a new voucher, the voucher is counted and the date, voucher
                ' number, party and optional tax number and material centre cells are filled.
                ' Later lines of the same voucher leave these cells blank, so each voucher shows
                ' as one heading followed by its item lines.
                If dblTmpVchcode <> rsPRList("vchcode").Value Then
                    tmpCnt = tmpCnt + 1
                    If AppGlobals.Comp_CompanyDateType = strADDateType Then
                        strArrInf(0) = ConvertDate(CDate(rsPRList("dated").Value))
                    Else
                        strArrInf(0) = Format(rsPRList("dated").Value, "dd-MM-yyyy")
                    End If
                    ' The voucher number is trimmed before display. A null party gives an empty
                    ' cell instead of an error.
                    strArrInf(1) = Trim(rsPRList("vchno").Value)
                    If Not IsDBNull(rsPRList("partyName").Value) Then
                        strArrInf(2) = rsPRList("partyName").Value
                    Else
                        strArrInf(2) = ""
                    End If
                    ' dblVch is the next free slot, and slot n is shown in column n. It is 3 after
                    ' the fixed cells and moves on by one for each optional heading column. With
                    ' filters 7 and 5 both "Y" the item lands in slot 5, and with neither it lands
                    ' in slot 3.
                    dblVch = 3
                    If ReportFilters(7) = "Y" Then
                        If Not IsDBNull(rsPRList("gstno").Value) Then
                            strArrInf(CInt(dblVch)) = rsPRList("gstno").Value
                            dblVch = dblVch + 1
                        Else
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                        End If
                    End If
                    If ReportFilters(5) = "Y" Then
                        strArrInf(CInt(dblVch)) = If(IsDBNull(rsPRList("MC").Value), "", CStr(rsPRList("MC").Value))
                        dblVch = dblVch + 1
                    End If
                Else
                    strArrInf(0) = ""
                    strArrInf(1) = ""
                    strArrInf(2) = ""
                    ' Follow-on lines must move dblVch past the same optional slots as a heading
                    ' line, or the item and quantity would shift left under the wrong headings.
                    dblVch = 3
                    If ReportFilters(7) = "Y" Then
                        strArrInf(CInt(dblVch)) = " "
                        dblVch = dblVch + 1
                    End If
                    If ReportFilters(5) = "Y" Then
                        strArrInf(CInt(dblVch)) = " "
                        dblVch = dblVch + 1
                    End If

                End If
                ' The code is stored after the heading decision so the next row can tell whether
                ' it belongs to the same voucher.
                dblTmpVchcode = rsPRList("vchcode").Value
                'CODE FOR ITEM NAME
                strArrInf(CInt(dblVch)) = If(IsDBNull(rsPRList("itemName").Value), "", CStr(rsPRList("itemName").Value))
                dblVch = dblVch + 1

                'qty
                If rsPRList("qty").Value > 0 Then
                    strArrInf(CInt(dblVch)) = FormatDoubleValue(rsPRList("qty").Value, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(CInt(dblVch)))) = 0 Then
                        Throw_Total_Footer(CInt(dblVch)) = CStr(0)
                    End If
                    Throw_Total_Footer(CInt(dblVch)) = RoundNumber(CDbl(Throw_Total_Footer(CInt(dblVch))) + CDbl(rsPRList("qty").Value), 2)
                    dblVch = dblVch + 1
                Else
                    ' Zero also takes this branch, and multiplying it by -1 still gives 0, so a
                    ' zero quantity shows and totals as 0.
                    strArrInf(CInt(dblVch)) = FormatDoubleValue(rsPRList("qty").Value * -1, InventorySettings.QtyDecimal)
                    If Len(Trim(Throw_Total_Footer(CInt(dblVch)))) = 0 Then
                        Throw_Total_Footer(CInt(dblVch)) = CStr(0)
                    End If
                    Throw_Total_Footer(CInt(dblVch)) = RoundNumber(CDbl(Throw_Total_Footer(CInt(dblVch))) + CDbl(rsPRList("qty").Value * -1), 2)
                    dblVch = dblVch + 1
                End If
                ' The unit field holds a master code, which CLng converts and MasterCode2Name
                ' turns into a name, so the field must not be null here.
                strArrInf(CInt(dblVch)) = MasterData.MasterCode2Name(CLng(rsPRList("unit").Value))
                dblVch = dblVch + 1
                ' Price is rounded to the item price decimals and amount to the currency decimals.
                ' Only the amount is added to the footer, at its own slot and rounded to 2 places.
                ' Unlike quantity, the amount keeps its stored sign.
                If ReportFilters(6) = "Y" Then
                    strArrInf(CInt(dblVch)) = RoundNumber(CDbl(rsPRList("price").Value), InventorySettings.ItemPriceDecimal)
                    dblVch = dblVch + 1
                    strArrInf(CInt(dblVch)) = RoundNumber(CDbl(rsPRList("amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(CInt(dblVch)))) = 0 Then
                        Throw_Total_Footer(CInt(dblVch)) = CStr(0)
                    End If
                    Throw_Total_Footer(CInt(dblVch)) = RoundNumber(CDbl(Throw_Total_Footer(CInt(dblVch))) + CDbl(rsPRList("amount").Value), 2)
                    dblVch = dblVch + 1
                End If
                'optional field
                If ReportFilters(13) = "Y" Then
                    ' vchotherinfo is read again for every item line of the voucher. When a row
                    ' exists, all twenty op fields are written in order, however many optional
                    ' columns were added above. With no row, those slots stay empty.
                    TmpString = "select * from vchotherinfo where vchcode=" & rsPRList("vchcode").Value & ""
                    Dim rsu As New ADODB.Recordset
                    rsu = QueryExecutor.RunSqlQueryReturn(TmpString, 1)
                    If rsu.RecordCount > 0 Then
                        strArrInf(dblVch) = rsu("op1").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op2").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op3").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op4").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op5").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op6").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op7").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op8").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op9").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op10").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op11").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op12").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op13").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op14").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op15").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op16").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op17").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op18").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op19").Value
                        dblVch = dblVch + 1
                        strArrInf(dblVch) = rsu("op20").Value
                        dblVch = dblVch + 1
                    End If
                End If
                ' Only voucher line rows get a Tag, made of voucher code, series code, type 10,
                ' the voucher's ordinal and the total voucher count, each followed by a semicolon.
                ' For the third of 12 vouchers with code 501 in series 7, the Tag is
                ' "501;7;10;3;12;". Detail and cancelled rows have no Tag.
                tmpitem = New ListViewItem(strArrInf)
                tmpitem.Tag = rsPRList("Vchcode").Value & ";" & rsPRList("SeriesCode").Value & ";" & 10 & ";" & tmpCnt & ";" & tmpentrycnt & ";"
                MastList.Items.Add(tmpitem)
                ' The whole buffer is blanked so that the detail rows below, which fill only some
                ' slots, do not repeat the item line's values.
                For intClr As Integer = 0 To UBound(strArrInf)
                    strArrInf(intClr) = ""
                Next

                'serial no. details
                If ReportFilters(8) = "Y" Then
                    tmpsql1 = "select serialno,vchtype,mainqty,v3 from itemserialnumer where itemcode=" & rsPRList("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsPRList("vchcode").Value & " "
                    tmpsql1 = tmpsql1 & _
                        " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                        "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Dim rssr As New ADODB.Recordset
                    rssr = QueryExecutor.RunSqlQueryReturn(tmpsql1, 1)
                    ' The heading row depends only on RecordCount, so it appears even when every
                    ' detail row is later skipped for having vchtype 0.
                    If rssr.RecordCount > 0 Then
                        strArrInf(0) = ""
                        strArrInf(1) = ""
                        strArrInf(2) = ""
                        dblVch = 3
                        If ReportFilters(7) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        ' The label takes the item column's slot. The cells written after it keep
                        ' the row as wide as a line row with the same filters.
                        strArrInf(CInt(dblVch)) = "***** serial no. wise details *****"
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        If ReportFilters(6) = "Y" Then
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                        End If
                        tmpitem = New ListViewItem(strArrInf)
                        tmpitem.ForeColor = Color.Green
                        MastList.Items.Add(tmpitem)
                    End If
                    ' Each detail row starts again from slot 3 and steps past the optional heading
                    ' slots, so its text lands in the same column as the item name above it.
                    Do While rssr.EOF = False
                        If rssr("vchtype").Value <> 0 Then
                            strArrInf(0) = ""
                            strArrInf(1) = ""
                            strArrInf(2) = ""
                            dblVch = 3
                            If ReportFilters(7) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            ' The text joins serial number, quantity and v3 with a space, five
                            ' spaces and another space between them. Both numbers are negated when
                            ' mainqty is negative, so a mainqty of -3 shows as 3. v3 is included
                            ' only when filter 6 is "Y". Numbers are rounded to 2 places.
                            If rssr("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = rssr("serialno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = rssr("serialno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2)
                                    dblVch = dblVch + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = rssr("serialno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value * -1), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = rssr("serialno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2)
                                    dblVch = dblVch + 1
                                End If
                            End If
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            If ReportFilters(6) = "Y" Then
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                            End If
                            tmpitem = New ListViewItem(strArrInf)
                            tmpitem.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpitem)
                        End If
                        rssr.MoveNext()
                    Loop
                End If
                'batch no. details
                If ReportFilters(9) = "Y" Then
                    ' Batch details are matched on mastercode2 in batchdetails, while the serial
                    ' query uses itemcode. The row layout is otherwise the same as the serial
                    ' block.
                    tmpsql1 = "select batchno,vchtype,mainqty,v3 from batchdetails where mastercode2=" & rsPRList("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsPRList("vchcode").Value & ""
                    tmpsql1 = tmpsql1 & _
                        " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                        "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    ' rssr is declared again inside each detail block, so every block works on its
                    ' own recordset.
                    Dim rssr As New ADODB.Recordset
                    rssr = QueryExecutor.RunSqlQueryReturn(tmpsql1, 1)
                    If rssr.RecordCount > 0 Then
                        strArrInf(0) = ""
                        strArrInf(1) = ""
                        strArrInf(2) = ""
                        dblVch = 3
                        If ReportFilters(7) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        strArrInf(CInt(dblVch)) = "***** Batch no. wise details *****"
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        If ReportFilters(6) = "Y" Then
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                        End If
                        tmpitem = New ListViewItem(strArrInf)
                        tmpitem.ForeColor = Color.Green
                        MastList.Items.Add(tmpitem)
                    End If
                    Do While rssr.EOF = False
                        If rssr("vchtype").Value <> 0 Then
                            strArrInf(0) = ""
                            strArrInf(1) = ""
                            strArrInf(2) = ""
                            dblVch = 3
                            If ReportFilters(7) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            ' As with serials, the sign of mainqty decides whether both mainqty
                            ' and v3 are negated before rounding.
                            If rssr("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = rssr("batchno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = rssr("batchno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2)
                                    dblVch = dblVch + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = rssr("batchno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value * -1), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = rssr("batchno").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2)
                                    dblVch = dblVch + 1
                                End If
                            End If
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            If ReportFilters(6) = "Y" Then
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                            End If
                            tmpitem = New ListViewItem(strArrInf)
                            tmpitem.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpitem)
                        End If
                        rssr.MoveNext()
                    Loop
                End If
                'parameter wise details()
                If ReportFilters(10) = "Y" Then
                    ' Parameter labels come from parameterconfig. With ParameterConfigType 0, the
                    ' rows for itemgrpcode -1 are used. Otherwise the rows for the item's
                    ' parentgrp are used. The item's group is found through MasterCode2ParGrpCode
                    ' and loaded with LoadItemGrpMaster only to read this type.
                    Dim tmptblgrp As String
                    Dim tmpparameterstype As Object
                    Dim udtga As MasterConfig.udtMasterItemGrp = MasterSettings.LoadItemGrpMaster(MasterData.MasterCode2ParGrpCode(CLng(rsPRList("mastercode1").Value)))
                    If udtga.ParameterConfigType = 0 Then
                        tmptblgrp = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(-1)"
                    Else
                        tmptblgrp = "select numberofparameter,p1,p2,p3,p4,p5 from parameterconfig where itemgrpcode in(select parentgrp from master1 as m where m.code=" & CLng(rsPRList("mastercode1").Value) & ")"
                    End If
                    Dim prsRS As ADODB.Recordset = New ADODB.Recordset
                    prsRS = QueryExecutor.RunSqlQueryReturn(tmptblgrp, 1)
                    ' The detail query runs once for each configuration row. If several
                    ' configuration rows match, the item's parameter details are listed again
                    ' under each one with that row's labels. numberofparameter in the current row
                    ' decides how many parameter pairs each detail line shows.
                    Do While prsRS.EOF = False
                        ' Slots 0 to 8 are blanked here. The slots above them are still blank from
                        ' the clear after the item line, because the serial and batch rows write
                        ' only empty text past the item column.
                        strArrInf(0) = ""
                        strArrInf(1) = ""
                        strArrInf(2) = ""
                        strArrInf(3) = ""
                        strArrInf(4) = ""
                        strArrInf(5) = ""
                        strArrInf(6) = ""
                        strArrInf(7) = ""
                        strArrInf(8) = ""
                        tmpparameterstype = prsRS("numberofparameter").Value
                        ' munit is the name of the master whose code is the item's v1. It is shown
                        ' in brackets after each quantity.
                        tmpsql1 = "Select para1,para2,para3,para4,para5, mainqty," & _
                        "(select name from master1 as ms where ms.code in(select v1 from master1 as m where m.code=" & rsPRList("mastercode1").Value & ")) as munit from itemparameterdetails where itemcode=" & rsPRList("mastercode1").Value & ""
                        tmpsql1 = tmpsql1 & " and vchcode=" & rsPRList("Vchcode").Value & " and vchtype=" & 10 & " "
                        tmpsql1 = tmpsql1 & _
                            " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                            "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Dim rsst As New ADODB.Recordset
                        rsst = QueryExecutor.RunSqlQueryReturn(tmpsql1, 1)
                        ' The green heading row is added again for each configuration row that has
                        ' details, not once per item.
                        If rsst.RecordCount > 0 Then
                            strArrInf(0) = ""
                            strArrInf(1) = ""
                            strArrInf(2) = ""
                            dblVch = 3
                            If ReportFilters(7) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            strArrInf(CInt(dblVch)) = "***** Parameters wise details *****"
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            If ReportFilters(6) = "Y" Then
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                            End If
                            tmpitem = New ListViewItem(strArrInf)
                            tmpitem.ForeColor = Color.Green
                            MastList.Items.Add(tmpitem)

                            Do While rsst.EOF = False

                                strArrInf(0) = ""
                                strArrInf(1) = ""
                                strArrInf(2) = ""
                                dblVch = 3
                                If ReportFilters(7) = "Y" Then
                                    strArrInf(CInt(dblVch)) = " "
                                    dblVch = dblVch + 1
                                End If
                                If ReportFilters(5) = "Y" Then
                                    strArrInf(CInt(dblVch)) = " "
                                    dblVch = dblVch + 1
                                End If
                                ' Each line holds one "P1(label) : name" pair for each configured
                                ' parameter, joined by " , ". It ends with " , Qty : ", the
                                ' rounded absolute quantity and the unit in brackets. With
                                ' numberofparameter 2 and a mainqty of -5, a line shows the P1 and
                                ' P2 pairs and then Qty : 5(unit). Parameter codes become names
                                ' through MasterParameterCode2Name. A count outside 1 to 5 writes
                                ' no text and leaves dblVch where it is, so the blanks that follow
                                ' start in the item column.
                                If rsst("mainqty").Value >= 0 Then
                                    If tmpparameterstype = 1 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 2 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 3 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 4 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , P4(" & prsRS("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para4").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 5 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , P4(" & prsRS("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para4").Value) & " , P5(" & prsRS("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para5").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    End If
                                Else
                                    If tmpparameterstype = 1 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value * -1), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 2 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value * -1), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 3 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value * -1), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 4 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , P4(" & prsRS("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para4").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value * -1), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    ElseIf tmpparameterstype = 5 Then
                                        strArrInf(CInt(dblVch)) = "P1(" & prsRS("p1").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para1").Value) & " , P2(" & prsRS("p2").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para2").Value) & " , P3(" & prsRS("p3").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para3").Value) & " , P4(" & prsRS("p4").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para4").Value) & " , P5(" & prsRS("p5").Value & ")" & " : " & MasterData.MasterParameterCode2Name(rsst("para5").Value) & " , Qty : " & RoundNumber(CDbl(rsst("mainqty").Value * -1), 2) & "(" & rsst("munit").Value & ")"
                                        dblVch = dblVch + 1
                                    End If
                                End If
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = ""
                                    dblVch = dblVch + 1
                                    strArrInf(CInt(dblVch)) = ""
                                    dblVch = dblVch + 1
                                End If
                                tmpitem = New ListViewItem(strArrInf)
                                tmpitem.ForeColor = Color.Chocolate
                                MastList.Items.Add(tmpitem)
                                ' Moving to the next detail row inside the configuration loop
                                ' makes each configuration row list all of its matching details
                                ' before prsRS moves on.
                                rsst.MoveNext()
                            Loop
                        End If
                        prsRS.MoveNext()
                    Loop
                End If
                'mrp wise details
                If ReportFilters(11) = "Y" Then
                    ' MRP rows use the same layout as serial rows, with the text starting with
                    ' "MRP:" and the mrp value, for example MRP:50, followed by the quantity and,
                    ' with filter 6, v3.
                    tmpsql1 = "select mrp,vchtype,mainqty,v3 from itemmrpwisedetails where itemcode=" & rsPRList("mastercode1").Value & " and vchtype=" & 10 & " and vchcode=" & rsPRList("vchcode").Value & " "
                    tmpsql1 = tmpsql1 & _
                        " and dated >= " & FormatDate(CDate(ReportFilters(1)), 0, False) & _
                        "  and dated <= " & FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Dim rssr As New ADODB.Recordset
                    rssr = QueryExecutor.RunSqlQueryReturn(tmpsql1, 1)
                    If rssr.RecordCount > 0 Then
                        strArrInf(0) = ""
                        strArrInf(1) = ""
                        strArrInf(2) = ""
                        dblVch = 3
                        If ReportFilters(7) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        If ReportFilters(5) = "Y" Then
                            strArrInf(CInt(dblVch)) = " "
                            dblVch = dblVch + 1
                        End If
                        strArrInf(CInt(dblVch)) = "***** MRP wise details *****"
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        If ReportFilters(6) = "Y" Then
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                        End If
                        tmpitem = New ListViewItem(strArrInf)
                        tmpitem.ForeColor = Color.Green
                        MastList.Items.Add(tmpitem)
                    End If
                    ' Detail rows with vchtype 0 are skipped but still consumed, so the loop ends
                    ' at EOF whatever mix of types is returned.
                    Do While rssr.EOF = False
                        If rssr("vchtype").Value <> 0 Then
                            strArrInf(0) = ""
                            strArrInf(1) = ""
                            strArrInf(2) = ""
                            dblVch = 3
                            If ReportFilters(7) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            If ReportFilters(5) = "Y" Then
                                strArrInf(CInt(dblVch)) = " "
                                dblVch = dblVch + 1
                            End If
                            If rssr("mainqty").Value >= 0 Then
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = "MRP:" & rssr("mrp").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = "MRP:" & rssr("mrp").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value), 2)
                                    dblVch = dblVch + 1
                                End If
                            Else
                                If ReportFilters(6) = "Y" Then
                                    strArrInf(CInt(dblVch)) = "MRP:" & rssr("mrp").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2) & " " & Space(5) & " " & RoundNumber(CDbl(rssr("v3").Value * -1), 2)
                                    dblVch = dblVch + 1
                                Else
                                    strArrInf(CInt(dblVch)) = "MRP:" & rssr("mrp").Value & " " & Space(5) & " " & RoundNumber(CDbl(rssr("mainqty").Value * -1), 2)
                                    dblVch = dblVch + 1
                                End If
                            End If
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            strArrInf(CInt(dblVch)) = ""
                            dblVch = dblVch + 1
                            If ReportFilters(6) = "Y" Then
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                                strArrInf(CInt(dblVch)) = ""
                                dblVch = dblVch + 1
                            End If
                            tmpitem = New ListViewItem(strArrInf)
                            tmpitem.ForeColor = Color.Chocolate
                            MastList.Items.Add(tmpitem)
                        End If
                        rssr.MoveNext()
                    Loop
                End If

            Else

                ' A cancelled row shows the date, the voucher number and the word Cancelled. It
                ' then blanks five slots from slot 3, plus price and amount when filter 6 is "Y".
                ' It does not step past the tax number and material centre slots, but every slot
                ' it covers is blank anyway. It does not add to tmpCnt or update dblTmpVchcode.
                If ReportFilters(12) = "Y" Then
                    If AppGlobals.Comp_CompanyDateType = strADDateType Then
                        strArrInf(0) = ConvertDate(CDate(rsPRList("dated").Value))
                    Else
                        strArrInf(0) = Format(rsPRList("dated").Value, "dd-MM-yyyy")
                    End If
                    strArrInf(1) = Trim(rsPRList("vchno").Value)
                    ' The party cell shows the word Cancelled instead of the party name, even
                    ' though the query also returns the party for cancelled headers.
                    strArrInf(2) = "Cancelled"
                    dblVch = 3
                    strArrInf(CInt(dblVch)) = ""
                    dblVch = dblVch + 1
                    strArrInf(CInt(dblVch)) = ""
                    dblVch = dblVch + 1
                    strArrInf(CInt(dblVch)) = ""
                    dblVch = dblVch + 1
                    strArrInf(CInt(dblVch)) = ""
                    dblVch = dblVch + 1
                    strArrInf(CInt(dblVch)) = ""
                    dblVch = dblVch + 1
                    If ReportFilters(6) = "Y" Then
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                        strArrInf(CInt(dblVch)) = ""
                        dblVch = dblVch + 1
                    End If
                    ' Like detail rows, cancelled rows get no Tag and add nothing to the footer
                    ' totals.
                    tmpitem = New ListViewItem(strArrInf)
                    tmpitem.ForeColor = Color.Chocolate
                    MastList.Items.Add(tmpitem)
                End If
            End If

            ' Every path through the loop body that does not leave the method reaches this call,
            ' so live and cancelled rows both move the cursor forward.
            rsPRList.MoveNext()
        Loop

        ' On a normal finish the same flags are set as on the early exit, so the caller sees
        ' reportAbort True after either. The progress bar is hidden, and pending messages are
        ' processed so that it repaints.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
