' Fills a ListView with work-order vouchers. It reads the report options from ReportFilters by
' fixed position: 0 is the series name, 1 and 2 the date range, 3 and 4 master1 column names
' placed into the SQL, 5, 11, 12, 13 and 14 "Y"/"N" switches. It builds the column layout first,
' then runs one grouped query over tran1 joined to ProcessBomMaster. It walks the rows into a
' reused string buffer, adds a ListViewItem per shown row and adds each quantity into
' Throw_Total_Footer. The column layout and the row-filling order must match slot for slot.
' AppGlobals.reportAbort is polled per row, and the ReportReload flag lets a later call with
' RefreshReport checked return without rebuilding.
Option Strict Off
Option Explicit On
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportReload is both read and written: it is set True once the list is built, and a later
    ''' call with RefreshReport checked then returns early. Throw_Total_Footer is indexed by
    ''' ListView column position and keeps running totals across rows, so the caller owns its
    ''' contents between calls.
    ''' </summary>
    Public Sub loadWorkOrderList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim objVSC As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim gCompany As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim gInvParameterSetting As GALRAZO.ConfigurationInfo.udtInventoryConfiguration = AppGlobals.InventorySettings
        ' Comparing AppGlobals.Comp_CompanyDateType to this constant decides every date format in
        ' the report. A match sends dates through FormatDateBS, otherwise they are shown as
        ' dd-MM-yyyy.
        Const BSDATEBSMONTH As String = CompanyDateTypeAD
        Dim rsVSC As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Counts rows read from the main recordset, including cancelled rows that are not shown,
        ' so the progress bar advances on every row.
        Dim ReportRowNo As Long

        ' Early exit when the user asked not to refresh and a previous run already built the list.
        ' The flags are reset and the progress bar hidden just as at the normal end, and the
        ' existing items are left untouched.
        If RefreshReport.Checked = True And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        Dim VouchersString As String
        ' Under Option Strict Off this stores the text "-1". If tag grouping is on but no master1
        ' row is found, the series filter later becomes "seriescode in (-1)".
        VouchersString = -1
        'Grouping of tag series
        If gCompany.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rsSeries As New ADODB.Recordset
            Dim strQuery As String
            rsSeries.CursorLocation = 3

            ' Reads p1 from the first master1 row with mastertype 51 and the configured
            ' TagSeriesGroup code. p1 is spliced as-is inside an SQL IN list, so it has to be a
            ' comma-separated list of series codes.
            strQuery = "select top 1 p1 from master1  where mastertype=51 and code =" & gCompany.GeneralDetails.TagSeriesGroup & " "
            rsSeries = QueryExecutor.RunSqlQueryReturn(strQuery, 1)
            If rsSeries.RecordCount > 0 Then
                VouchersString = rsSeries.Fields("p1").Value
            End If
        End If

        Dim Op1DispFlag As Boolean
        Dim Op2DispFlag As Boolean
        Dim Op3DispFlag As Boolean
        Dim Op4DispFlag As Boolean
        Dim Op5DispFlag As Boolean
        Dim Op6DispFlag As Boolean
        Dim Op7DispFlag As Boolean
        Dim Op8DispFlag As Boolean
        Dim Op9DispFlag As Boolean
        Dim Op10DispFlag As Boolean
        Dim Op11DispFlag As Boolean
        Dim Op12DispFlag As Boolean
        Dim Op13DispFlag As Boolean
        Dim Op14DispFlag As Boolean
        Dim Op15DispFlag As Boolean
        Dim Op16DispFlag As Boolean
        Dim Op17DispFlag As Boolean
        Dim Op18DispFlag As Boolean
        Dim Op19DispFlag As Boolean
        Dim Op20DispFlag As Boolean

        ' Only a specific series has its own optional-field layout. OptFld n turns on flags 1 to
        ' n, so OptFld = 3 sets Op1 to Op3 and later adds captions from udtMasterOptionalFld(0) to
        ' (2). Any value outside 1 to 20, such as 0, leaves every flag False.
        If ReportFilters.Item(0) <> "--All Series--" Then

            ' The same name-to-code lookup, with the same 30, also gives the seriescode used in
            ' the WHERE clause further down.
            rsVSC = objVSC.LoadVoucherSeriesConfig(MasterSettings.MasterSeriesName2Code(ReportFilters.Item(0), 30), "OptionalWindow", 0)
            If rsVSC.OptFld = 1 Then
                Op1DispFlag = True
            ElseIf rsVSC.OptFld = 2 Then
                Op1DispFlag = True
                Op2DispFlag = True
            ElseIf rsVSC.OptFld = 3 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
            ElseIf rsVSC.OptFld = 4 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
            ElseIf rsVSC.OptFld = 5 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
            ElseIf rsVSC.OptFld = 6 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
            ElseIf rsVSC.OptFld = 7 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
            ElseIf rsVSC.OptFld = 8 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
            ElseIf rsVSC.OptFld = 9 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
            ElseIf rsVSC.OptFld = 10 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
            ElseIf rsVSC.OptFld = 11 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
            ElseIf rsVSC.OptFld = 12 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
            ElseIf rsVSC.OptFld = 13 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
            ElseIf rsVSC.OptFld = 14 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
            ElseIf rsVSC.OptFld = 15 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
            ElseIf rsVSC.OptFld = 16 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
                Op16DispFlag = True
            ElseIf rsVSC.OptFld = 17 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
                Op16DispFlag = True
                Op17DispFlag = True
            ElseIf rsVSC.OptFld = 18 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
                Op16DispFlag = True
                Op17DispFlag = True
                Op18DispFlag = True
            ElseIf rsVSC.OptFld = 19 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
                Op16DispFlag = True
                Op17DispFlag = True
                Op18DispFlag = True
                Op19DispFlag = True
            ElseIf rsVSC.OptFld = 20 Then
                Op1DispFlag = True
                Op2DispFlag = True
                Op3DispFlag = True
                Op4DispFlag = True
                Op5DispFlag = True
                Op6DispFlag = True
                Op7DispFlag = True
                Op8DispFlag = True
                Op9DispFlag = True
                Op10DispFlag = True
                Op11DispFlag = True
                Op12DispFlag = True
                Op13DispFlag = True
                Op14DispFlag = True
                Op15DispFlag = True
                Op16DispFlag = True
                Op17DispFlag = True
                Op18DispFlag = True
                Op19DispFlag = True
                Op20DispFlag = True
            End If
        End If


        ' Set before the list is built, so the early-exit test at the top sees it on the next call
        ' even if this run is aborted part-way.
        ReportReload = True
        LableHading.Text = "List of Work Order Vouchers"
        ' Items and columns are both cleared, because the column set depends on the current
        ' filters and is rebuilt from nothing on every run.
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        ' This 15-pixel marker column is added first, so every later column moves right by one.
        ' The row loop mirrors this by starting ColIndex at 1 in the same case.
        If ReportFilters.Item(14) = "Y" Then 'Approval Awaited Checkbox
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If
        ' The fixed columns sit at indexes 0 to 7 (Sr. No. through Bom Unit) without the marker,
        ' or 1 to 8 with it. So Bom Qty is column 6 or 7, the same index used for its footer
        ' total.
        MastList.Columns.Add("Sr. No.", 50, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("W.O No", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Item To Be Produce", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Process Bom", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Location", 250, HorizontalAlignment.Left)
        MastList.Columns.Add("Bom Qty.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Bom Unit", 150, HorizontalAlignment.Left)

        ' The optional columns are added in the order narration, party, optional fields, and the
        ' row loop writes its values in that same order.
        If ReportFilters.Item(12) = "Y" Then 'Narration Dispay Combo
            MastList.Columns.Add("Narration 1", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Narration 2", 150, HorizontalAlignment.Left)
        End If

        If ReportFilters.Item(5) = "Y" Then 'Party Dispay Combo
            MastList.Columns.Add("Party", 250, HorizontalAlignment.Left)
        End If


        ' With a specific series only the first OptFld captioned columns are added. With "--All
        ' Series--" there is no single layout, so 20 generic headings are added. Either way the
        ' row loop writes all 20 vchotherinfo values whenever a row exists.
        If ReportFilters.Item(13) = "Y" Then 'Optional Fields Dispay Combo
            If ReportFilters.Item(0) <> "--All Series--" Then
                If Op1DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op2DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op3DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op4DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op5DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op6DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op7DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op8DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op9DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op10DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op11DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op12DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op13DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op14DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op15DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op16DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op17DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op18DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op19DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op20DispFlag = True Then
                    MastList.Columns.Add(rsVSC.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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


        ' Details view is needed for the columns to show. FullRowSelect and MultiSelect let whole
        ' voucher rows be picked together.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        'Set the columns that should be sorting as Numeric
        SetLVColumn4Sorting("WorkOrderList", MastList)

        ' One buffer of 301 strings is reused for every row. New ListViewItem(f) takes f(0) as the
        ' item text and the rest as subitems, so each row must be fully cleared before it is
        ' filled.
        Dim f(300) As String
        Dim Srno As Long = 0
        Dim tSrno As Long = 0
        Dim SerialNo As Integer
        Dim TmpQuery As String
        Dim OptQuery As String

        Dim ColIndex As Double

        Dim lvwData As ListViewItem

        ' The outer select only re-lists the inner columns so the GROUP BY at the end can collapse
        ' duplicate rows from the ProcessBomMaster join. The inner select gets names by subqueries
        ' on master1: party from t.v1 and unit from t.v37. ProcessBom reads the master1 column
        ' named in ReportFilters(4) for code t.v35.
        TmpQuery = " select vv.SeriesCode,vv.dated,vv.vchtype,vv.vchcode,vv.vchno,vv.cancelled,vv.Narration1,vv.Narration2,vv.party,vv.approval,vv.ProcessBom,vv.v36,vv.v35,vv.Unit,vv.srno1,vv.v6,vv.ItmToProduce from (SELECT   t.SeriesCode,   t.dated ,  t.vchtype, t.vchcode, t.vchno, t.cancelled, t.Narration1, t.Narration2,"
        TmpQuery = TmpQuery & " (SELECT name FROM master1 WHERE code = t.v1) AS party, t.v40 AS approval,"
        TmpQuery = TmpQuery & "  (SELECT " & ReportFilters.Item(4) & " FROM master1 WHERE code = t.v35) AS ProcessBom, t.v36, t.v35,"
        ' srno1 and the produced item both depend on t.v6. When v6 = 0, srno1 is 1 and the item is
        ' master1.v1 of the record whose code is t.v35. Otherwise pbm.srno and pbm.itemcode are
        ' used. The item name is read from the master1 column named in ReportFilters(3).
        TmpQuery = TmpQuery & "  (SELECT name FROM master1 WHERE code = t.v37) AS Unit,iif ( t.v6 = 0,1, pbm.srno) as srno1,t.v6,"
        TmpQuery = TmpQuery & " (SELECT m." & ReportFilters.Item(3) & "   FROM master1 AS m "
        TmpQuery = TmpQuery & "     WHERE m.code = iif ( t.v6 = 0,(select v1 from master1 where code=t.v35), pbm.itemcode)) AS ItmToProduce"

        TmpQuery = TmpQuery & "  FROM ProcessBomMaster AS PBM"
        ' Although this is a RIGHT JOIN, the later PBM.ModeType = 'Output Goods' condition rejects
        ' tran1 rows with no matching ProcessBomMaster row, because their ModeType is NULL. In
        ' effect only vouchers with an output-goods BOM line are listed.
        TmpQuery = TmpQuery & " RIGHT JOIN tran1 as  t ON pbm.mastercode= t.v35     WHERE "

        ' Only vchtype 30 rows are read, the same 30 passed to MasterSeriesName2Code for the
        ' series.
        TmpQuery = TmpQuery & " t.vchtype = 30"

        ' When the approval-awaited box is off, rows are kept only if v40 is nonzero or
        ' approvalstatus is 0. When it is on, no approval filter applies, so unapproved rows
        ' appear and are marked.
        If ReportFilters.Item(14) = "N" Then 'Approval Awaited Checkbox
            TmpQuery = TmpQuery & " AND (t.v40 <> 0 OR t.approvalstatus = 0)"
        End If


        ' Both date bounds are inclusive and come from filter items 1 and 2, converted with CDate
        ' and FormatSqlDate.
        TmpQuery = TmpQuery & "  AND t.dated >= " & FormatSqlDate(CDate(ReportFilters.Item(1)), 0, False) & "" 'Date from Picker
        TmpQuery = TmpQuery & "  AND t.dated <= " & FormatSqlDate(CDate(ReportFilters.Item(2)), 0, False) & "" 'Date to Picker
        ' There are three series cases: all series within the tag group's code list, all series
        ' except seriescode 1490 when grouping is off, or just the one chosen series.
        If ReportFilters.Item(0) = "--All Series--" Then
            If gCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                TmpQuery = TmpQuery & " and seriescode in (" & VouchersString & ") "
            End If
            If gCompany.GeneralDetails.EnableTagSeriesGroup = False Then
                TmpQuery = TmpQuery & " and t.seriescode <> 1490  "
            End If
        Else
            TmpQuery = TmpQuery & " and seriescode = " & MasterSettings.MasterSeriesName2Code(ReportFilters.Item(0), 30) & "  "
        End If

        ' Grouping on every selected column merges identical rows produced when a BOM has repeated
        ' matching output lines. The ordering keeps each voucher's lines together, sorted by
        ' srno1.
        TmpQuery = TmpQuery & " AND PBM.ModeType= 'Output Goods') as vv group by SeriesCode,Dated,VchType,vchcode,VchNo,Cancelled,Narration1,Narration2,party,approval,ProcessBom,v36,v35,Unit,srno1,v6,ItmToProduce"
        TmpQuery = TmpQuery & " ORDER BY  dated,VCHCODE, vchno ,  srno1"

        Dim rsTmpMast As New ADODB.Recordset
        rsTmpMast = QueryExecutor.RunSqlQueryReturn(TmpQuery, 1)


        Dim rsTmp01 As New ADODB.Recordset
        Dim rsTmp02 As New ADODB.Recordset
        Dim SQ As String
        SQ = ""

        ' Label layout and the totals array are set up before any header text is written or any
        ' total is added.
        Call ReportColumnWidth(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0) 'Series ID

        ' The header date range follows the same company date-type rule as the row dates.
        If AppGlobals.Comp_CompanyDateType = BSDATEBSMONTH Then
            Lbl_Header5.Text = "From : " & FormatDateBS(ReportFilters.Item(1)) & " To : " & FormatDateBS(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        If ReportFilters.Item(14) = "Y" Then 'Approval Awaited Checkbox
            Lbl_Footer3.Text = " * Unapproved Vouchers"
            Lbl_Footer3.ForeColor = Drawing.Color.Maroon
        End If


        ' SerialNo counts only displayed rows, so hidden cancelled vouchers do not leave gaps in
        ' the Sr. No. column.
        ReportRowNo = 1
        SerialNo = 1
        While rsTmpMast.EOF = False
            ' Setting reportAbort elsewhere stops the fill between rows. Returning here skips the
            ' flag reset and progress-bar hiding done after the loop.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' Percentage of rows read so far: on row 5 of 20 the bar shows 25. The counter is
            ' bumped after use, so the last row gives 100.
            PrgressBar.Value = (ReportRowNo / rsTmpMast.RecordCount) * 100 : ReportRowNo = ReportRowNo + 1
            ' All 301 slots are blanked so values from the previous row, such as a narration or
            ' optional field, cannot leak into this one.
            f(0) = "" : f(1) = "" : f(2) = "" : f(3) = "" : f(4) = "" : f(5) = "" : f(6) = ""
            f(7) = "" : f(8) = "" : f(9) = "" : f(10) = "" : f(11) = "" : f(12) = "" : f(13) = "" : f(14) = "" : f(15) = "" : f(16) = "" : f(17) = "" : f(18) = "" : f(19) = ""
            For ClearIndex As Integer = 20 To UBound(f)
                f(ClearIndex) = ""
            Next

            ' Cancelled rows skip the column layout above. They use slots 0 to 3, shifted by one
            ' when the marker column is shown, get no Tag and add nothing to the quantity total.
            If rsTmpMast.Fields("cancelled").Value = 0 Then
                ' ColIndex walks the slots in the same order the columns were added, so each value
                ' lands under its heading.
                ColIndex = 0
                ' The marker slot always uses a position when the box is on. It holds "*" only for
                ' approval = 0, otherwise it stays blank to keep the alignment.
                If ReportFilters.Item(14) = "Y" Then 'Approval Awaited Checkbox
                    If rsTmpMast.Fields("approval").Value = 0 Then
                        f(ColIndex) = "*"
                    End If
                    ColIndex = ColIndex + 1
                End If
                f(ColIndex) = CStr(SerialNo)
                ColIndex = ColIndex + 1
                If AppGlobals.Comp_CompanyDateType = BSDATEBSMONTH Then
                    f(ColIndex) = FormatDateBS(rsTmpMast.Fields("dated").Value)
                Else
                    f(ColIndex) = Format(rsTmpMast.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ColIndex = ColIndex + 1
                f(ColIndex) = Trim(rsTmpMast.Fields("vchno").Value)
                ColIndex = ColIndex + 1
                ' NULL item, BOM or unit names leave their slot blank instead of failing the
                ' string assignment.
                If Not (IsDBNull(rsTmpMast.Fields("ItmToProduce").Value)) Then
                    f(ColIndex) = rsTmpMast.Fields("ItmToProduce").Value
                End If
                ColIndex = ColIndex + 1
                If Not (IsDBNull(rsTmpMast.Fields("ProcessBom").Value)) Then
                    f(ColIndex) = rsTmpMast.Fields("ProcessBom").Value
                End If

                ColIndex = ColIndex + 1

                'Location
                f(ColIndex) = ""

                ' ColIndex here is the Bom Qty column: 6, or 7 with the marker column.
                ColIndex = ColIndex + 1
                ' Quantity is shown with the inventory QtyDecimal setting.
                f(ColIndex) = FormatDecimalString(CStr(rsTmpMast.Fields("v36").Value), gInvParameterSetting.QtyDecimal)

                ' A blank total slot is first seeded with "0" so CDbl can read it. For example, a
                ' slot holding "10" and a v36 of 2.5 become 12.5, formatted to QtyDecimal places
                ' and stored back as text for the footer.
                If Len(Trim(Throw_Total_Footer(ColIndex))) = 0 Then Throw_Total_Footer(ColIndex) = CStr(0)
                Throw_Total_Footer(ColIndex) = myFormatNumber(CDbl(Throw_Total_Footer(ColIndex)) + CDbl(rsTmpMast.Fields("v36").Value), gInvParameterSetting.QtyDecimal)
                ColIndex = ColIndex + 1

                If Not (IsDBNull(rsTmpMast.Fields("Unit").Value)) Then

                    f(ColIndex) = rsTmpMast.Fields("Unit").Value
                End If

                ' After Unit, ColIndex points at the first optional column: narration, then party,
                ' then the optional fields.
                ColIndex = ColIndex + 1
                If ReportFilters.Item(12) = "Y" Then 'Narration Dispay Combo

                    If Not (IsDBNull(rsTmpMast.Fields("Narration1").Value)) Then
                        f(ColIndex) = rsTmpMast.Fields("Narration1").Value
                    End If
                    ColIndex = ColIndex + 1
                    If Not (IsDBNull(rsTmpMast.Fields("Narration2").Value)) Then
                        f(ColIndex) = rsTmpMast.Fields("Narration2").Value
                    End If
                    ColIndex = ColIndex + 1
                End If

                If ReportFilters.Item(5) = "Y" Then 'Party Dispay Combo
                    If Not (IsDBNull(rsTmpMast.Fields("party").Value)) Then
                        f(ColIndex) = rsTmpMast.Fields("party").Value
                    End If
                    ColIndex = ColIndex + 1
                End If

                'Optional fields display
                If ReportFilters.Item(13) = "Y" Then 'Optional Fields Dispay Combo
                    ' One extra query runs per displayed row. Only the first vchotherinfo record
                    ' is read, and if there is none all optional slots stay blank.
                    OptQuery = "select * from vchotherinfo where vchcode=" & rsTmpMast.Fields("vchcode").Value & ""
                    Dim rsOptInfo As New ADODB.Recordset
                    rsOptInfo = QueryExecutor.RunSqlQueryReturn(OptQuery, 1)
                    If rsOptInfo.RecordCount > 0 Then
                        f(ColIndex) = rsOptInfo.Fields("op1").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op2").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op3").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op4").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op5").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op6").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op7").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op8").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op9").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op10").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op11").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op12").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op13").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op14").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op15").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op16").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op17").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op18").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op19").Value
                        ColIndex = ColIndex + 1
                        f(ColIndex) = rsOptInfo.Fields("op20").Value
                        ColIndex = ColIndex + 1
                    End If
                End If


                ' The filled buffer becomes the row. Trailing blank slots become empty subitems.
                lvwData = New ListViewItem(f)
                ' The Tag is a semicolon-joined string: the literal "WorkOrderListDetail",
                ' vchcode, series code and trimmed voucher number. Filter items 3 to 10 are
                ' appended after it, each followed by ";", for example
                ' "WorkOrderListDetail;120;45;WO-7;" and so on.
                lvwData.Tag = "WorkOrderListDetail" & ";" & rsTmpMast.Fields("vchcode").Value & ";" & rsTmpMast.Fields("SeriesCode").Value & ";" & Trim(rsTmpMast.Fields("vchno").Value) & ";"
                lvwData.Tag = lvwData.Tag & ReportFilters.Item(3) & ";" 'Item ID,Code
                lvwData.Tag = lvwData.Tag & ReportFilters.Item(4) & ";" 'Process ID,Name
                lvwData.Tag = lvwData.Tag & ReportFilters.Item(5) & ";" 'Party ID,Code

                lvwData.Tag = lvwData.Tag & ReportFilters.Item(6) & ";" 'Qty

                lvwData.Tag = lvwData.Tag & ReportFilters.Item(7) & ";" 'BomQty
                lvwData.Tag = lvwData.Tag & ReportFilters.Item(8) & ";" 'BomUnit

                lvwData.Tag = lvwData.Tag & ReportFilters.Item(9) & ";" 'Location ID,Code
                lvwData.Tag = lvwData.Tag & ReportFilters.Item(10) & ";" 'Narration

                ' Unapproved rows are coloured maroon, matching the footer legend, but only while
                ' the approval-awaited view is on.
                If ReportFilters.Item(14) = "Y" And rsTmpMast.Fields("approval").Value = 0 Then 'Approval Awaited Checkbox
                    lvwData.ForeColor = Drawing.Color.Maroon
                End If

                MastList.Items.Add(lvwData)

                SerialNo = SerialNo + 1


            Else
                ' Cancelled vouchers appear only when filter item 11 is "Y". Otherwise the row is
                ' skipped and SerialNo is not advanced.
                If ReportFilters.Item(11) = "Y" Then 'Show Cancelled Vouchers
                    ColIndex = 0
                    ' The layout is serial, date, voucher number, then "Cancelled". With the
                    ' marker column these go into f(1) to f(4), without it into f(0) to f(3).
                    If ReportFilters.Item(14) = "Y" Then ColIndex = 1 'Approval Awaited Checkbox
                    f(ColIndex) = CStr(SerialNo)

                    If AppGlobals.Comp_CompanyDateType = BSDATEBSMONTH Then
                        f(ColIndex + 1) = FormatDateBS(rsTmpMast.Fields("dated").Value)
                    Else
                        f(ColIndex + 1) = Format(rsTmpMast.Fields("dated").Value, "dd-MM-yyyy")
                    End If
                    ' The blanking happens after the serial and date are written but before the
                    ' voucher number and "Cancelled". This lets f(4) keep "Cancelled" when the
                    ' marker column shifts it there.
                    f(4) = "" : f(5) = "" : f(6) = "" : f(7) = "" : f(8) = ""
                    f(9) = "" : f(10) = "" : f(11) = "" : f(12) = "" : f(13) = "" : f(14) = "" : f(15) = "" : f(16) = "" : f(17) = "" : f(18) = "" : f(19) = ""
                    f(ColIndex + 2) = Trim(rsTmpMast.Fields("vchno").Value) : f(ColIndex + 3) = "Cancelled"
                    lvwData = New ListViewItem(f)
                    ' Cancelled rows are coloured chocolate and, unlike other rows, get no Tag.
                    lvwData.ForeColor = Drawing.Color.Chocolate
                    MastList.Items.Add(lvwData)
                    SerialNo = SerialNo + 1

                End If
            End If

            ' Advancing at the end of the loop covers every branch, including hidden cancelled
            ' rows, so the loop cannot stall on one record.
            rsTmpMast.MoveNext()

        End While


        ' After a full pass the same reset as the early exit runs, and the progress bar is hidden.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()


    End Sub
End Class
