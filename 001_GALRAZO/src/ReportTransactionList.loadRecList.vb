' Builds a ListView report of vouchers of type 14 from the tran2 table, filtered by series, date
' range, approval state and GST nature, all read from the ReportFilters list. loadRecList first
' runs a count query for distinct vouchers, then runs a row query ordered by date and voucher. It
' walks that query and adds one ListView row per tran2 row, leaving the date and number cells
' blank on each voucher's continuation rows. Debit and credit totals are added into the caller's
' Throw_Total_Footer array by column index, and narration rows from tran1 can be added after each
' voucher. On exit the shared flags AppGlobals.reportAbort and AppGlobals.tmpentercnt are set, and
' ReportReload is set, so a later call with the refresh box checked returns at once.
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' The array parameters and ReportReload are ByRef, so the caller sees changes to ReportReload
    ''' and to the Throw_Total_Footer slots. ReportFilters is read by fixed index: 0 is the series
    ''' name or "--All Series--", 1 and 2 are the from and to dates, 3 is the master1 column used
    ''' for the account name, 4 and 6 are "Y" to add the Mobile No. and GST Nature columns, 5 is a
    ''' GST nature value or "All", 7 is "Y" for narration rows, 8 is "Y" for optional-field columns,
    ''' and 9 controls approval filtering and colouring.
    ''' </summary>
    Public Sub loadRecList(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Configuration, master data and user rights all come from AppGlobals. VocherSeriesConfig
        ' is loaded only when a single series is selected, and it is read later only under that
        ' same condition.
        Dim SeriesConfigService As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim SeriesMaster As GALRAZO.MasterService = AppGlobals.MasterData
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim VocherSeriesConfig As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim ReportRowCount As Long

        ' Returns without touching the list when the refresh box is checked and ReportReload is
        ' already True, which every full run of this method sets further down. It leaves the same
        ' flags as a normal finish: reportAbort and tmpentercnt True, and the progress bar hidden.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the form process pending window messages, so the hidden progress bar
            ' is repainted before the method returns.
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If
        ' TagSeriesGroup is a String initialised from the integer -1, so it holds "-1". If no tag
        ' group row is found below, the series filter later becomes seriescode in (-1).
        Dim TagSeriesGroup As String = -1
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim Rs1 As ADODB.Recordset
            Rs1 = New ADODB.Recordset
            Rs1.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim Act As String
            ' The configured tag group code is concatenated into the SQL. The p1 value of the
            ' first matching master1 row is then placed as it stands inside an IN list in both
            ' report queries, so it must read as one series code or a comma-separated list of
            ' codes.
            Act = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            Rs1 = QueryExecutor.RunSqlQueryReturn(Act, 1)
            If Rs1.RecordCount > 0 Then
                TagSeriesGroup = Rs1.Fields("p1").Value
            End If
        End If

        ' All twenty flags start False, and an OptFld of n turns on the first n of them. For
        ' example, OptFld 3 sets ShowOpt0, ShowOpt1 and ShowOpt2, and later adds three captioned
        ' columns. An OptFld of 0 or of anything outside 1 to 20 leaves every flag False, and so
        ' does "--All Series--", because the config is then never loaded.
        Dim ShowOpt0 As Boolean, ShowOpt1 As Boolean, ShowOpt2 As Boolean, ShowOpt3 As Boolean, ShowOpt4 As Boolean, ShowOpt5 As Boolean, ShowOpt6 As Boolean, ShowOpt7 As Boolean, ShowOpt8 As Boolean, ShowOpt9 As Boolean, ShowOpt10 As Boolean, ShowOpt11 As Boolean, ShowOpt12 As Boolean, ShowOpt13 As Boolean, ShowOpt14 As Boolean, ShowOpt15 As Boolean, ShowOpt16 As Boolean, ShowOpt17 As Boolean, ShowOpt18 As Boolean, ShowOpt19 As Boolean
        If ReportFilters(0) <> "--All Series--" Then
            ' The series name is mapped to its code with MasterSeriesName2Code and that series'
            ' configuration is loaded. The same name-to-code lookup is repeated in both SQL
            ' queries below.
            VocherSeriesConfig = SeriesConfigService.LoadVoucherSeriesConfig(SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 14), "OptionalWindow", 0)
            If VocherSeriesConfig.OptFld = 1 Then
                ShowOpt0 = True
            ElseIf VocherSeriesConfig.OptFld = 2 Then
                ShowOpt0 = True
                ShowOpt1 = True
            ElseIf VocherSeriesConfig.OptFld = 3 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
            ElseIf VocherSeriesConfig.OptFld = 4 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
            ElseIf VocherSeriesConfig.OptFld = 5 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
            ElseIf VocherSeriesConfig.OptFld = 6 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
            ElseIf VocherSeriesConfig.OptFld = 7 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
            ElseIf VocherSeriesConfig.OptFld = 8 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
            ElseIf VocherSeriesConfig.OptFld = 9 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
            ElseIf VocherSeriesConfig.OptFld = 10 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
            ElseIf VocherSeriesConfig.OptFld = 11 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
            ElseIf VocherSeriesConfig.OptFld = 12 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
            ElseIf VocherSeriesConfig.OptFld = 13 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
            ElseIf VocherSeriesConfig.OptFld = 14 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
            ElseIf VocherSeriesConfig.OptFld = 15 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
            ElseIf VocherSeriesConfig.OptFld = 16 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
                ShowOpt15 = True
            ElseIf VocherSeriesConfig.OptFld = 17 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
                ShowOpt15 = True
                ShowOpt16 = True
            ElseIf VocherSeriesConfig.OptFld = 18 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
                ShowOpt15 = True
                ShowOpt16 = True
                ShowOpt17 = True
            ElseIf VocherSeriesConfig.OptFld = 19 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
                ShowOpt15 = True
                ShowOpt16 = True
                ShowOpt17 = True
                ShowOpt18 = True
            ElseIf VocherSeriesConfig.OptFld = 20 Then
                ShowOpt0 = True
                ShowOpt1 = True
                ShowOpt2 = True
                ShowOpt3 = True
                ShowOpt4 = True
                ShowOpt5 = True
                ShowOpt6 = True
                ShowOpt7 = True
                ShowOpt8 = True
                ShowOpt9 = True
                ShowOpt10 = True
                ShowOpt11 = True
                ShowOpt12 = True
                ShowOpt13 = True
                ShowOpt14 = True
                ShowOpt15 = True
                ShowOpt16 = True
                ShowOpt17 = True
                ShowOpt18 = True
                ShowOpt19 = True
            End If
        End If
        ' This is set before any row is added, so the caller's flag is True even if the loop later
        ' exits through reportAbort. The next call with RefreshReport checked then returns at the
        ' top.
        ReportReload = True
        LableHading.Text = "List of Receipt Vouchers"
        ' Items and columns are both rebuilt on every call, because the set of columns depends on
        ' filters 4, 6 and 8 and on the selected series' optional fields.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' The header and footer labels and the footer totals array go to loadReportHeading before
        ' any totals are added here. Lbl_Header4 and Lbl_Header5 are overwritten again below. This
        ' method only adds to Throw_Total_Footer slots and never clears them itself.
        loadReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Tmpamt is the write position in DataLst for the current row. It is reset to 0 per row
        ' and advanced once per cell, so each cell lands at the index of its column.
        Dim Tmpamt As Integer, altr As Integer
        altr = 0
        Tmpamt = 0
        ' The column order here fixes the index of every cell written in the loop. With both
        ' optional columns off, Date is 0, Vch No 1, Account 2, Debit 3, Credit 4 and Short
        ' Narration 5. Each of GST Nature and Mobile No. that is turned on shifts Account and
        ' every later column right by one.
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
        ' With a single series, only the first OptFld optional columns are added, captioned from
        ' that series' configuration. With all series, twenty generic headers Op1 to Op20 are
        ' added instead.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If ShowOpt0 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt1 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt2 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt3 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt4 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt5 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt6 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt7 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt8 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt9 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt10 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt11 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt12 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt13 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt14 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt15 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt16 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt17 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt18 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If ShowOpt19 = True Then
                    MastList.Columns.Add(VocherSeriesConfig.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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
        ' Details view is what makes the columns and subitems appear. FullRowSelect and
        ' MultiSelect let whole rows, and several of them, be selected.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' This holds 71 slots; the widest row uses 28 (eight fixed plus twenty optional). Every
        ' slot is cleared before each row.
        Dim DataLst(70) As String
        ' This runs after every column exists, keyed by "RecList".
        ApplyListColumnSettings("RecList", MastList)

        ' tTotalEntry is the number of distinct vouchers from the count query, and tEntrycode is
        ' the running position of the current voucher; both go into each data row's Tag.
        ' prevvchselected and prevserieselected remember the last voucher and series seen, for the
        ' narration rows added once that voucher ends. As Longs, both start at 0.
        Dim tTotalEntry As Long, tEntrycode As Long, prevvchselected As Long, prevserieselected As Long
        Dim q4 As String, q6 As String
        Dim rsTmp3 As ADODB.Recordset
        Dim rsTmp4 As ADODB.Recordset
        Dim LI As ListViewItem


        tTotalEntry = 0
        tEntrycode = 0
        ' The count query applies the same voucher type, approval, series, date and GST-nature
        ' filters as the row query below. It counts distinct vchcode values through an inner GROUP
        ' BY, so tTotalEntry equals the number of distinct vouchers the row query returns.
        q4 = " select count(vchcode) as entryno from(select vchcode from tran2 where vchtype=" & 14 & " "
        ' A value of "N" keeps only vouchers whose tran1 row meets the v40 and approvalstatus
        ' condition. Any other value adds no approval condition.
        If ReportFilters(9) = "N" Then
            q4 = q4 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 14 & " )  "
        End If

        ' For all series, enabled tag groups limit the rows to the codes in TagSeriesGroup.
        ' Without tag groups, no series condition is added.
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                q4 = q4 & " and seriescode in (" & TagSeriesGroup & ") "
            End If
        Else
            q4 = q4 & " and seriescode = " & SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 14) & "  "
        End If
        ' Both dates are parsed with CDate from the filter strings, converted by FromDate2Str and
        ' concatenated unquoted, so any quoting comes from FromDate2Str's output.
        q4 = q4 & " and dated >= " & FromDate2Str(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FromDate2Str(CDate(ReportFilters(2)), 0, False) & " "

        rsTmp4 = New ADODB.Recordset
        ' Here the GST nature value is passed as a parameter to RunParamQuery, while the row query
        ' embeds it with single quotes doubled; the two conditions must stay alike for the counts
        ' to match. In both branches the GROUP BY and the close of the derived table v have to be
        ' appended last.
        If ReportFilters(5) <> "All" Then
            q4 = q4 & "  and vchcode in (select vchcode from tran1 where t1=?)  group by vchcode ) as v  "
            rsTmp4 = AccountingVoucherUDT.RunParamQuery(q4, New Object() {CStr(ReportFilters(5))})
        Else
            q4 = q4 & "  group by vchcode ) as v  "
            rsTmp4 = QueryExecutor.RunSqlQueryReturn(q4, 1)
        End If
        ' When the count query returns no row, tTotalEntry stays 0.
        If rsTmp4.RecordCount > 0 Then
            tTotalEntry = rsTmp4.Fields("entryno").Value
        End If

        ' Each tran2 row carries its voucher's approval status (tran1.v40) and GST nature
        ' (tran1.t1) through scalar subqueries, which rely on at most one tran1 row per vchcode.
        ' The account name comes from the master1 column named by filter 3, bracketed with any ]
        ' doubled. The mobile number comes from master1.t18 of the srno 1 row.
        q6 = " select * from ( select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,srno, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus,"
        q6 = q6 & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select [" & Replace(CStr(ReportFilters(3)), "]", "]]") & "] from master1 where code=tran2.mastercode1) as AccName ,"
        q6 = q6 & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno"
        q6 = q6 & "  from tran2 where vchtype=14 "
        If ReportFilters(9) = "N" Then
            q6 = q6 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 14 & " )  "
        End If
        If ReportFilters(0) <> "--All Series--" Then
            q6 = q6 & "   and seriescode = " & SeriesMaster.MasterSeriesName2Code(ReportFilters(0), 14) & " "
        Else
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                q6 = q6 & " and seriescode in (" & TagSeriesGroup & ") "
            End If
        End If
        q6 = q6 & " and dated >= " & FromDate2Str(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & FromDate2Str(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(5) <> "All" Then
            q6 = q6 & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') "
        End If
        ' The loop starts a new voucher whenever vchcode differs from the previous row, so a
        ' voucher's rows must come out adjacent. Sorting by vchcode before srno gives that when
        ' those rows share dated and vchno.
        q6 = q6 & " ) as v   order by dated,vchno,vchcode,srno "

        Dim OldRecord As Double
        ' OldRecord is a Double set from the string 99999999999.99. The first row's vchcode
        ' therefore compares unequal, unless it equals that number, and so starts a new voucher.
        OldRecord = "99999999999.99"
        rsTmp3 = New ADODB.Recordset
        rsTmp3 = QueryExecutor.RunSqlQueryReturn(q6, 1)
        ' The header shows the series name exactly as chosen, including "--All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
            Lbl_Header5.Text = "From : " & Date2StrAD(CDate(ReportFilters(1))) & " To : " & Date2StrAD(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' ReportRowCount starts at 1, so row n of N sets the bar to n/N*100. With 4 rows, for
        ' example, it shows 25, 50, 75 and 100.
        ReportRowCount = 1

        Do Until rsTmp3.EOF
            ' An exit here also skips the trailing narration rows and every flag and progress-bar
            ' update at the end of the method.
            If AppGlobals.reportAbort Then Exit Sub
            PrgressBar.Value = CInt((ReportRowCount / rsTmp3.RecordCount) * 100)
            ReportRowCount = ReportRowCount + 1
            ' The whole array is cleared because ListViewItem takes every slot. Otherwise a row
            ' that writes fewer cells, such as one with no vchotherinfo row, would carry over the
            ' previous row's values.
            For ClrIdx As Integer = 0 To DataLst.Length - 1
                DataLst(ClrIdx) = ""
            Next

            Tmpamt = 0
            ' A change of vchcode starts a new voucher. tEntrycode advances, the previous
            ' voucher's narration rows are added first when filter 7 is "Y", and the date, number,
            ' GST nature and mobile cells are filled. On continuation rows those cells stay blank,
            ' so only each voucher's first row shows them.
            If OldRecord <> rsTmp3.Fields("vchcode").Value Then
                tEntrycode = tEntrycode + 1
                ' Narration rows belong to the voucher that just ended and are added before this
                ' voucher's first row. On the very first row prevvchselected still holds 0, so the
                ' lookup runs for vchcode 0.
                If ReportFilters(7) = "Y" And prevvchselected >= 0 Then
                    Dim rsTmpNR As New ADODB.Recordset, Nq As String
                    Nq = "select narration1 from tran1 "
                    Nq = Nq & " where  vchcode=" & prevvchselected
                    rsTmpNR = QueryExecutor.RunSqlQueryReturn(Nq, 1)
                    Dim tmpsort1 As Long
                    tmpsort1 = 0
                    Do While Not rsTmpNR.EOF
                        ' Only the first eight slots are reset here. The full clear at the top of
                        ' the row has already blanked the rest, and a narration row writes a
                        ' single slot within these eight.
                        DataLst(0) = ""
                        DataLst(1) = ""
                        DataLst(2) = ""
                        DataLst(3) = ""
                        DataLst(4) = ""
                        DataLst(5) = ""
                        DataLst(6) = ""
                        DataLst(7) = ""
                        If Len(Trim(rsTmpNR.Fields("narration1").Value)) > 0 Then
                            ' The narration goes into the Account column: index 2, plus one for
                            ' GST Nature and one for Mobile No. For example, it is 4 when both of
                            ' those columns are shown.
                            tmpsort1 = 2
                            If ReportFilters(6) = "Y" Then tmpsort1 = tmpsort1 + 1
                            If ReportFilters(4) = "Y" Then tmpsort1 = tmpsort1 + 1

                            DataLst(tmpsort1) = rsTmpNR.Fields("narration1").Value
                            LI = New ListViewItem(DataLst)
                            ' Narration rows get a two-part Tag, vchcode;seriescode, which is
                            ' shorter than the five-field Tag of data rows.
                            LI.Tag = prevvchselected & ";" & prevserieselected
                            MastList.Items.Add(LI)
                        End If
                        rsTmpNR.MoveNext()
                    Loop
                    ' narration2 is placed the same way, in the Account column, as separate rows
                    ' after any narration1 rows.
                    Nq = "select narration2 from tran1 "
                    Nq = Nq & " where  vchcode=" & prevvchselected
                    Dim tmpsort2 As Long
                    tmpsort2 = 0
                    rsTmpNR = New ADODB.Recordset
                    rsTmpNR = QueryExecutor.RunSqlQueryReturn(Nq, 1)
                    Do While Not rsTmpNR.EOF
                        DataLst(0) = ""
                        DataLst(1) = ""
                        DataLst(2) = ""
                        DataLst(3) = ""
                        DataLst(4) = ""
                        DataLst(5) = ""
                        DataLst(6) = ""
                        DataLst(7) = ""
                        If Len(Trim(rsTmpNR.Fields("narration2").Value)) > 0 Then
                            tmpsort2 = 2
                            If ReportFilters(6) = "Y" Then tmpsort2 = tmpsort2 + 1
                            If ReportFilters(4) = "Y" Then tmpsort2 = tmpsort2 + 1

                            DataLst(tmpsort2) = rsTmpNR.Fields("narration2").Value

                            LI = New ListViewItem(DataLst)
                            LI.Tag = prevvchselected & ";" & prevserieselected
                            MastList.Items.Add(LI)
                        End If
                        rsTmpNR.MoveNext()
                    Loop
                End If
                altr = 0
                If AppGlobals.Comp_CompanyDateType = CompanyDateType_AD Then
                    ' Tmpamt was reset to 0 above, so the date always goes in slot 0.
                    DataLst(Tmpamt) = Date2StrAD(CDate(rsTmp3.Fields("dated").Value))
                Else
                    DataLst(Tmpamt) = Format(rsTmp3.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Tmpamt = Tmpamt + 1
                DataLst(Tmpamt) = Trim(rsTmp3.Fields("vchno").Value)
                Tmpamt = Tmpamt + 1
                If ReportFilters(6) = "Y" Then
                    DataLst(Tmpamt) = rsTmp3.Fields("gstNature").Value
                    Tmpamt = Tmpamt + 1
                End If
                If ReportFilters(4) = "Y" Then
                    ' A null mobile number leaves the slot blank, but the position still advances,
                    ' so Account stays under its own column.
                    If Not IsDBNull(rsTmp3.Fields("mobileno").Value) Then DataLst(Tmpamt) = rsTmp3.Fields("mobileno").Value
                    Tmpamt = Tmpamt + 1
                End If
            Else
                altr = 1
                DataLst(Tmpamt) = ""
                Tmpamt = Tmpamt + 1
                DataLst(Tmpamt) = ""
                Tmpamt = Tmpamt + 1
                If ReportFilters(6) = "Y" Then
                    DataLst(Tmpamt) = ""
                    Tmpamt = Tmpamt + 1
                End If
                If ReportFilters(4) = "Y" Then
                    DataLst(Tmpamt) = ""
                    Tmpamt = Tmpamt + 1
                End If
            End If

            ' These are recorded only after the narration check above, so narration rows always
            ' refer to the voucher before the current one.
            prevserieselected = rsTmp3.Fields("seriescode").Value
            prevvchselected = rsTmp3.Fields("vchcode").Value
            OldRecord = rsTmp3.Fields("vchcode").Value

            ' A null account name still takes its slot, keeping Debit and Credit aligned.
            If Not IsDBNull(rsTmp3.Fields("AccName").Value) Then
                DataLst(Tmpamt) = rsTmp3.Fields("AccName").Value
                Tmpamt = Tmpamt + 1
            Else
                DataLst(Tmpamt) = ""
                Tmpamt = Tmpamt + 1
            End If

            ' A zero or positive amount is a credit: the Debit cell is left blank and the
            ' formatted amount goes in the Credit cell. A negative amount is shown as its absolute
            ' value in the Debit cell, with Credit blank.
            If rsTmp3.Fields("Amount").Value >= 0 Then
                DataLst(Tmpamt) = ""
                Tmpamt = Tmpamt + 1
                DataLst(Tmpamt) = CurrFormat(rsTmp3.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' Throw_Total_Footer is indexed by column position, so the total lands under the
                ' Credit column. An empty slot is first set to 0 so that CDbl can parse it. The
                ' running total is stored back as a string formatted to 2 places and parsed again
                ' on the next row, so credits of 100 and 50.5 leave 150.5 in that slot.
                If Len(Trim(Throw_Total_Footer(Tmpamt))) = 0 Then
                    Throw_Total_Footer(Tmpamt) = 0
                End If
                Throw_Total_Footer(Tmpamt) = CurrFormat(CDbl(Throw_Total_Footer(Tmpamt)) + CDbl(rsTmp3.Fields("Amount").Value), 2)

                Tmpamt = Tmpamt + 1
            ElseIf rsTmp3.Fields("Amount").Value < 0 Then
                ' For example, an amount of -250 puts 250 in the Debit cell, adds 250 to the Debit
                ' column's footer slot, and leaves Credit blank.
                DataLst(Tmpamt) = CurrFormat(rsTmp3.Fields("Amount").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Tmpamt))) = 0 Then
                    Throw_Total_Footer(Tmpamt) = 0
                End If
                Throw_Total_Footer(Tmpamt) = CurrFormat(CDbl(Throw_Total_Footer(Tmpamt)) + CDbl(rsTmp3.Fields("Amount").Value * -1), 2)

                Tmpamt = Tmpamt + 1
                DataLst(Tmpamt) = ""
                Tmpamt = Tmpamt + 1
            End If
            ' tran2.t1 fills the Short Narration column.
            DataLst(Tmpamt) = rsTmp3.Fields("t1").Value
            Tmpamt = Tmpamt + 1
            ' One vchotherinfo query runs per data row. Its op1 to op20 values go into the twenty
            ' slots after Short Narration whatever OptFld is, and in Details view only those with
            ' a matching column are displayed. When the voucher has no vchotherinfo row, those
            ' slots stay blank from the clear above.
            If ReportFilters(8) = "Y" Then
                Dim qy As String
                qy = "select * from vchotherinfo where vchcode=" & rsTmp3.Fields("vchcode").Value & ""
                Dim rsOptInfo As New ADODB.Recordset
                rsOptInfo = QueryExecutor.RunSqlQueryReturn(qy, 1)
                If rsOptInfo.RecordCount > 0 Then
                    DataLst(Tmpamt) = rsOptInfo.Fields("op1").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op2").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op3").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op4").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op5").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op6").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op7").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op8").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op9").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op10").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op11").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op12").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op13").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op14").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op15").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op16").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op17").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op18").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op19").Value
                    Tmpamt = Tmpamt + 1
                    DataLst(Tmpamt) = rsOptInfo.Fields("op20").Value
                    Tmpamt = Tmpamt + 1
                End If

            End If
            LI = New ListViewItem(DataLst)
            ' The Tag is vchcode;seriescode;14;position;total;. For example, the second of 40
            ' vouchers, with vchcode 1203 in series 5, gets "1203;5;14;2;40;".
            LI.Tag = rsTmp3.Fields("vchcode").Value & ";" & rsTmp3.Fields("seriescode").Value & ";" & 14 & ";" & tEntrycode & ";" & tTotalEntry & ";"
            ' Unapproved rows are coloured only when filter 9 is "Y". With "N" the approval
            ' condition has already filtered the rows.
            If ReportFilters(9) = "Y" And rsTmp3.Fields("approvalstatus").Value = 0 Then LI.ForeColor = Color.Maroon
            MastList.Items.Add(LI)
            rsTmp3.MoveNext()
        Loop
        ' The last voucher has no later vchcode change, so its narration rows are added here,
        ' after the loop. When the row query returned nothing, prevvchselected is still 0 and the
        ' lookup runs for vchcode 0.
        If ReportFilters(7) = "Y" And prevvchselected >= 0 Then
            Dim rsTmpNR As ADODB.Recordset, Nq As String
            For ClrIdx As Integer = 0 To DataLst.Length - 1
                DataLst(ClrIdx) = ""
            Next
            Nq = "select narration1 from tran1 "
            Nq = Nq & " where  vchcode=" & prevvchselected
            Dim tmpsort1 As Long
            tmpsort1 = 0
            rsTmpNR = New ADODB.Recordset
            rsTmpNR = QueryExecutor.RunSqlQueryReturn(Nq, 1)
            Do While Not rsTmpNR.EOF
                DataLst(0) = ""
                DataLst(1) = ""
                DataLst(2) = ""
                DataLst(3) = ""
                DataLst(4) = ""
                DataLst(5) = ""
                DataLst(6) = ""
                DataLst(7) = ""
                If Len(Trim(rsTmpNR.Fields("narration1").Value)) > 0 Then
                    tmpsort1 = 2
                    If ReportFilters(6) = "Y" Then tmpsort1 = tmpsort1 + 1
                    If ReportFilters(4) = "Y" Then tmpsort1 = tmpsort1 + 1

                    DataLst(tmpsort1) = rsTmpNR.Fields("narration1").Value
                    LI = New ListViewItem(DataLst)
                    LI.Tag = prevvchselected & ";" & prevserieselected
                    MastList.Items.Add(LI)
                End If
                rsTmpNR.MoveNext()
            Loop
            Nq = "select narration2 from tran1 "
            Nq = Nq & " where  vchcode=" & prevvchselected
            Dim tmpsort2 As Long
            tmpsort2 = 0
            rsTmpNR = New ADODB.Recordset
            rsTmpNR = QueryExecutor.RunSqlQueryReturn(Nq, 1)
            Do While Not rsTmpNR.EOF
                DataLst(0) = ""
                DataLst(1) = ""
                DataLst(2) = ""
                DataLst(3) = ""
                DataLst(4) = ""
                DataLst(5) = ""
                DataLst(6) = ""
                DataLst(7) = ""
                If Len(Trim(rsTmpNR.Fields("narration2").Value)) > 0 Then
                    tmpsort2 = 2
                    If ReportFilters(6) = "Y" Then tmpsort2 = tmpsort2 + 1
                    If ReportFilters(4) = "Y" Then tmpsort2 = tmpsort2 + 1

                    DataLst(tmpsort2) = rsTmpNR.Fields("narration2").Value

                    LI = New ListViewItem(DataLst)
                    LI.Tag = prevvchselected & ";" & prevserieselected
                    MastList.Items.Add(LI)
                End If
                rsTmpNR.MoveNext()
            Loop
        End If
        AppGlobals.tmpentercnt = True
        ' This leaves reportAbort True, and the row loop exits as soon as it sees that. The caller
        ' must reset AppGlobals.reportAbort to False before the next call, or the loop ends before
        ' adding any row. The early return at the top leaves the same state.
        AppGlobals.reportAbort = True
        ' The bar is hidden only on a normal finish or on the refresh return at the top. An exit
        ' from inside the row loop leaves it as it was.
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub


End Class
