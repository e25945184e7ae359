' Fills a ListView with a payment voucher list. Each tran2 line of a voucher becomes one row, blue
' narration rows are added, optional-field values can be shown, and running column totals go into
' the footer array. The single method first handles a refresh request and works out how many
' optional-field columns the chosen series has. It then rebuilds the columns from the Y/N flags in
' ReportFilters, counts the matching vouchers, runs one ordered query and walks it row by row. A
' running index ts places each value in lvarray so that it lines up with the columns added
' earlier, and the same index picks the footer total slot. AppGlobals.reportAbort is shared with
' the caller: the row loop stops when it is True, and the method leaves it True when it returns.
Option Strict Off
Option Explicit On
Imports ADODB
Imports VB = Microsoft.VisualBasic
Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, and 3 is the master1 column that supplies the account name. 4 is the
    ''' mobile column flag, 5 the GST nature or "All", 6 the GST nature column flag, 7 the narration
    ''' rows flag and 8 the optional fields flag. 9 is the approval flag: "Y" shows the approval
    ''' mark and "N" narrows the vouchers. Throw_Total_Footer is indexed by the same column
    ''' positions as each row, so it needs a slot at every amount column position.
    ''' </summary>
    Public Sub PaymentAdvice(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster As String(), ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean, ByRef ReportID As String)
        ' These locals are shorter handles on AppGlobals settings. ARLNTotalId supplies the
        ' currency decimal places used by every FormatAmount call below.
        Dim SeriesConfigLoader As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim CompanySetup As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim ARLNTotalId As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared with AppGlobals.Comp_CompanyDateType to choose between FormatDateInternational
        ' and the fixed dd-MM-yyyy pattern, both for the header dates and for each row's date.
        Const DateType_International As String = CompanyDateTypeAD
        Dim VoucherSeriesSetup As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' Set to 1 before the loop and raised once per row read, it drives the progress bar value.
        Dim ReportRowCount As Long

        ' If the refresh box is checked and ReportReload is already True, this call does not
        ' rebuild the list. It only raises the abort and done flags and hides the progress bar.
        ' DoEvents lets pending window messages run before returning.
        If RefreshReport.Checked And ReportReload = True Then 'refresh click
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Declared as String but assigned -1, which Option Strict Off turns into the text "-1". It
        ' keeps that value when tag series grouping is off or the lookup below finds no row.
        ' Because it is pasted into an "in (...)" list, an empty lookup yields "seriescode in
        ' (-1)".
        Dim tmpSeriesGroupcode As String = -1
        Dim TmpOptionalWindow As Boolean, op2win As Boolean, op3win As Boolean, op4win As Boolean, op5win As Boolean, Op6win As Boolean, op7win As Boolean, op8win As Boolean, op9win As Boolean, op10win As Boolean, Op11win As Boolean, op12win As Boolean, op13win As Boolean, op14win As Boolean, op15win As Boolean, op16win As Boolean, op17win As Boolean, op18win As Boolean, op19win As Boolean, op20win As Boolean

        ' When tag series grouping is enabled, p1 is read from the master1 row with mastertype 51
        ' whose code is the configured group. Its text is placed as it stands inside the
        ' seriescode IN list of both queries when "--All Series--" is chosen.
        If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim mrs As Recordset = New Recordset
            mrs.CursorLocation = CursorLocationEnum.adUseClient
            Dim xstring As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySetup.GeneralDetails.TagSeriesGroup & " "
            mrs = QueryExecutor.RunSqlQueryReturn(xstring, 1)
            If mrs.RecordCount > 0 Then
                tmpSeriesGroupcode = mrs.Fields("p1").Value
            End If
        End If


        ' Only a named series has one voucher series config to read captions from. With "--All
        ' Series--" every flag below stays False, and generic Op1 to Op20 columns are used
        ' instead.
        If ReportFilters.Item(0) <> "--All Series--" Then

            ' The series name is turned into its code with type 19. The loaded config supplies
            ' OptFld, which selects how many caption columns to add, and the captions in
            ' udtMasterOptionalFld.
            VoucherSeriesSetup = SeriesConfigLoader.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters.Item(0), 19), "OptionalWindow", 0)

            ' OptFld N switches on the first N flags, in order. For example, OptFld = 3 sets
            ' TmpOptionalWindow, op2win and op3win, so the captions of udtMasterOptionalFld(0) to
            ' (2) become three columns later. A value outside 1 to 20 leaves every flag False and
            ' adds no caption column.
            If VoucherSeriesSetup.OptFld = 1 Then
                TmpOptionalWindow = True
            ElseIf VoucherSeriesSetup.OptFld = 2 Then
                TmpOptionalWindow = True
                op2win = True
            ElseIf VoucherSeriesSetup.OptFld = 3 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
            ElseIf VoucherSeriesSetup.OptFld = 4 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
            ElseIf VoucherSeriesSetup.OptFld = 5 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
            ElseIf VoucherSeriesSetup.OptFld = 6 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
            ElseIf VoucherSeriesSetup.OptFld = 7 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
            ElseIf VoucherSeriesSetup.OptFld = 8 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
            ElseIf VoucherSeriesSetup.OptFld = 9 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
            ElseIf VoucherSeriesSetup.OptFld = 10 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
            ElseIf VoucherSeriesSetup.OptFld = 11 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
            ElseIf VoucherSeriesSetup.OptFld = 12 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
            ElseIf VoucherSeriesSetup.OptFld = 13 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
            ElseIf VoucherSeriesSetup.OptFld = 14 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
            ElseIf VoucherSeriesSetup.OptFld = 15 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
            ElseIf VoucherSeriesSetup.OptFld = 16 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
                op16win = True
            ElseIf VoucherSeriesSetup.OptFld = 17 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
                op16win = True
                op17win = True
            ElseIf VoucherSeriesSetup.OptFld = 18 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
                op16win = True
                op17win = True
                op18win = True
            ElseIf VoucherSeriesSetup.OptFld = 19 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
                op16win = True
                op17win = True
                op18win = True
                op19win = True
            ElseIf VoucherSeriesSetup.OptFld = 20 Then
                TmpOptionalWindow = True
                op2win = True
                op3win = True
                op4win = True
                op5win = True
                Op6win = True
                op7win = True
                op8win = True
                op9win = True
                op10win = True
                Op11win = True
                op12win = True
                op13win = True
                op14win = True
                op15win = True
                op16win = True
                op17win = True
                op18win = True
                op19win = True
                op20win = True
            End If

        End If
        ' ReportReload is ByRef, so the caller sees True. From now on, a call with the refresh box
        ' checked takes the early exit at the top.
        ReportReload = True

        ' Both items and columns are cleared because the column set depends on the filter flags
        ' and can differ from the previous build.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Called before any amount is added into Throw_Total_Footer, which is passed along with
        ' the header and footer labels.
        Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' Stays empty when all branches are chosen. Otherwise it becomes an " and seriescode in
        ' (...)" clause, appended to both the count query and the row query so that they cover the
        ' same vouchers.
        Dim branchFilter As String = ""

        If AppGlobals.ReportBranchName <> "ALL" Then
            ' "ONE" and "GROUP" differ only in the Boolean passed to BranchSeriesList. Any other
            ' group value adds no branch clause.
            If AppGlobals.ReportBranchGroup = "ONE" Then
                branchFilter = branchFilter & " and seriescode in (" & BranchSeriesList(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                branchFilter = branchFilter & " and seriescode in (" & BranchSeriesList(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        Dim flgtmpcolumn As Integer = 0
        Dim flgcolumn As Integer = 0
        Dim VchTypeFil As Long = 0

        ' Only "paymentreport" selects voucher type 19. Any other ReportID leaves 0, and that
        ' value is then used in both queries and in the row tags.
        If ReportID = "paymentreport" Then
            VchTypeFil = 19
        End If
        LableHading.Text = "List of Payment Voucher"

        ' Columns are added in the same order in which the row loop writes lvarray. That order is
        ' the optional approval mark, Date, Vch No, optional GST Nature and Mobile No., Account,
        ' the amount column(s), Short Narration, then the optional fields. For example, with
        ' approval and GST Nature shown, Account is index 4, Debit 5, Credit 6 and Short Narration
        ' 7. Changing this order means changing the writes in the loop as well.
        If ReportFilters.Item(9) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center) ' approval
        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        If ReportFilters.Item(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters.Item(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        ' Types 17 and 18 get one Total Amount column. Every other type, 19 included, gets
        ' separate Debit and Credit columns, and the loop fills them in the matching branch.
        If VchTypeFil = 17 Or VchTypeFil = 18 Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
        ' With a named series, only the flagged caption columns are added. With all series, twenty
        ' fixed Op1 to Op20 columns are added, since no single series supplies captions.
        If ReportFilters.Item(8) = "Y" Then   ' - optinal feilds
            If ReportFilters.Item(0) <> "--All Series--" Then
                If TmpOptionalWindow = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If op2win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If op3win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If op4win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If op5win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op6win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If op7win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If op8win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If op9win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If op10win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op11win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If op12win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If op13win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If op14win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If op15win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If op16win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If op17win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If op18win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If op19win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If op20win = True Then
                    MastList.Columns.Add(VoucherSeriesSetup.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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

        Call EnableColumnSorting(MastList) 'Sorting
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' One buffer of 71 slots is reused for every row. The widest layout needs 29 columns (1 +
        ' 2 + 2 + 1 + 2 + 1 + 20), so the running index stays well inside it.
        Dim lvarray(70) As String
        ' Entrycount is the number of distinct vouchers found by the count query, and TempEntryCnt
        ' is the running ordinal of the current voucher. Both go into each row's Tag.
        Dim Entrycount As Long = 0
        Dim TempEntryCnt As Long = 0

        Dim entercnt As Recordset = New Recordset
        ' The inner select groups tran2 lines by vchcode, so the outer count gives vouchers, not
        ' lines. Each filter added to this query is repeated in the row query below, so the count
        ' matches the vouchers listed.
        Dim enterQuery As String = " select count(vchcode) as entryno from(select vchcode from tran2 where vchtype=" & VchTypeFil & " " & branchFilter
        ' With "N", only vouchers whose tran1 row has v40 <> 0 or approvalstatus = 0 are counted.
        ' The row query applies the same clause.
        If ReportFilters.Item(9) = "N" Then
            enterQuery = enterQuery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & VchTypeFil & " )  "
        End If
        If ReportFilters.Item(0) = "--All Series--" Then
            If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
                enterQuery = enterQuery & " and seriescode in (" & tmpSeriesGroupcode & ") "
            End If
        Else
            enterQuery = enterQuery & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), VchTypeFil) & "  "
        End If
        ' Both ends of the date range are included. Each filter text is converted with CDate
        ' before SqlDateValue formats it for the query.
        enterQuery = enterQuery + " and dated >= " & SqlDateValue(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlDateValue(CDate(ReportFilters.Item(2)), 0, False) & " "
        Dim GstNature As Object() = {}
        ' The GST nature is bound through the ? placeholder and passed to RunParamQuery in
        ' GstNature. With "All" the array stays empty and there is no placeholder to fill.
        If Not ReportFilters.Item(5) = "All" Then
            enterQuery = enterQuery & "  and vchcode in (select vchcode from tran1 where t1=?) "
            GstNature = {CStr(ReportFilters.Item(5))}
        End If
        enterQuery = enterQuery & "  group by vchcode ) as v  "

        entercnt = AccountingVoucherUDT.RunParamQuery(enterQuery, GstNature)

        ' Entrycount stays 0 when the count returns no row.
        If entercnt.RecordCount > 0 Then
            Entrycount = entercnt.Fields("entryno").Value
        End If

        Dim SqlQuery As String

        ' Returns one row per tran2 line, with per-line subqueries for the tran1 v40 value (as
        ' approvalstatus), the tran1 GST nature, the account name and the mobile number. The
        ' amount comes from v3, and the line's own t1 feeds the Short Narration column.
        SqlQuery = " select * from ( select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,srno, (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus,"
        ' The account name column comes from ReportFilters(3). It is wrapped in brackets with any
        ' "]" doubled, so the whole text is read as one column name.
        SqlQuery = SqlQuery & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select [" & Replace(CStr(ReportFilters(3)), "]", "]]") & "] from master1 where code=tran2.mastercode1) as AccName ,"
        ' The mobile number is t18 of the account's master1 row with srno = 1. It can be NULL,
        ' which the loop turns into an empty cell.
        SqlQuery = SqlQuery & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno"
        SqlQuery = SqlQuery & "  from tran2 where vchtype= " & VchTypeFil & branchFilter

        If ReportFilters.Item(9) = "N" Then
            SqlQuery = SqlQuery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & VchTypeFil & " )  "
        End If
        If ReportFilters.Item(0) <> "--All Series--" Then
            SqlQuery = SqlQuery & "   and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters.Item(0), VchTypeFil) & " "
        Else
            If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlQuery = SqlQuery & " and seriescode in (" & tmpSeriesGroupcode & ") "
            End If
        End If
        SqlQuery = SqlQuery & " and dated >= " & SqlDateValue(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & SqlDateValue(CDate(ReportFilters.Item(2)), 0, False) & " "

        ' Here the GST nature is written into the text with single quotes doubled, instead of
        ' bound as in the count query. Both filter on the same tran1.t1 value.
        If Not ReportFilters.Item(5) = "All" Then
            SqlQuery = SqlQuery & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "') "
        End If
        ' Ordering by date, voucher number, vchcode and srno keeps every line of a voucher
        ' together. The Lastcode comparison in the loop relies on this to tell a voucher's first
        ' line from its later lines.
        SqlQuery = SqlQuery & " ) as v   order by dated,vchno,vchcode,srno "

        ' The first row's vchcode is compared with this starting value, so that row counts as the
        ' start of a new voucher unless a vchcode equals 99999999999.99. Option Strict Off
        ' converts the string to Double.
        Dim Lastcode As Double = "99999999999.99"
        Dim Seriescode As Long
        Dim ts As Double
        Dim masterrsv As Recordset = New Recordset
        masterrsv = QueryExecutor.RunSqlQueryReturn(SqlQuery, 1)

        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)
        ' Header dates follow the company date type, the same choice made for each row's Date
        ' cell.
        If AppGlobals.Comp_CompanyDateType = DateType_International Then
            Lbl_Header5.Text = "From : " & FormatDateInternational(CDate(ReportFilters(1))) & " To : " & FormatDateInternational(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' The legend matches the "*" written into the approval column and the maroon colour given
        ' to unapproved rows.
        If ReportFilters.Item(9) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers "
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        ' Both the abort exit in the loop and the normal end call EndUpdate, pairing with this
        ' call.
        MastList.BeginUpdate()
        ' Holds the vchcode of the previous row. It is set only after the new-voucher check, so
        ' inside that check it still names the voucher whose narration rows are due.
        Dim tmpcode As Long

        ReportRowCount = 1
        While (masterrsv.EOF <> True)

            ' The flag is checked at the start of each row. If it is already True on entry, the
            ' loop ends before adding any row. Because this method sets it True at its other
            ' exits, the caller has to clear it before a build.
            If AppGlobals.reportAbort Then
                MastList.EndUpdate()
                PrgressBar.Visible = False
                Exit Sub
            End If

            ' Progress is the share of rows read so far. For example, with 4 rows the first pass
            ' sets 25 and the last sets 100. The loop is not entered when the query returns no
            ' rows, so RecordCount is not 0 here.
            PrgressBar.Value = (ReportRowCount / masterrsv.RecordCount) * 100

            ReportRowCount = ReportRowCount + 1
            ' Every slot is blanked here, so a row shows only the values it writes.
            lvarray(0) = ""
            lvarray(1) = ""
            lvarray(2) = ""
            lvarray(3) = ""
            lvarray(4) = ""
            lvarray(5) = ""
            lvarray(6) = ""
            lvarray(7) = ""
            For ClearIndex As Integer = 8 To UBound(lvarray)
                lvarray(ClearIndex) = ""
            Next
            ts = 0
            ' A vchcode different from the previous row's marks the first line of a new voucher.
            ' For that line the ordinal grows, the previous voucher's narration rows are emitted,
            ' and Date, Vch No, GST nature and mobile are filled. Later lines of the same voucher
            ' take the Else branch.
            If Not Lastcode = masterrsv.Fields("vchcode").Value Then
                TempEntryCnt = TempEntryCnt + 1


                ' A voucher's narration rows are written just before the next voucher's first
                ' line. The last voucher's narration rows are written after the loop.
                If ReportFilters.Item(7) = "Y" And tmpcode >= 0 Then    'narration print

                    ' Each non-blank narration1 and narration2 of the voucher's tran1 row becomes
                    ' a separate blue row. These rows carry a Tag of only "vchcode;seriescode",
                    ' without the "paymentadvice" prefix used by voucher lines.
                    Dim narirs As Recordset = New Recordset
                    Dim tmpQuery As String = "select narration1 from tran1 "
                    tmpQuery = tmpQuery & " where  vchcode=" & tmpcode
                    narirs = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                    Dim tmpnewstart As Long = 0
                    While narirs.EOF <> True
                        ' Only slots 0 to 7 are cleared here. The narration index computed below
                        ' is at most 2 + 1 + 1 + 1 = 5, so it always falls in that range.
                        lvarray(0) = ""
                        lvarray(1) = ""
                        lvarray(2) = ""
                        lvarray(3) = ""
                        lvarray(4) = ""
                        lvarray(5) = ""
                        lvarray(6) = ""
                        lvarray(7) = ""
                        If Len(Trim(narirs.Fields("narration1").Value)) > 0 Then
                            ' The narration goes at index 2, plus one for each of the approval,
                            ' GST Nature and Mobile No. columns that are shown. For example, with
                            ' only GST Nature and Mobile No. shown it lands at index 4.
                            tmpnewstart = 2
                            If ReportFilters.Item(9) = "Y" Then
                                tmpnewstart = tmpnewstart + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                tmpnewstart = tmpnewstart + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                tmpnewstart = tmpnewstart + 1
                            End If
                            ' This index is the Account column, so the narration text appears
                            ' under Account. The voucher row that follows always writes that slot,
                            ' so the narration text does not carry into it.
                            lvarray(tmpnewstart) = narirs.Fields("narration1").Value
                            DrennLevel(MastList, lvarray, masterrsv.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Dim lvitem As New ListViewItem(lvarray)
                            lvitem.ForeColor = Color.Blue
                            ' Seriescode, like tmpcode, still holds the previous voucher's value
                            ' at this point.
                            lvitem.Tag = tmpcode & ";" & Seriescode
                            MastList.Items.Add(lvitem)
                        End If
                        narirs.MoveNext()
                    End While


                    ' The same steps run for narration2, so narration1 rows come before narration2
                    ' rows for the same voucher.
                    tmpQuery = "select narration2 from tran1 "
                    tmpQuery = tmpQuery & " where  vchcode=" & tmpcode
                    narirs = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
                    Dim tmpnewstart1 As Long = 0
                    While narirs.EOF <> True
                        lvarray(0) = ""
                        lvarray(1) = ""
                        lvarray(2) = ""
                        lvarray(3) = ""
                        lvarray(4) = ""
                        lvarray(5) = ""
                        lvarray(6) = ""
                        lvarray(7) = ""
                        If Len(Trim(narirs.Fields("narration2").Value)) > 0 Then
                            tmpnewstart1 = 2
                            If ReportFilters.Item(9) = "Y" Then
                                tmpnewstart1 = tmpnewstart1 + 1
                            End If
                            If ReportFilters.Item(6) = "Y" Then
                                tmpnewstart1 = tmpnewstart1 + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then
                                tmpnewstart1 = tmpnewstart1 + 1
                            End If
                            lvarray(tmpnewstart1) = narirs.Fields("narration2").Value
                            DrennLevel(MastList, lvarray, masterrsv.Fields("Vchcode").Value, 1, 1, 1, 0)

                            Dim lvitem As New ListViewItem(lvarray)
                            lvitem.ForeColor = Color.Blue
                            lvitem.Tag = tmpcode & ";" & Seriescode
                            MastList.Items.Add(lvitem)
                        End If
                        narirs.MoveNext()
                    End While

                End If

                flgtmpcolumn = 0
                ' The approval slot is used whenever its column is shown, but it is marked "*"
                ' only when approvalstatus is 0. That keeps later values in their column
                ' positions.
                If ReportFilters.Item(9) = "Y" Then
                    If masterrsv.Fields("approvalstatus").Value = 0 Then
                        lvarray(ts) = "*"
                    End If
                    ts = ts + 1
                End If
                If AppGlobals.Comp_CompanyDateType = DateType_International Then
                    lvarray(ts) = FormatDateInternational(masterrsv.Fields("dated").Value)
                Else
                    lvarray(ts) = Format(masterrsv.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ts = ts + 1
                lvarray(ts) = Trim(masterrsv.Fields("vchno").Value)
                ts = ts + 1

                ' GST nature and mobile fill slots only when their columns were added, which keeps
                ' ts in step with the column order.
                If ReportFilters.Item(6) = "Y" Then
                    lvarray(ts) = masterrsv.Fields("gstNature").Value
                    ts = ts + 1
                End If
                If ReportFilters.Item(4) = "Y" Then
                    lvarray(ts) = IIf(IsDBNull(masterrsv.Fields("mobileno").Value), "", masterrsv.Fields("mobileno").Value)
                    ts = ts + 1
                End If

            Else
                ' A later line of the same voucher leaves Date, Vch No, GST nature and mobile
                ' blank. It still moves ts past each shown column, so its account and amount land
                ' in the same columns as the first line.
                flgtmpcolumn = 1

                If ReportFilters.Item(9) = "Y" Then
                    If masterrsv.Fields("approvalstatus").Value = 0 Then
                        lvarray(ts) = "*"
                    End If
                    ts = ts + 1
                End If

                lvarray(ts) = "" : ts = ts + 1
                lvarray(ts) = "" : ts = ts + 1
                If ReportFilters.Item(6) = "Y" Then
                    lvarray(ts) = "" : ts = ts + 1
                End If
                If ReportFilters.Item(4) = "Y" Then
                    lvarray(ts) = "" : ts = ts + 1
                End If
            End If

            ' These are recorded after the new-voucher check, so the narration block, run when the
            ' next voucher starts, still sees this voucher's codes.
            Seriescode = masterrsv.Fields("seriescode").Value
            tmpcode = masterrsv.Fields("vchcode").Value

            Lastcode = masterrsv.Fields("vchcode").Value

            If Not IsDBNull(masterrsv.Fields("AccName").Value) Then
                lvarray(ts) = masterrsv.Fields("AccName").Value : ts = ts + 1
            Else
                lvarray(ts) = "" : ts = ts + 1
            End If
            ' For types 17 and 18, the single Total Amount column gets the amount, negated for 17.
            ' The same value is added into the footer slot at that index.
            If VchTypeFil = 17 Then
                lvarray(ts) = FormatAmount(masterrsv.Fields("Amount").Value * -1, ARLNTotalId.CurrencyDecimalPlace)
                ' A blank footer slot is first set to 0. The running total is then kept as a
                ' formatted string, which Option Strict Off turns back into a number on the next
                ' addition. For example, with two decimal places, a slot holding "500.00" plus 250
                ' becomes "750.00".
                If Len(Trim(Throw_Total_Footer(ts))) = 0 Then
                    Throw_Total_Footer(ts) = 0
                End If
                Throw_Total_Footer(ts) = FormatAmount(Throw_Total_Footer(ts) + CDbl(masterrsv.Fields("Amount").Value * -1), ARLNTotalId.CurrencyDecimalPlace)
                ts = ts + 1
            ElseIf VchTypeFil = 18 Then
                lvarray(ts) = FormatAmount(masterrsv.Fields("Amount").Value, ARLNTotalId.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ts))) = 0 Then
                    Throw_Total_Footer(ts) = 0
                End If
                Throw_Total_Footer(ts) = FormatAmount(Throw_Total_Footer(ts) + CDbl(masterrsv.Fields("Amount").Value), ARLNTotalId.CurrencyDecimalPlace)
                ts = ts + 1
            Else
                ' A non-negative amount goes in Credit with Debit left blank. A negative amount is
                ' negated into Debit with Credit left blank. For example, -500 shows 500 under
                ' Debit and adds 500 to the Debit total, while 250 shows under Credit and adds to
                ' the Credit total. Both totals therefore sum positive figures.
                If masterrsv.Fields("Amount").Value >= 0 Then
                    lvarray(ts) = "" : ts = ts + 1
                    lvarray(ts) = FormatAmount(masterrsv.Fields("Amount").Value, ARLNTotalId.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ts))) = 0 Then
                        Throw_Total_Footer(ts) = 0
                    End If
                    Throw_Total_Footer(ts) = FormatAmount(Throw_Total_Footer(ts) + CDbl(masterrsv.Fields("Amount").Value), ARLNTotalId.CurrencyDecimalPlace)
                    ts = ts + 1
                ElseIf masterrsv.Fields("Amount").Value < 0 Then
                    lvarray(ts) = FormatAmount((masterrsv.Fields("Amount").Value * -1), ARLNTotalId.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ts))) = 0 Then
                        Throw_Total_Footer(ts) = 0
                    End If
                    Throw_Total_Footer(ts) = FormatAmount(Throw_Total_Footer(ts) + CDbl(masterrsv.Fields("Amount").Value * -1), ARLNTotalId.CurrencyDecimalPlace)
                    ts = ts + 1
                    lvarray(ts) = "" : ts = ts + 1
                End If
            End If
            'narration
            lvarray(ts) = masterrsv.Fields("t1").Value
            ts = ts + 1

            ' vchotherinfo is queried by vchcode for every line, and op1 to op20 are written in
            ' order when a row exists. All twenty values are written even when a named series
            ' added fewer caption columns; those beyond the added columns become subitems with no
            ' column to show under. With no vchotherinfo row, the slots stay blank.
            If ReportFilters.Item(8) = "Y" Then   ' optinal feilds
                Dim vchookinfosql As String = "select * from vchotherinfo where vchcode=" & masterrsv.Fields("vchcode").Value & ""
                Dim vchotherinfo As Recordset = New Recordset
                vchotherinfo = QueryExecutor.RunSqlQueryReturn(vchookinfosql, 1)
                If vchotherinfo.RecordCount > 0 Then
                    lvarray(ts) = vchotherinfo.Fields("op1").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op2").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op3").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op4").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op5").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op6").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op7").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op8").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op9").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op10").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op11").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op12").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op13").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op14").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op15").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op16").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op17").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op18").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op19").Value
                    ts = ts + 1
                    lvarray(ts) = vchotherinfo.Fields("op20").Value
                    ts = ts + 1
                End If
            End If
            DrennLevel(MastList, lvarray, masterrsv.Fields("Vchcode").Value, 1, 1, 1, 0)

            Dim lvitem3 As New ListViewItem(lvarray)
            ' The Tag holds, separated by semicolons: "paymentadvice", vchcode, seriescode,
            ' voucher type, this voucher's ordinal and the total voucher count, with a trailing
            ' semicolon. For example, the third of 25 vouchers with code 1042, series 7 and type
            ' 19 gives "paymentadvice;1042;7;19;3;25;".
            lvitem3.Tag = "paymentadvice;" & masterrsv.Fields("vchcode").Value & ";" & masterrsv.Fields("seriescode").Value & ";" & VchTypeFil & ";" & TempEntryCnt & ";" & Entrycount & ";"
            ' Maroon marks unapproved lines only when the approval column is shown, which matches
            ' the footer legend.
            If ReportFilters.Item(9) = "Y" And masterrsv.Fields("approvalstatus").Value = 0 Then
                lvitem3.ForeColor = Color.Maroon
            End If

            MastList.Items.Add(lvitem3)
            ' Array.Clear sets every slot to Nothing, and the next pass sets them back to ""
            ' before writing.
            Array.Clear(lvarray, 0, lvarray.Length)

            masterrsv.MoveNext()
        End While

        ' Emits the narration rows of the last voucher, which the block inside the loop never
        ' reaches because no later voucher follows it. Here DrennLevel is given tmpcode, since no
        ' current row exists once the loop has ended.
        If ReportFilters.Item(7) = "Y" And tmpcode >= 0 Then    'narration print

            Dim narirs As Recordset = New Recordset
            Dim tmpQuery As String = "select narration1 from tran1 "
            tmpQuery = tmpQuery & " where  vchcode=" & tmpcode
            narirs = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
            Dim tmpnewstart As Long = 0
            While narirs.EOF <> True
                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""
                lvarray(5) = ""
                lvarray(6) = ""
                lvarray(7) = ""
                If Len(Trim(narirs.Fields("narration1").Value)) > 0 Then
                    ' This uses the same index rule as in the loop: 2, plus one each for the
                    ' approval, GST nature and mobile columns.
                    tmpnewstart = 2
                    If ReportFilters.Item(9) = "Y" Then
                        tmpnewstart = tmpnewstart + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        tmpnewstart = tmpnewstart + 1
                    End If
                    If ReportFilters.Item(4) = "Y" Then
                        tmpnewstart = tmpnewstart + 1
                    End If
                    lvarray(tmpnewstart) = narirs.Fields("narration1").Value
                    DrennLevel(MastList, lvarray, tmpcode, 1, 1, 1, 0)

                    Dim lvitem As New ListViewItem(lvarray)
                    lvitem.ForeColor = Color.Blue
                    lvitem.Tag = tmpcode & ";" & Seriescode
                    MastList.Items.Add(lvitem)
                End If
                narirs.MoveNext()
            End While

            tmpQuery = "select narration2 from tran1 "
            tmpQuery = tmpQuery & " where  vchcode=" & tmpcode
            narirs = QueryExecutor.RunSqlQueryReturn(tmpQuery, 1)
            Dim tmpnewstart1 As Long = 0
            While narirs.EOF <> True
                lvarray(0) = ""
                lvarray(1) = ""
                lvarray(2) = ""
                lvarray(3) = ""
                lvarray(4) = ""
                lvarray(5) = ""
                lvarray(6) = ""
                lvarray(7) = ""
                If Len(Trim(narirs.Fields("narration2").Value)) > 0 Then
                    tmpnewstart1 = 2
                    If ReportFilters.Item(9) = "Y" Then
                        tmpnewstart1 = tmpnewstart1 + 1
                    End If
                    If ReportFilters.Item(6) = "Y" Then
                        tmpnewstart1 = tmpnewstart1 + 1
                    End If
                    If ReportFilters.Item(4) = "Y" Then
                        tmpnewstart1 = tmpnewstart1 + 1
                    End If
                    lvarray(tmpnewstart1) = narirs.Fields("narration2").Value
                    DrennLevel(MastList, lvarray, tmpcode, 1, 1, 1, 0)

                    Dim lvitem As New ListViewItem(lvarray)
                    lvitem.ForeColor = Color.Blue
                    lvitem.Tag = tmpcode & ";" & Seriescode
                    MastList.Items.Add(lvitem)
                End If
                narirs.MoveNext()
            End While

        End If

        ' Both flags are raised at the normal end as well, so reportAbort is True after this
        ' return and must be cleared before the next build.
        MastList.EndUpdate()
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

End Class
