' Builds the credit note list report in a ListView. It reads the optional-field settings for the
' chosen series, lays out columns from the report filters, counts the matching vouchers, then
' walks one recordset of voucher lines and cancelled vouchers, adding a list row for each.
' ReportFilters drives every query and layout choice by position: 0 series name, 1 and 2 the date
' range, 3 the account column to read, 4 mobile, 5 a tran1.t1 value or All, 6 GST nature, 7
' narration rows, 8 optional fields, 9 approval handling. Progress, the Amount footer total and
' the AppGlobals flags reportAbort and tmpentercnt are updated as rows are read, and both exits
' leave the two flags True. Columns and row cells share one order, shifted right by one for each
' of GST Nature and Mobile that is on.
#Region "Imports"
Imports System
Imports ADODB
#End Region
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportReload and the footer array are changed in place for the caller. Totals are added to
    ''' whatever the footer array holds after setPrintLabels has seen it.
    ''' </summary>
    Public Sub loadCreditNoteList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Shared services come from AppGlobals. The query executor runs every unparameterised
        ' query below, and the default settings supply the currency decimal places for the Amount
        ' cell.
        Dim myPlaningCharts As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim SelectMaster As GALRAZO.MasterService = AppGlobals.MasterData
        Dim myExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim myCompany As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim myChqRegConfig As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Dates are shown through trnDisplayMwDates when the company date type equals this
        ' constant, and as dd-MM-yyyy otherwise, in both the header and every row.
        Const FinYearTypeFS As String = CompanyDateTypeAD
        ' Filled only when a single series is chosen. With All Series it keeps its default and is
        ' never read, because every use sits behind the same series check.
        Dim cntLoadOptional As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Row counter for the progress bar. It starts at 1, so the first row already shows
        ' progress.
        Dim tmpenterrec As Long


        ' When a refresh is requested and the report has already been loaded once, the method only
        ' sets the two global flags, hides the progress bar and returns without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        Dim LastRowIndex As Integer
        ' colN marks that optional field N of the chosen series gets a column. The flags are
        ' always set as a prefix, so a count of 3 turns on col1 to col3 and nothing else.
        Dim col1 As Boolean
        Dim col2 As Boolean
        Dim col3 As Boolean
        Dim col4 As Boolean
        Dim col5 As Boolean
        Dim col6 As Boolean
        Dim col7 As Boolean
        Dim col8 As Boolean
        Dim col9 As Boolean
        Dim col10 As Boolean
        Dim col11 As Boolean
        Dim col12 As Boolean
        Dim col13 As Boolean
        Dim col14 As Boolean
        Dim col15 As Boolean
        Dim col16 As Boolean
        Dim col17 As Boolean
        Dim col18 As Boolean
        Dim col19 As Boolean
        Dim col20 As Boolean
        Dim LastRow As Integer
        Dim SelectedList As String
        ' Voucher code whose narration rows are still pending. It is 0 at start, set for each live
        ' row and set to -1 once that voucher's narrations are written.
        Dim lastcol As Long
        ' Series code of that voucher, carried into the Tag of its narration rows.
        Dim lastser As Long

        ' SelectedList is placed inside an IN clause for the series code when the tag series group
        ' is on. Starting it at -1 makes the clause read in (-1) when no group record is found.
        SelectedList = -1
        Dim opfldrs As ADODB.Recordset
        '*****Tag Series Group
        If myCompany.GeneralDetails.EnableTagSeriesGroup = True Then
            opfldrs = New ADODB.Recordset
            opfldrs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim strTagSql As String = "select top 1 p1 from master1  where mastertype=51 and code =" & myCompany.GeneralDetails.TagSeriesGroup & " "
            opfldrs = myExecuteQuery.RunSqlQueryReturn(strTagSql, 1)
            If opfldrs.RecordCount > 0 Then
                SelectedList = opfldrs.Fields("p1").Value
            End If
        End If
        ' For a single series, its voucher series config for OptionalWindow is loaded by series
        ' code, looked up with type 18, the credit note voucher type used throughout. OptFld gives
        ' how many optional fields it defines.
        If ReportFilters.Item(0) <> "--All Series--" Then
            cntLoadOptional = myPlaningCharts.LoadVoucherSeriesConfig(SelectMaster.MasterSeriesName2Code(ReportFilters.Item(0), 18), "OptionalWindow", 0) ' for creditNOte
            ' OptFld of N sets col1 through colN, so 3 sets col1, col2 and col3. Values below 1 or
            ' above 20 leave every flag False, and no optional-field columns are added.
            If cntLoadOptional.OptFld = 1 Then
                col1 = True
            ElseIf cntLoadOptional.OptFld = 2 Then
                col1 = True
                col2 = True
            ElseIf cntLoadOptional.OptFld = 3 Then
                col1 = True
                col2 = True
                col3 = True
            ElseIf cntLoadOptional.OptFld = 4 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
            ElseIf cntLoadOptional.OptFld = 5 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
            ElseIf cntLoadOptional.OptFld = 6 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
            ElseIf cntLoadOptional.OptFld = 7 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
            ElseIf cntLoadOptional.OptFld = 8 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
            ElseIf cntLoadOptional.OptFld = 9 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
            ElseIf cntLoadOptional.OptFld = 10 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
            ElseIf cntLoadOptional.OptFld = 11 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
            ElseIf cntLoadOptional.OptFld = 12 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
            ElseIf cntLoadOptional.OptFld = 13 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
            ElseIf cntLoadOptional.OptFld = 14 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
            ElseIf cntLoadOptional.OptFld = 15 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
            ElseIf cntLoadOptional.OptFld = 16 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
                col16 = True
            ElseIf cntLoadOptional.OptFld = 17 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
                col16 = True
                col17 = True
            ElseIf cntLoadOptional.OptFld = 18 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
                col16 = True
                col17 = True
                col18 = True
            ElseIf cntLoadOptional.OptFld = 19 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
                col16 = True
                col17 = True
                col18 = True
                col19 = True
            ElseIf cntLoadOptional.OptFld = 20 Then
                col1 = True
                col2 = True
                col3 = True
                col4 = True
                col5 = True
                col6 = True
                col7 = True
                col8 = True
                col9 = True
                col10 = True
                col11 = True
                col12 = True
                col13 = True
                col14 = True
                col15 = True
                col16 = True
                col17 = True
                col18 = True
                col19 = True
                col20 = True
            End If
        End If

        ' Set before the list is built, so a later call with the refresh box checked takes the
        ' early exit at the top.
        ReportReload = True
        LableHading.Text = "List of Credit Note"
        ' Both items and columns are cleared, since the column set depends on the filters of this
        ' run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        Call setPrintLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        LastRowIndex = 0
        LastRow = 0
        ' Column order must match the cell order written in the row loop: Date, Vch No, GST Nature
        ' if filter 6 is Y, Mobile No. if filter 4 is Y, then Account, Total Amount and Short
        ' Narration.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100)
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100)
        End If
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 300)
        ' Optional-field columns follow Short Narration. For a single series only the first OptFld
        ' fields get columns, captioned from the series config, while for all series twenty
        ' generic Op columns are added. The row loop writes all twenty values either way, so with
        ' fewer columns the extra values have no column to show them.
        If ReportFilters(8) = "Y" Then
            If ReportFilters.Item(0) <> "--All Series--" Then
                If col1 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If col2 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If col3 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If col4 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If col5 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If col6 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If col7 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If col8 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If col9 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If col10 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If col11 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If col12 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If col13 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If col14 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If col15 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If col16 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If col17 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If col18 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If col19 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If col20 = True Then MastList.Columns.Add(cntLoadOptional.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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
        ' 61 slots cover the widest row: 2 fixed cells, 2 optional cells, Account, Amount, Short
        ' Narration and 20 optional fields, which is 27 cells. Every slot is blanked for each
        ' row.
        Dim CoulmnValue(60) As String
        ' Runs after every column has been added, so LoadColumnWidth sees the final column set for
        ' this run.
        Call LoadColumnWidth("CrNoteList", MastList)
        '======= After Column Resize Fit to Screen =========
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        Dim entryno As Long = 0
        Dim tmpcnt As Long = 0
        Dim strsql As String
        ' entryno, the voucher total stored in each row's Tag, is counted here. It adds the
        ' distinct vchcode values of tran2 lines with trantype 1 to the distinct cancelled
        ' vouchers in tran1, joined with union all and counted in the outer select.
        strsql = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 18 & " "
        ' Filter 9 of N keeps only vouchers whose tran1 row has v40 nonzero or approvalstatus 0.
        ' The same condition is repeated in all four query parts below.
        If ReportFilters.Item(9) = "N" Then
            strsql = strsql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 18 & " )  "
        End If
        If ReportFilters.Item(0) = "--All Series--" Then
            ' With All Series, series are restricted only when a tag series group is on; otherwise
            ' every series is counted.
            If myCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                strsql = strsql & " and seriescode in (" & SelectedList & ") "
            End If
        Else
            strsql = strsql & " and seriescode = " & SelectMaster.MasterSeriesName2Code(ReportFilters.Item(0), 18) & "  "
        End If
        ' The date range is inclusive at both ends, and each bound is passed through funGetDate.
        strsql = strsql & " and dated >= " & funGetDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & funGetDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        ' A filter 5 value other than All adds a placeholder matched against tran1.t1. Each half
        ' of the union adds one, so the query holds two placeholders.
        If ReportFilters.Item(5) <> "All" Then strsql = strsql & "  and vchcode in (select vchcode from tran1 where t1=?) "
        strsql = strsql & "  group by vchcode "

        strsql = strsql & " union all "


        ' Cancelled vouchers are counted from tran1 in this second half, grouped by vchcode so
        ' each counts once.
        strsql = strsql & " select vchcode from tran1 where vchtype=" & 18 & " and cancelled<>0"
        If ReportFilters.Item(9) = "N" Then
            strsql = strsql & " and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                strsql = strsql & " and seriescode in (" & SelectedList & ") "
            End If
        Else
            strsql = strsql & " and seriescode = " & SelectMaster.MasterSeriesName2Code(ReportFilters.Item(0), 18) & "  "
        End If
        strsql = strsql & " and dated >= " & funGetDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & funGetDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        If ReportFilters.Item(5) <> "All" Then strsql = strsql & "  and vchcode in (select vchcode from tran1 where t1=?) "
        strsql = strsql & "  group by vchcode ) as v  "

        Dim rsmain As New ADODB.Recordset
        If ReportFilters.Item(5) <> "All" Then
            ' The filter 5 value is passed twice, once for each placeholder, in the order the two
            ' halves were appended.
            rsmain = AccountingVoucherUDT.RunParamQuery(strsql, New Object() {CStr(ReportFilters.Item(5)), CStr(ReportFilters.Item(5))})
        Else
            rsmain = myExecuteQuery.RunSqlQueryReturn(strsql, 1)
        End If
        ' With no row returned, entryno stays 0.
        If rsmain.RecordCount > 0 Then
            entryno = rsmain.Fields("entryno").Value
        End If



        ' Main query: one row per tran2 line with srno 1 for credit notes, with v3 as the amount.
        ' Cancel, GST nature and approval status come from the voucher's tran1 row, and the
        ' account name comes from the master1 column named in filter 3.
        strsql = "  select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,"
        strsql = strsql & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,"
        strsql = strsql & "(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
        ' The mobile number is t18 of the account's master1 row with srno 1.
        strsql = strsql & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
        strsql = strsql & "  from tran2 "
        strsql = strsql & "  where vchtype=18 and srno=1 "
        If ReportFilters.Item(9) = "N" Then
            strsql = strsql & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 18 & " )  "
        End If
        strsql = strsql & " and dated >= " & funGetDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & funGetDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                strsql = strsql & " and seriescode in (" & SelectedList & ") "
            End If
        Else
            strsql = strsql & " and seriescode = " & SelectMaster.MasterSeriesName2Code(ReportFilters.Item(0), 18) & "  "
        End If
        If ReportFilters.Item(5) = "All" Then
            strsql = strsql & "   "
        ElseIf ReportFilters.Item(5) <> "All" Then
            ' Here the filter 5 value is put into the text as a literal with single quotes
            ' doubled, rather than passed as a parameter as in the count query.
            strsql = strsql & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "')  "
        End If
        ' Second half: each cancelled voucher from tran1, with blank text fields and amount 0, its
        ' account found through tran1.v1.
        strsql = strsql & "  union all "
        strsql = strsql & "  select seriescode,dated,vchcode,vchno,'' as narration1,'' as t1,0 as Amount,cancelled as cancel,"
        strsql = strsql & "  '' as gstNature,"
        strsql = strsql & "(select " & ReportFilters(3) & " from master1 where code=tran1.v1) as AccName ,"
        strsql = strsql & "  '' as mobileno , v40  as approvalstatus  "
        strsql = strsql & "  from tran1 "
        strsql = strsql & "  where vchtype=" & 18 & " and cancelled<>0 "
        If ReportFilters.Item(9) = "N" Then
            strsql = strsql & " and (v40 <> 0 or approvalstatus=0) "
        End If
        strsql = strsql & " and dated >= " & funGetDate(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & funGetDate(CDate(ReportFilters.Item(2)), 0, False) & " "
        If ReportFilters.Item(0) = "--All Series--" Then
            If myCompany.GeneralDetails.EnableTagSeriesGroup = True Then
                strsql = strsql & " and seriescode in (" & SelectedList & ") "
            End If
        Else
            strsql = strsql & " and seriescode = " & SelectMaster.MasterSeriesName2Code(ReportFilters.Item(0), 18) & "  "
        End If
        If ReportFilters.Item(5) = "All" Then
            strsql = strsql & "   "
        ElseIf ReportFilters.Item(5) <> "All" Then
            strsql = strsql & "  and tran1.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "')  "
        End If

        ' cvchcode holds the vchcode of the last live row. The large starting value makes the
        ' first row count as a new voucher, as long as no vchcode equals it.
        Dim cvchcode As Double
        Dim crs As New ADODB.Recordset
        cvchcode = "99999999999.99"
        ' The union has no ORDER BY, so rows come in whatever order the database returns. A
        ' voucher continues only while its rows are consecutive, because each row is compared only
        ' with the previous live row.
        crs = myExecuteQuery.RunSqlQueryReturn(strsql, 1)



        ' Header 4 shows the series filter text as given, including --All Series--.
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        If AppGlobals.Comp_CompanyDateType = FinYearTypeFS Then
            Lbl_Header5.Text = "From : " & trnDisplayMwDates(ReportFilters.Item(1)) & " To : " & trnDisplayMwDates(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        tmpenterrec = 1

        Do While crs.EOF = False
            ' AppGlobals.reportAbort is never cleared in this method, and both exits set it to
            ' True. The caller must reset it to False before calling, or the loop stops on the
            ' first row. Leaving here skips the hiding of the progress bar at the end.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' Percent of rows read: with 4 rows the bar shows 25, 50, 75 and 100. The loop runs
            ' only on a non-empty recordset, so RecordCount is not 0 here.
            PrgressBar.Value = (tmpenterrec / crs.RecordCount * 100)
            tmpenterrec = tmpenterrec + 1
            ' All 61 slots are blanked at the start of each row, so cells from the previous row
            ' never carry into this one.
            CoulmnValue(0) = ""
            CoulmnValue(1) = ""
            CoulmnValue(2) = ""
            CoulmnValue(3) = ""
            CoulmnValue(4) = ""
            CoulmnValue(5) = ""
            CoulmnValue(6) = ""
            For clrIdx As Integer = 7 To 60
                CoulmnValue(clrIdx) = ""
            Next
            ' cntSkipCol is the next cell to write. It moves right as cells are filled and is used
            ' as the array index.
            Dim cntSkipCol As Double = 0
            ' A cancel value of 0 marks a live voucher. Any other value sends the row to the
            ' cancelled branch at the end of the loop.
            If crs.Fields("cancel").Value = 0 Then

                ' A vchcode that differs from the previous live row starts a new voucher, with
                ' full Date, Vch No, GST Nature and Mobile cells. A repeated vchcode gives a
                ' continuation row with those cells blank.
                If cvchcode <> crs.Fields("vchcode").Value Then
                    ' tmpcnt is the 1-based position of this voucher among live vouchers.
                    ' Cancelled vouchers are not counted here though entryno includes them, so the
                    ' last tmpcnt can be below entryno.
                    tmpcnt += 1
                    ' Narration rows are written here for the voucher still held in lastcol,
                    ' before the new voucher's row. lastcol starts at 0, and the narration block
                    ' after each row sets it to -1, so this fires only while lastcol is
                    ' non-negative, as on the first row, where it queries vchcode 0.
                    If ReportFilters(7) = "Y" And lastcol >= 0 Then

                        Dim mtypstrsql As String = "select narration1 from tran1 "
                        mtypstrsql = mtypstrsql & " where  vchcode=" & lastcol

                        Dim RsType As New ADODB.Recordset
                        Dim skipcolval As Long = 0

                        RsType = myExecuteQuery.RunSqlQueryReturn(mtypstrsql, 1)
                            ' Each narration row blanks slots 0 to 6 only; the higher slots were
                            ' already blanked at the top of this iteration.
                            Do While RsType.EOF = False
                                CoulmnValue(0) = ""
                                CoulmnValue(1) = ""
                                CoulmnValue(2) = ""
                                CoulmnValue(3) = ""
                                CoulmnValue(4) = ""
                                CoulmnValue(5) = ""
                                CoulmnValue(6) = ""
                                ' Only non-blank narrations get a row. The text goes in the
                                ' Account cell, which is index 2 plus one for each of GST Nature
                                ' and Mobile that is on, so with both on it lands at 4.
                                If Len(Trim(RsType.Fields("narration1").Value)) > 0 Then
                                    skipcolval = 2
                                If ReportFilters(6) = "Y" Then
                                    skipcolval = skipcolval + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    skipcolval = skipcolval + 1
                                End If
                                CoulmnValue(skipcolval) = CStr(RsType.Fields("narration1").Value)
                                    Dim Item As New ListViewItem(CoulmnValue)
                                    ' Narration rows carry only vchcode;seriescode in their Tag,
                                    ' unlike the five-field Tag of a voucher row.
                                    Item.Tag = lastcol & ";" & lastser
                                    MastList.Items.Add(Item)
                                End If
                                RsType.MoveNext()
                            Loop

                        Dim mtypstrsql2 As String = "select narration2 from tran1 "
                        mtypstrsql2 = mtypstrsql2 & " where  vchcode=" & lastcol

                        Dim RsType2 As New ADODB.Recordset
                        Dim skipcolval2 As Long = 0

                        RsType2 = myExecuteQuery.RunSqlQueryReturn(mtypstrsql2, 1)
                        ' narration2 gets its own row after narration1, placed the same way.
                        ' Clearing slots 0 to 6 again first removes the narration1 text.
                        Do While RsType2.EOF = False
                            CoulmnValue(0) = ""
                            CoulmnValue(1) = ""
                            CoulmnValue(2) = ""
                            CoulmnValue(3) = ""
                            CoulmnValue(4) = ""
                            CoulmnValue(5) = ""
                            CoulmnValue(6) = ""
                            If Len(Trim(RsType2.Fields("narration2").Value)) > 0 Then
                                skipcolval2 = 2
                                If ReportFilters(6) = "Y" Then
                                    skipcolval2 = skipcolval2 + 1
                                End If
                                If ReportFilters(4) = "Y" Then
                                    skipcolval2 = skipcolval2 + 1
                                End If
                                CoulmnValue(skipcolval2) = CStr(RsType2.Fields("narration2").Value)
                                Dim Item As New ListViewItem(CoulmnValue)
                                Item.Tag = lastcol & ";" & lastser
                                MastList.Items.Add(Item)
                            End If
                            RsType2.MoveNext()
                        Loop


                    End If


                    LastRowIndex = 0
                    ' Dates use the same company date type check as the header.
                    If AppGlobals.Comp_CompanyDateType = FinYearTypeFS Then
                        CoulmnValue(0) = trnDisplayMwDates(crs.Fields("dated").Value)
                    Else
                        CoulmnValue(0) = Format(crs.Fields("dated").Value, "dd-MM-yyyy")
                    End If


                    ' GST Nature and Mobile cells are filled only when their columns exist, and
                    ' each moves cntSkipCol one place to the right.
                    CoulmnValue(1) = Trim(crs.Fields("vchno").Value)
                    cntSkipCol = 2
                    If ReportFilters(6) = "Y" Then
                        CoulmnValue(cntSkipCol) = CStr(crs.Fields("gstNature").Value)
                        cntSkipCol = cntSkipCol + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        CoulmnValue(cntSkipCol) = CStr(crs.Fields("mobileno").Value)
                        cntSkipCol = cntSkipCol + 1
                    End If
                Else
                    ' Continuation row: the leading cells are blanked, so only Account, Amount,
                    ' Short Narration and the option values show.
                    LastRowIndex = 1
                    CoulmnValue(0) = ""
                    CoulmnValue(1) = ""
                    cntSkipCol = 2
                    If ReportFilters(6) = "Y" Then
                        CoulmnValue(cntSkipCol) = ""
                        cntSkipCol = cntSkipCol + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        CoulmnValue(cntSkipCol) = ""
                        cntSkipCol = cntSkipCol + 1
                    End If
                End If

                ' lastser, lastcol and cvchcode change on live rows only. A cancelled row between
                ' two rows of one voucher therefore does not break the continuation.
                lastser = crs.Fields("seriescode").Value
                lastcol = crs.Fields("vchcode").Value
                cvchcode = crs.Fields("vchcode").Value

                ' Account and then Amount follow the leading cells, at 4 and 5 with both GST
                ' Nature and Mobile on, or at 2 and 3 with neither.
                CoulmnValue(cntSkipCol) = CStr(crs.Fields("AccName").Value)
                cntSkipCol = cntSkipCol + 1
                ' The Amount cell uses the configured currency decimal places.
                CoulmnValue(cntSkipCol) = FormatAmount(CDbl(crs.Fields("Amount").Value), myChqRegConfig.CurrencyDecimalPlace)

                ' The footer total is kept at the Amount cell's index, so it lines up with the
                ' Amount column. A blank entry starts at 0. The running value is stored as
                ' FormatAmount text with 2 decimals and read back with CDbl on the next row, so
                ' that text must stay readable by CDbl.
                If Len(Trim(Throw_Total_Footer(cntSkipCol))) = 0 Then
                    Throw_Total_Footer(cntSkipCol) = 0
                End If
                Throw_Total_Footer(cntSkipCol) = FormatAmount(CDbl(Throw_Total_Footer(cntSkipCol)) + CDbl(crs.Fields("Amount").Value), 2)


                cntSkipCol = cntSkipCol + 1
                ' Short Narration comes from the tran2 line's t1, not the tran1 t1 shown as GST
                ' Nature.
                CoulmnValue(cntSkipCol) = CStr(crs.Fields("t1").Value)
                cntSkipCol = cntSkipCol + 1
                If ReportFilters(8) = "Y" Then
                    ' Option values come from the first vchotherinfo row of the voucher, with op1
                    ' to op20 written to twenty consecutive cells after Short Narration. With no
                    ' such row, those cells stay blank.
                    Dim strotherinfo As String = "select * from vchotherinfo where vchcode=" & crs.Fields("vchcode").Value & ""
                    Dim rsotherinfo As New ADODB.Recordset
                        rsotherinfo = myExecuteQuery.RunSqlQueryReturn(strotherinfo, 1)
                    If rsotherinfo.RecordCount > 0 Then
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op1").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op2").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op3").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op4").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op5").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op6").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op7").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op8").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op9").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op10").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op11").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op12").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op13").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op14").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op15").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op16").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op17").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op18").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op19").Value)
                        cntSkipCol = cntSkipCol + 1
                        CoulmnValue(cntSkipCol) = CStr(rsotherinfo.Fields("op20").Value)
                        cntSkipCol = cntSkipCol + 1
                    End If
                End If

                Dim item1 As New ListViewItem(CoulmnValue)
                ' The Tag layout is vchcode;seriescode;18;tmpcnt;entryno; with a trailing
                ' semicolon. A voucher 1205 in series 3 that is the 7th of 40 gives
                ' 1205;3;18;7;40;.
                item1.Tag = crs.Fields("Vchcode").Value & ";" & crs.Fields("seriescode").Value & ";" & 18 & ";" & tmpcnt & ";" & entryno & ";"
                ' With filter 9 of Y, vouchers whose approvalstatus, read from tran1.v40, is 0 are
                ' shown in maroon.
                If ReportFilters(9) = "Y" And crs.Fields("approvalstatus").Value = 0 Then
                    item1.ForeColor = Color.Maroon
                End If
                MastList.Items.Add(item1)
                ' The narration rows below blank only slots 0 to 6. Without this step, option
                ' values held in the higher slots would repeat on those rows.
                For clrIdx As Integer = 7 To 60
                    CoulmnValue(clrIdx) = ""
                Next


                ' Narration rows for the voucher just added follow it directly, and then lastcol
                ' is set to -1 so nothing is pending at the next voucher. This runs after every
                ' live row, so continuation rows are each followed by the voucher's narrations
                ' again.
                If ReportFilters(7) = "Y" And lastcol >= 0 Then

                    Dim mtypstrsql As String = "select narration1 from tran1 "
                    mtypstrsql = mtypstrsql & " where  vchcode=" & lastcol

                    Dim RsType As New ADODB.Recordset
                    Dim skipcolval As Long = 0

                        RsType = myExecuteQuery.RunSqlQueryReturn(mtypstrsql, 1)
                        Do While RsType.EOF = False
                        CoulmnValue(0) = ""
                        CoulmnValue(1) = ""
                        CoulmnValue(2) = ""
                        CoulmnValue(3) = ""
                        CoulmnValue(4) = ""
                        CoulmnValue(5) = ""
                        CoulmnValue(6) = ""
                        If Len(Trim(RsType.Fields("narration1").Value)) > 0 Then
                            skipcolval = 2
                            If ReportFilters(6) = "Y" Then
                                skipcolval = skipcolval + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                skipcolval = skipcolval + 1
                            End If
                            CoulmnValue(skipcolval) = CStr(RsType.Fields("narration1").Value)
                            Dim Item As New ListViewItem(CoulmnValue)
                            Item.Tag = lastcol & ";" & lastser
                            MastList.Items.Add(Item)
                        End If
                        RsType.MoveNext()
                    Loop


                    Dim mtypstrsql2 As String = "select narration2 from tran1 "
                    mtypstrsql2 = mtypstrsql2 & " where  vchcode=" & lastcol

                    Dim RsType2 As New ADODB.Recordset
                    Dim skipcolval2 As Long = 0

                        RsType2 = myExecuteQuery.RunSqlQueryReturn(mtypstrsql2, 1)
                        Do While RsType2.EOF = False
                        CoulmnValue(0) = ""
                        CoulmnValue(1) = ""
                        CoulmnValue(2) = ""
                        CoulmnValue(3) = ""
                        CoulmnValue(4) = ""
                        CoulmnValue(5) = ""
                        CoulmnValue(6) = ""
                        If Len(Trim(RsType2.Fields("narration2").Value)) > 0 Then
                            skipcolval2 = 2
                            If ReportFilters(6) = "Y" Then
                                skipcolval2 = skipcolval2 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                skipcolval2 = skipcolval2 + 1
                            End If
                            CoulmnValue(skipcolval2) = CStr(RsType2.Fields("narration2").Value)
                            Dim Item As New ListViewItem(CoulmnValue)
                            Item.Tag = lastcol & ";" & lastser
                            MastList.Items.Add(Item)
                        End If
                        RsType2.MoveNext()
                    Loop
                    lastcol = -1


                End If



            Else
                ' Cancelled voucher: only the date and the number with a Cancelled suffix are
                ' shown, in chocolate, with no Tag. It adds nothing to the footer total or to
                ' tmpcnt, and leaves cvchcode and lastcol untouched.
                If AppGlobals.Comp_CompanyDateType = FinYearTypeFS Then
                    CoulmnValue(0) = trnDisplayMwDates(crs.Fields("dated").Value)
                Else
                    CoulmnValue(0) = Format(crs.Fields("dated").Value, "dd-MM-yyyy")
                End If


                CoulmnValue(1) = Trim(crs.Fields("vchno").Value) & " - Cancelled"
                cntSkipCol = 2
                If ReportFilters(6) = "Y" Then
                    CoulmnValue(cntSkipCol) = ""
                    cntSkipCol = cntSkipCol + 1
                End If
                If ReportFilters(4) = "Y" Then
                    CoulmnValue(cntSkipCol) = ""
                    cntSkipCol = cntSkipCol + 1
                End If
                Dim item1 As New ListViewItem(CoulmnValue)
                item1.ForeColor = Color.Chocolate
                MastList.Items.Add(item1)
            End If

            ' Advancing here is shared by live and cancelled rows; the early Exit Sub on abort is
            ' the only way out of the loop before EOF.
            crs.MoveNext()

        Loop

        ' Normal completion sets the same flags as the early exit and hides the progress bar.
        ' DoEvents processes pending window messages before returning.
        AppGlobals.tmpentercnt = True           'Flag For ThreadCheck
        AppGlobals.reportAbort = True           'Flag For ThreadCheck
        PrgressBar.Visible = False   'After Report is Loaded 'ProgressBar Hidden
        Application.DoEvents()

    End Sub

End Class
