' Builds a ListView report of journal vouchers (vchtype 16) for a date range, a single series or
' all series, and a set of Y/N options passed in ReportFilters. One voucher count query supplies
' the total stored in each row's Tag. A listing query then returns one record per tran2 line,
' ordered so that each voucher's lines arrive together. The loop writes each line as a row, shows
' the date and number only on a voucher's first line, and adds optional narration rows for the
' previous voucher whenever a new voucher begins, and once more after the loop. Debit and credit
' amounts are added into the caller's footer array at their column index, and shared ReportState
' flags mark the run as finished or let it stop between rows.
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters positions used here: 0 is the series name or "--All Series--"; 1 and 2 are the
    ''' inclusive from and to dates; 3 is a master1 column name used for the account text; 4, 6, 7
    ''' and 8 are "Y" to add the mobile column, the GST nature column, the narration rows and the
    ''' optional field columns; 5 is a GST nature or "All"; 9 is "N" to limit vouchers by a tran1
    ''' approval condition, and with "Y" rows whose approval value is 0 are coloured maroon.
    ''' </summary>
    Public Sub loadJournalList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim SeriesMaster As GALRAZO.MasterService = AppGlobals.MasterData
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim SeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim ReportRowCounter As Long
        ' A call made while both the checkbox is checked and ReportReload is already True does not
        ' touch the list. It sets the same finished flags as the end of a normal run, hides the
        ' progress bar, pumps messages and returns. ReportReload is set True further down on every
        ' full run, so a repeat call with the box checked always takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Assigning the number -1 to a String gives the text "-1". If the tag group lookup finds
        ' no row, the later IN lists therefore read "seriescode in (-1)", which matches only a
        ' series coded -1.
        Dim seriesCodeList As String = -1
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim RsSeries As ADODB.Recordset = New ADODB.Recordset
            RsSeries.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' Reads p1 of the mastertype 51 row whose code is the configured tag series group. p1
            ' is pasted unchanged between the parentheses of an IN list in both queries, so it has
            ' to be a comma-separated list of series codes.
            Dim sSql As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            RsSeries = QueryExecutor.RunSqlQueryReturn(sSql, 1)
            If RsSeries.RecordCount > 0 Then
                seriesCodeList = RsSeries.Fields("p1").Value
            End If
        End If

        ' These flags stay False unless a single series is chosen. Together they decide how many
        ' captioned optional columns are added below.
        Dim Allowopt1 As Boolean
        Dim Allowopt2 As Boolean
        Dim Allowopt3 As Boolean
        Dim Allowopt4 As Boolean
        Dim Allowopt5 As Boolean
        Dim Allowopt6 As Boolean
        Dim Allowopt7 As Boolean
        Dim Allowopt8 As Boolean
        Dim Allowopt9 As Boolean
        Dim Allowopt10 As Boolean
        Dim Allowopt11 As Boolean
        Dim Allowopt12 As Boolean
        Dim Allowopt13 As Boolean
        Dim Allowopt14 As Boolean
        Dim Allowopt15 As Boolean
        Dim Allowopt16 As Boolean
        Dim Allowopt17 As Boolean
        Dim Allowopt18 As Boolean
        Dim Allowopt19 As Boolean
        Dim Allowopt20 As Boolean

        ' OptFld N sets Allowopt1 through AllowoptN. For example, OptFld 3 turns on the first
        ' three optional captions, and any value outside 1 to 20 leaves all flags False.
        ' SeriesConfig is loaded only in this branch, and it is read only under the same
        ' single-series condition further down.
        If Not ReportFilters(0) = "--All Series--" Then
            ' The series name is converted to its code using 16, the same value the queries use
            ' for vchtype. That code is what the series config is loaded for.
            SeriesConfig = Configuration.LoadVoucherSeriesConfig(SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 16), "OptionalWindow", 0)
            If SeriesConfig.OptFld = 1 Then
                Allowopt1 = True
            ElseIf SeriesConfig.OptFld = 2 Then
                Allowopt1 = True
                Allowopt2 = True
            ElseIf SeriesConfig.OptFld = 3 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
            ElseIf SeriesConfig.OptFld = 4 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
            ElseIf SeriesConfig.OptFld = 5 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
            ElseIf SeriesConfig.OptFld = 6 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
            ElseIf SeriesConfig.OptFld = 7 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
            ElseIf SeriesConfig.OptFld = 8 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
            ElseIf SeriesConfig.OptFld = 9 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
            ElseIf SeriesConfig.OptFld = 10 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
            ElseIf SeriesConfig.OptFld = 11 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
            ElseIf SeriesConfig.OptFld = 12 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
            ElseIf SeriesConfig.OptFld = 13 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
            ElseIf SeriesConfig.OptFld = 14 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
            ElseIf SeriesConfig.OptFld = 15 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
            ElseIf SeriesConfig.OptFld = 16 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
                Allowopt16 = True
            ElseIf SeriesConfig.OptFld = 17 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
                Allowopt16 = True
                Allowopt17 = True
            ElseIf SeriesConfig.OptFld = 18 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
                Allowopt16 = True
                Allowopt17 = True
                Allowopt18 = True
            ElseIf SeriesConfig.OptFld = 19 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
                Allowopt16 = True
                Allowopt17 = True
                Allowopt18 = True
                Allowopt19 = True
            ElseIf SeriesConfig.OptFld = 20 Then
                Allowopt1 = True
                Allowopt2 = True
                Allowopt3 = True
                Allowopt4 = True
                Allowopt5 = True
                Allowopt6 = True
                Allowopt7 = True
                Allowopt8 = True
                Allowopt9 = True
                Allowopt10 = True
                Allowopt11 = True
                Allowopt12 = True
                Allowopt13 = True
                Allowopt14 = True
                Allowopt15 = True
                Allowopt16 = True
                Allowopt17 = True
                Allowopt18 = True
                Allowopt19 = True
                Allowopt20 = True
            End If
        End If

        ' Set before any rows are built, so the guard at the top treats every later call with the
        ' checkbox checked as a reload.
        ReportReload = True

        LableHading.Text = "List of Journal Vouchers"
        ' Both items and columns are cleared, because the column set changes with the filters and
        ' an old layout would misplace every cell.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim tmpCnt1 As Integer = 0
        Dim temptotaldisp As Integer = 0

        ' The columns are added in the order the loop fills ItemArray: Date 0, Vch No 1, optional
        ' GST Nature, optional Mobile, then Account, Debit, Credit and Short Narration. With
        ' neither optional column, Account is 2, Debit 3, Credit 4 and Short Narration 5. With
        ' both, each of those moves up by two.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
        ' For a single series, only the captions enabled by OptFld become columns, taken in order
        ' from udtMasterOptionalFld(0). For all series, twenty generic Op1 to Op20 headers are
        ' added instead.
        If ReportFilters(8) = "Y" Then
            If Not ReportFilters(0) = "--All Series--" Then
                If Allowopt1 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt2 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt3 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt4 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt5 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt6 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt7 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt8 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt9 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt10 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt11 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt12 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt13 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt14 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt15 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt16 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt17 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt18 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt19 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Allowopt20 = True Then
                    MastList.Columns.Add(SeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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


        ' A single 71-slot buffer, indexes 0 to 70, is reused for every row. The ListViewItem
        ' constructor turns every slot into text, so each slot must be reset before a row is
        ' built, or values from the previous row would show again.
        Dim ItemArray(70) As String
        ' Called after all columns exist, so the layout keyed "JourList" is applied to the final
        ' column set for these filters.
        ApplyColumnLayout("JourList", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True


        ' tmpEntryCount holds the total number of vouchers and tmpRowCnt the running ordinal of
        ' the current voucher. Both are written into each line's Tag. The last voucher code and
        ' series code are kept so that narration rows can be tagged with the voucher they belong
        ' to.
        Dim tmpEntryCount As Long = 0
        Dim tmpRowCnt As Long = 0
        Dim tmplastVchcode As Long = 0
        Dim tmplastseriescode As Long = 0
        Dim RsTemp1 As ADODB.Recordset
        Dim Str As String

        ' Counts distinct vouchers, not lines, because the inner query groups by vchcode. The
        ' result is stored in each row's Tag as the total entry count. The GST nature filter in
        ' ReportFilters(5) is applied here as in the listing below.
        Str = " select count(vchcode) as entryno from(select vchcode from tran2 where vchtype=" & 16 & " "
        ' With "N", only vouchers whose tran1 row has v40 not equal to 0, or approvalstatus equal
        ' to 0, are counted. The listing query repeats the same condition, so the count and the
        ' rows agree.
        If ReportFilters(9) = "N" Then
            Str = Str & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 16 & " )  "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                Str = Str & " and seriescode in (" & seriesCodeList & ") "
            End If

        Else
            Str = Str & " and seriescode = " & SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
        End If

        ' Both date bounds are inclusive and are formatted by SqlDate. The listing query uses the
        ' identical bounds.
        Str = Str & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
        RsTemp1 = New ADODB.Recordset
        ' In the count query the GST nature is passed as a bound parameter through RunParamQuery.
        ' The listing query instead places it inline as a quoted literal.
        If Not ReportFilters(5) = "All" Then
            Str = Str & "  and vchcode in (select vchcode from tran1 where t1=?)  group by vchcode ) as v  "
            RsTemp1 = AccountingVoucherUDT.RunParamQuery(Str, New Object() {Convert.ToString(ReportFilters(5))})
        Else
            Str = Str & "  group by vchcode ) as v  "
            RsTemp1 = QueryExecutor.RunSqlQueryReturn(Str, 1)
        End If
        ' If no record comes back, the total stays 0 and each Tag will carry 0 as the voucher
        ' count.
        If RsTemp1.RecordCount > 0 Then
            tmpEntryCount = RsTemp1.Fields("entryno").Value
        End If
        Dim SqlSearch As String
        ' Returns one record per tran2 line. Correlated subqueries on tran1 add the approval value
        ' (v40 aliased approvalstatus), the hold marker (T25, or empty when null) and the GST
        ' nature. The plain t1 selected here comes from tran2 and is shown as the short narration.
        SqlSearch = "  select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,  (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus,(select iif(T25 is not null,T25,'')  from tran1 where vchcode=tran2.vchcode) as Holdvch, "
        ' ReportFilters(3) is placed into the SQL as a column name, so it must name a column of
        ' master1. Its value for the line's mastercode1 becomes the Account text. The mobile
        ' number is taken from t18 of the master1 row with srno 1.
        SqlSearch = SqlSearch & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
        SqlSearch = SqlSearch & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno"
        SqlSearch = SqlSearch & "  from tran2 where vchtype=16  "

        If ReportFilters(9) = "N" Then
            SqlSearch = SqlSearch & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 16 & " )  "
        End If
        SqlSearch = SqlSearch & " and dated >= " & SqlDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlDate(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlSearch = SqlSearch & " and seriescode in (" & seriesCodeList & ") "
            End If

        Else
            SqlSearch = SqlSearch & " and seriescode = " & SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 16) & "  "
        End If

        ' With "All", nothing is added except spaces. Otherwise the nature is quoted inline with
        ' each ' doubled to '', so a value containing one quote ends up inside the literal as two.
        If ReportFilters(5) = "All" Then
            SqlSearch = SqlSearch & "   "
        ElseIf Not ReportFilters(5) = "All" Then
            SqlSearch = SqlSearch & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(Convert.ToString(ReportFilters(5)), "'", "''") & "') "
        End If


        ' Sorting by date, number, vchcode and then srno keeps each voucher's lines next to each
        ' other in line order. The change detection in the loop depends on this, because it
        ' compares each line only with the one before it.
        SqlSearch = SqlSearch & "   order by dated,vchno,vchcode,srno "


        ' Holds the vchcode of the previous record. It starts as a value that no normal vchcode
        ' equals, so the first record always takes the new-voucher branch.
        Dim smallnumber As Double = "99999999999.99"

        Dim RsTemp As ADODB.Recordset
        RsTemp = New ADODB.Recordset
        RsTemp = QueryExecutor.RunSqlQueryReturn(SqlSearch, 1)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        ' With the company date type set to AD, the header dates go through FormatCompanyDate.
        ' Otherwise they use a fixed dd-MM-yyyy pattern, and the same choice is made for each
        ' row's date below.
        If ReportState.Comp_CompanyDateType = CompanyDateType_AD Then
            Lbl_Header5.Text = "From : " & FormatCompanyDate(ReportFilters(1)) & " To : " & FormatCompanyDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        ' Counting from 1 makes the progress reach 100 on the last record. With 50 records, the
        ' first sets 1/50*100 = 2 and the fiftieth sets 100. An empty result never enters the
        ' loop, so there is no division by zero.
        ReportRowCounter = 1

        Dim Mli As ListViewItem

        Dim tmpholdmsg As String = ""

        While Not RsTemp.EOF
            ' ReportState.reportAbort is read before every record, and a True value returns at
            ' once, keeping the rows already added. It therefore has to be False when a full run
            ' starts, or the loop stops on its first record.
            If ReportState.reportAbort = True Then
                Exit Sub
            End If
            PrgressBar.Value = (ReportRowCounter / RsTemp.RecordCount) * 100
            ReportRowCounter = ReportRowCounter + 1

            ' All 71 slots are cleared here. The narration code further down clears only slots 0
            ' to 7, and relies on this reset for the rest.
            ItemArray(0) = ""
            ItemArray(1) = ""
            ItemArray(2) = ""
            ItemArray(3) = ""
            ItemArray(4) = ""
            ItemArray(5) = ""
            ItemArray(6) = ""
            ItemArray(7) = ""
            For i As Integer = 8 To UBound(ItemArray)
                ItemArray(i) = ""
            Next


            tmpholdmsg = ""
            ' A hold marker equal to "HoldVch" appends " (Hold) " to the voucher number, and only
            ' on that voucher's first line.
            If RsTemp.Fields("Holdvch").Value = "HoldVch" Then
                tmpholdmsg = " (Hold) "
            End If


            ' voucheffect is the column cursor. Each written cell advances it by one, so a cell
            ' lands in the column that matches the layout built above for the current Y/N options.
            Dim voucheffect As Double = 0
            ' A vchcode different from the previous record's starts a new voucher. Only then does
            ' the voucher ordinal advance and the date and number get written.
            If Not smallnumber = RsTemp.Fields("vchcode").Value Then
                tmpRowCnt = tmpRowCnt + 1


                ' Before the new voucher's first line, the narration1 and narration2 texts of the
                ' previous voucher are added as separate rows. On the very first record
                ' tmplastVchcode is still 0, so this lookup is made for vchcode 0.
                If ReportFilters(7) = "Y" And tmplastVchcode >= 0 Then
                    Dim SqlSearch1 = "select narration1 from tran1 "
                    SqlSearch1 = SqlSearch1 & " where  vchcode=" & tmplastVchcode
                    Dim opcnt1 As Long = 0
                    Dim tempRs As ADODB.Recordset
                    tempRs = New ADODB.Recordset
                    tempRs = QueryExecutor.RunSqlQueryReturn(SqlSearch1, 1)
                    While Not tempRs.EOF
                        ItemArray(0) = ""
                        ItemArray(1) = ""
                        ItemArray(2) = ""
                        ItemArray(3) = ""
                        ItemArray(4) = ""
                        ItemArray(5) = ""
                        ItemArray(6) = ""
                        ItemArray(7) = ""
                        ' Only a non-blank narration makes a row. The text goes into the Account
                        ' column: index 2, plus one for each optional GST or mobile column, so
                        ' with both turned on it lands at index 4.
                        If Len(Trim(tempRs.Fields("narration1").Value)) > 0 Then
                            opcnt1 = 2
                            If ReportFilters(6) = "Y" Then
                                opcnt1 = opcnt1 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                opcnt1 = opcnt1 + 1
                            End If
                            ItemArray(opcnt1) = tempRs.Fields("narration1").Value
                            Mli = New ListViewItem(ItemArray)
                            ' Narration rows carry only "vchcode;seriescode" in their Tag, while
                            ' line rows carry five fields. Code that reads Tag sees both forms.
                            Mli.Tag = tmplastVchcode & ";" & tmplastseriescode
                            MastList.Items.Add(Mli)
                        End If
                        tempRs.MoveNext()
                    End While

                    ' Same steps as above for narration2, giving a second row below the narration1
                    ' row when both texts are present.
                    SqlSearch1 = "select narration2 from tran1 "
                    SqlSearch1 = SqlSearch1 & " where  vchcode=" & tmplastVchcode
                    Dim opcnt2 As Long = 0
                    Dim tempRs1 As ADODB.Recordset
                    tempRs1 = New ADODB.Recordset
                    tempRs1 = QueryExecutor.RunSqlQueryReturn(SqlSearch1, 1)
                    While Not tempRs1.EOF
                        ItemArray(0) = ""
                        ItemArray(1) = ""
                        ItemArray(2) = ""
                        ItemArray(3) = ""
                        ItemArray(4) = ""
                        ItemArray(5) = ""
                        ItemArray(6) = ""
                        ItemArray(7) = ""


                        If Len(Trim(tempRs1.Fields("narration2").Value)) > 0 Then
                            opcnt2 = 2
                            If ReportFilters(6) = "Y" Then
                                opcnt2 = opcnt2 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                opcnt2 = opcnt2 + 1
                            End If
                            ItemArray(opcnt2) = tempRs1.Fields("narration2").Value
                            Mli = New ListViewItem(ItemArray)
                            Mli.Tag = tmplastVchcode & ";" & tmplastseriescode
                            MastList.Items.Add(Mli)
                        End If
                        tempRs1.MoveNext()
                    End While

                End If

                tmpCnt1 = 0
                voucheffect = 0

                ' The first line of a voucher fills Date and Vch No. It then fills the GST nature
                ' and mobile cells only when those columns exist, so the cursor stays aligned with
                ' the columns.
                If ReportState.Comp_CompanyDateType = CompanyDateType_AD Then
                    ItemArray(voucheffect) = FormatCompanyDate(RsTemp.Fields("dated").Value)
                Else
                    ItemArray(voucheffect) = Format(RsTemp.Fields("dated").Value, "dd-MM-yyyy")
                End If

                voucheffect = voucheffect + 1
                ItemArray(voucheffect) = Trim(RsTemp.Fields("vchno").Value) & tmpholdmsg
                voucheffect = voucheffect + 1

                If ReportFilters(6) = "Y" Then
                    ItemArray(voucheffect) = RsTemp.Fields("gstNature").Value
                    voucheffect = voucheffect + 1
                End If
                If ReportFilters(4) = "Y" Then
                    ItemArray(voucheffect) = RsTemp.Fields("mobileno").Value
                    voucheffect = voucheffect + 1
                End If
            Else
                ' Later lines of the same voucher leave the date, number and optional cells blank.
                ' This keeps the cursor in step, so Account and the amounts still fall in their
                ' own columns.
                tmpCnt1 = 1
                voucheffect = 0


                ItemArray(voucheffect) = ""
                voucheffect = voucheffect + 1
                ItemArray(voucheffect) = ""
                voucheffect = voucheffect + 1
                If ReportFilters(6) = "Y" Then
                    ItemArray(voucheffect) = ""
                    voucheffect = voucheffect + 1
                End If
                If ReportFilters(4) = "Y" Then
                    ItemArray(voucheffect) = ""
                    voucheffect = voucheffect + 1
                End If
            End If
            ' These are updated after the branch has been chosen. That way the narration rows
            ' added when the next voucher starts, or after the loop, refer to this voucher.
            tmplastseriescode = RsTemp.Fields("seriescode").Value
            tmplastVchcode = RsTemp.Fields("vchcode").Value


            smallnumber = RsTemp.Fields("vchcode").Value

            ItemArray(voucheffect) = RsTemp.Fields("AccName").Value
            voucheffect = voucheffect + 1

            ' A non-negative v3 goes to the Credit column and a negative one, negated, to Debit,
            ' with the other cell set to a space. With no optional columns, 250 puts "250"
            ' formatted in slot 4, and -100 puts "100" formatted in slot 3. Each amount is also
            ' added into Throw_Total_Footer at that same slot.
            If RsTemp.Fields("Amount").Value >= 0 Then

                ItemArray(voucheffect) = " "
                voucheffect = voucheffect + 1
                ItemArray(voucheffect) = FormatAmount(RsTemp.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' A blank footer slot is seeded with 0 so CDbl can parse it. The running total is
                ' kept to 2 decimals, while the cell itself uses the company decimal setting.
                If Len(Trim(Throw_Total_Footer(voucheffect))) = 0 Then
                    Throw_Total_Footer(voucheffect) = 0
                End If

                Throw_Total_Footer(voucheffect) = FormatAmount(CDbl(Throw_Total_Footer(voucheffect)) + CDbl(RsTemp.Fields("Amount").Value), 2)
                voucheffect = voucheffect + 1
            ElseIf RsTemp.Fields("Amount").Value < 0 Then
                ItemArray(voucheffect) = FormatAmount(RsTemp.Fields("Amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(voucheffect))) = 0 Then
                    Throw_Total_Footer(voucheffect) = 0
                End If

                Throw_Total_Footer(voucheffect) = FormatAmount(CDbl(Throw_Total_Footer(voucheffect)) + CDbl(RsTemp.Fields("Amount").Value * -1), 2)
                voucheffect = voucheffect + 1
                ItemArray(voucheffect) = " "
                voucheffect = voucheffect + 1

            End If

            ' A null tran2 t1 leaves the Short Narration cell blank from the reset, but the cursor
            ' still advances, so the optional values start in the next column.
            If Not IsDBNull(RsTemp.Fields("t1").Value) Then
                ItemArray(voucheffect) = RsTemp.Fields("t1").Value
            End If
            voucheffect = voucheffect + 1

            ' One vchotherinfo lookup is made for every line, so each line of a voucher shows the
            ' same op1 to op20 values. When a record exists, all twenty are written in order,
            ' starting just after Short Narration.
            If ReportFilters(8) = "Y" Then
                Str = "select * from vchotherinfo where vchcode=" & RsTemp.Fields("vchcode").Value & ""
                Dim temprs As New ADODB.Recordset
                temprs = QueryExecutor.RunSqlQueryReturn(Str, 1)
                If temprs.RecordCount > 0 Then


                    ItemArray(voucheffect) = temprs.Fields("op1").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op2").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op3").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op4").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op5").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op6").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op7").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op8").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op9").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op10").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op11").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op12").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op13").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op14").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op15").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op16").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op17").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op18").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op19").Value
                    voucheffect = voucheffect + 1
                    ItemArray(voucheffect) = temprs.Fields("op20").Value
                    voucheffect = voucheffect + 1
                Else
                    ' With no vchotherinfo record, the twenty slots are set to blank, using the
                    ' same positions a found record would fill.
                    For opIdx As Integer = CInt(voucheffect) To CInt(voucheffect) + 19
                        ItemArray(opIdx) = ""
                    Next
                End If
            End If

            Mli = New ListViewItem(ItemArray)
            ' The Tag format is vchcode;seriescode;16;voucher ordinal;total vouchers;. For
            ' example, "1234;7;16;3;40;" marks a line of the third of forty vouchers, and all
            ' lines of one voucher share the same ordinal.
            Mli.Tag = RsTemp.Fields("vchcode").Value & ";" & RsTemp.Fields("seriescode").Value & ";" & 16 & ";" & tmpRowCnt & ";" & tmpEntryCount & ";"
            ' Colouring applies only when ReportFilters(9) is "Y" and the line's approval value is
            ' 0. With "N", the query has already applied the tran1 approval condition instead.
            If ReportFilters(9) = "Y" And RsTemp.Fields("approvalstatus").Value = 0 Then
                Mli.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(Mli)
            RsTemp.MoveNext()
        End While


        ' Narration rows are normally added only when a voucher change is seen, so the last
        ' voucher's rows are added here. Slots 8 to 70 are cleared first, because they still hold
        ' the final line's amounts and optional values.
        If ReportFilters(7) = "Y" And tmplastVchcode >= 0 Then
            For i As Integer = 8 To UBound(ItemArray)
                ItemArray(i) = ""
            Next
            Dim SqlSearch1 = "select narration1 from tran1 "
            SqlSearch1 = SqlSearch1 & " where  vchcode=" & tmplastVchcode
            Dim opcnt1 As Long = 0
            Dim tempRs As ADODB.Recordset
            tempRs = New ADODB.Recordset
            tempRs = QueryExecutor.RunSqlQueryReturn(SqlSearch1, 1)
            While Not tempRs.EOF
                ItemArray(0) = ""
                ItemArray(1) = ""
                ItemArray(2) = ""
                ItemArray(3) = ""
                ItemArray(4) = ""
                ItemArray(5) = ""
                ItemArray(6) = ""
                ItemArray(7) = ""
                If Len(Trim(tempRs.Fields("narration1").Value)) > 0 Then
                    opcnt1 = 2
                    If ReportFilters(6) = "Y" Then
                        opcnt1 = opcnt1 + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        opcnt1 = opcnt1 + 1
                    End If
                    ItemArray(opcnt1) = tempRs.Fields("narration1").Value
                    Mli = New ListViewItem(ItemArray)
                    Mli.Tag = tmplastVchcode & ";" & tmplastseriescode
                    MastList.Items.Add(Mli)
                End If
                tempRs.MoveNext()
            End While

            SqlSearch1 = "select narration2 from tran1 "
            SqlSearch1 = SqlSearch1 & " where  vchcode=" & tmplastVchcode
            Dim opcnt2 As Long = 0
            Dim tempRs1 As ADODB.Recordset
            tempRs1 = New ADODB.Recordset
            tempRs1 = QueryExecutor.RunSqlQueryReturn(SqlSearch1, 1)
            While Not tempRs1.EOF
                ItemArray(0) = ""
                ItemArray(1) = ""
                ItemArray(2) = ""
                ItemArray(3) = ""
                ItemArray(4) = ""
                ItemArray(5) = ""
                ItemArray(6) = ""
                ItemArray(7) = ""


                If Len(Trim(tempRs1.Fields("narration2").Value)) > 0 Then
                    opcnt2 = 2
                    If ReportFilters(6) = "Y" Then
                        opcnt2 = opcnt2 + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        opcnt2 = opcnt2 + 1
                    End If
                    ItemArray(opcnt2) = tempRs1.Fields("narration2").Value
                    Mli = New ListViewItem(ItemArray)
                    Mli.Tag = tmplastVchcode & ";" & tmplastseriescode
                    MastList.Items.Add(Mli)
                End If
                tempRs1.MoveNext()
            End While

        End If

        ' Finishing sets the same flags as the early return at the top: both flags True and the
        ' progress bar hidden. DoEvents lets the list and bar repaint before control goes back to
        ' the caller.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False

        Application.DoEvents()
    End Sub

End Class
