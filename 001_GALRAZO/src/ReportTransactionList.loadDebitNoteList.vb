' Fills a ListView with debit-note vouchers dated within a range: a row for each posted voucher
' line returned, optional narration rows, and a marked row for each cancelled voucher.
' ReportFilters supplies the series name, the dates, the account-name column, a short-narration
' filter and Y/N switches, and those switches decide which columns exist. The column set built
' first must match the cell order that the row loop writes later. Two SQL queries run: one counts
' matching vouchers for each row's Tag, and the other returns posted first lines and cancelled
' vouchers in date order. While rows are read, the amount total builds up in Throw_Total_Footer,
' the progress bar advances and the shared reportAbort flag is checked.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Drawing.Bitmap
Imports bobj = GALRAZO.BusinessObjects
Partial Public Class ReportTransactionList
#Region "DebitNote"

    ''' <summary>
    ''' ReportFilters is read by index. 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, and 3 is a master1 column spliced into SQL as the account name. 4 and 6
    ''' add the Mobile and GST Nature columns, and 5 is a short-narration value or "All". 7 adds
    ''' narration rows, 8 adds optional-field columns, and 9 ("N") keeps only vouchers passing the
    ''' v40/approvalstatus test. ReportReload is set True here, so the caller's flag records that a
    ''' load happened.
    ''' </summary>
    Public Sub loadDebitNoteList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList,
                                  ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label,
                                  ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' Shared settings: mDb loads the series configuration, strsqlstring maps a series name to
        ' its code and ObjGcomp supplies CurrencyDecimalPlace for amounts.
        Dim mDb As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim strsqlstring As GALRAZO.MasterService = AppGlobals.MasterData
        Dim ObjGcomp As GALRAZO.ConfigurationInfo.udtDefaultInfoConfiguration = AppGlobals.DefaultInfoSettings
        ' Compared with Comp_CompanyDateType. It decides whether dates go through ConvDate4Display
        ' or are formatted as dd-MM-yyyy.
        Const DBDATE As String = CompanyDateTypeAD
        Dim LoadVchOptionalItems As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' One-based position of the current result row, used only to compute the progress
        ' percentage.
        Dim tmpCnt As Long

        ' IsOptional1..20 are switched on from the series' OptFld count. They stay False when all
        ' series are listed.
        Dim Isltemcurrency, IsOptional1, IsOptional2, IsOptional3, IsOptional4, IsOptional5, IsOptional6, IsOptional7, IsOptional8 As Boolean
        Dim IsOptional9, IsOptional10, IsOptional11, IsOptional12, IsOptional13, IsOptional14, IsOptional15, IsOptional16, IsOptional17, IsOptional18, IsOptional19, IsOptional20 As Boolean
        Dim Cntr, TCurr As Integer
        Dim curramt, DeciStr As String
        Dim rsMaster As ADODB.Recordset
        Dim Amt1, Amt2, FooterCntr As Double
        Dim LSrno As Double
        Dim DecimalPlace, I, J, X, LastStrtRow, DrCr, LineCntr As Integer
        Dim ColName, strGroupList, InsertQuery, strunbilled, condstr, SelectQuery As String
        Dim currmst, currmstno As Long
        Dim tmpstr, ssql As String
        Dim rsList As ADODB.Recordset
        Dim cntrw As Double
        Dim tmppercent As Double
        Dim AcCnt, EmpCnt As Integer
        Dim itmxx As ListViewItem
        Dim tmpArr() As String
        Dim OldVch, vchamount As Double
        Dim tmp_CurrID, tmp_vchid As Long
        Dim tmp_serid, narrCnt As Long
        Dim brsrs As ADODB.Recordset
        Dim currstr, cond, acccond As String
        Dim stypquery As String
        ' Once a load has set ReportReload, a call with RefreshReport checked keeps the existing
        ' list. It sets the same shared flags as the normal end of the method and returns without
        ' querying.
        If RefreshReport.Checked And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control goes back to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' Option Strict Off turns -1 into the string "-1". If no tag-series row is found, every
        ' series filter below becomes "seriescode in (-1)".
        Dim TagSeries As String = -1
        If UserRights.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rs As New ADODB.Recordset
            rs.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' The group's p1 text is later pasted unchanged inside "in (...)", so it must already
            ' be valid SQL list text.
            Dim query As String = "select top 1 p1 from master1  where mastertype=51 and code =" & UserRights.GeneralDetails.TagSeriesGroup & " "
            rs = QueryExecutor.RunSqlQueryReturn(query, 1)
            If rs.RecordCount > 0 Then
                TagSeries = rs.Fields("p1").Value
            End If
        End If
        ' Optional-field captions and counts exist only for a single named series. "--All
        ' Series--" skips this and gets generic captions later.
        If ReportFilters(0) <> "--All Series--" Then
            LoadVchOptionalItems = mDb.LoadVoucherSeriesConfig(strsqlstring.MasterSeriesName2Code(ReportFilters(0), EnumVoucherType.DebitNote), "OptionalWindow", 0)
            ' An OptFld of n switches on flags 1 to n. For example, 3 enables IsOptional1..3,
            ' which add captions from udtMasterOptionalFld(0..2). A value outside 1–20 enables
            ' none.
            Select Case LoadVchOptionalItems.OptFld
                Case 1 : IsOptional1 = True
                Case 2 : IsOptional1 = True : IsOptional2 = True
                Case 3 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True
                Case 4 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True
                Case 5 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True
                Case 6 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True
                Case 7 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True
                Case 8 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True
                Case 9 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True
                Case 10 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True
                Case 11 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True
                Case 12 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True
                Case 13 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True
                Case 14 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True
                Case 15 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True
                Case 16 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True : IsOptional16 = True
                Case 17 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True : IsOptional16 = True : IsOptional17 = True
                Case 18 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True : IsOptional16 = True : IsOptional17 = True : IsOptional18 = True
                Case 19 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True : IsOptional16 = True : IsOptional17 = True : IsOptional18 = True : IsOptional19 = True
                Case 20 : IsOptional1 = True : IsOptional2 = True : IsOptional3 = True : IsOptional4 = True : IsOptional5 = True : IsOptional6 = True : IsOptional7 = True : IsOptional8 = True : IsOptional9 = True : IsOptional10 = True : IsOptional11 = True : IsOptional12 = True : IsOptional13 = True : IsOptional14 = True : IsOptional15 = True : IsOptional16 = True : IsOptional17 = True : IsOptional18 = True : IsOptional19 = True : IsOptional20 = True
            End Select
        End If

        ' Set before the list is rebuilt. From here on, a call with RefreshReport checked returns
        ' at the top.
        ReportReload = True
        LableHading.Text = "List of Debit Note"
        ' Rows and columns are both discarded because the column set depends on this call's
        ' filters.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        ' Runs before any amount is added to Throw_Total_Footer in the row loop.
        InitHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        LineCntr = 0
        Cntr = 0
        ' Column order here must match the cell order the loop builds with cntrw. Adding or moving
        ' a column means changing both places.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)    '------- 0
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)   '------ 1
        ' Each switched-on extra column sits between Vch No and Account. This shifts Account,
        ' Total Amount and Short Narration one index to the right.
        If ReportFilters.Item(6) = "Y" Then MastList.Columns.Add("GST Nature", 100)
        If ReportFilters.Item(4) = "Y" Then MastList.Columns.Add("Mobile No.", 100)
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Total Amount", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 300)

        ' Optional columns come after Short Narration. A named series adds only the enabled
        ' captions, while all series adds twenty.
        If ReportFilters.Item(8) = "Y" Then

            If ReportFilters(0) <> "--All Series--" Then
                If IsOptional1 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If IsOptional2 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If IsOptional3 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If IsOptional4 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If IsOptional5 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If IsOptional6 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If IsOptional7 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If IsOptional8 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If IsOptional9 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If IsOptional10 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If IsOptional11 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If IsOptional12 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If IsOptional13 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If IsOptional14 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If IsOptional15 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If IsOptional16 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If IsOptional17 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If IsOptional18 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If IsOptional19 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If IsOptional20 Then MastList.Columns.Add(LoadVchOptionalItems.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
            Else
                ' No single series configuration applies, so fixed captions Op1..Op20 stand for
                ' the vchotherinfo fields op1..op20.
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

        ' Gives 61 slots (0..60), more than the largest row: 7 fixed cells plus 20 optional ones.
        ' Each slot becomes a subitem when the array is passed to ListViewItem.
        ReDim tmpArr(60)
        LoadItemColumns("DrNoteList", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Totalentry and the running serialno are both written into each voucher row's Tag.
        Dim Totalentry As Long = 0
        Dim serialno As Long = 0
        Dim strTotalentry As String
        ' Counts vouchers, not lines. Each branch groups by vchcode so a voucher yields one row
        ' there, and the outer count(vchcode) adds up the rows of the union.
        strTotalentry = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & EnumVoucherType.DebitNote & " "
        ' With filter 9 at "N", only vouchers whose tran1 row has v40 <> 0 or approvalstatus = 0
        ' are counted. The list query applies the same test.
        If ReportFilters(9) = "N" Then strTotalentry = strTotalentry & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & EnumVoucherType.DebitNote & " )  "
        If ReportFilters(0) = "--All Series--" Then
            If UserRights.GeneralDetails.EnableTagSeriesGroup = True Then strTotalentry = strTotalentry & " and seriescode in (" & TagSeries & ") "
        Else
            strTotalentry &= " and seriescode = " & strsqlstring.MasterSeriesName2Code(ReportFilters(0), EnumVoucherType.DebitNote) & "  "
        End If
        strTotalentry = strTotalentry & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "
        ' The "?" placeholder is bound at the RunParamQuery call below. The second branch adds
        ' another one under the same condition, so there are either two placeholders or none.
        If ReportFilters.Item(5) <> "All" Then strTotalentry = strTotalentry & "  and vchcode in (select vchcode from tran1 where t1=?) "
        strTotalentry = strTotalentry & "  group by vchcode "
        ' The second branch counts cancelled vouchers straight from tran1 under the same series,
        ' date and narration filters.
        strTotalentry = strTotalentry & " union all "
        strTotalentry = strTotalentry & " select vchcode from tran1 where vchtype=" & EnumVoucherType.DebitNote & " and cancelled<>0"
        If ReportFilters(9) = "N" Then strTotalentry = strTotalentry & " and (v40 <> 0 or approvalstatus=0) "
        If ReportFilters(0) = "--All Series--" Then
            If UserRights.GeneralDetails.EnableTagSeriesGroup = True Then strTotalentry = strTotalentry & " and seriescode in (" & TagSeries & ") "
        Else
            strTotalentry &= " and seriescode = " & strsqlstring.MasterSeriesName2Code(ReportFilters(0), EnumVoucherType.DebitNote) & "  "
        End If
        strTotalentry = strTotalentry & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters.Item(5) <> "All" Then strTotalentry = strTotalentry & "  and vchcode in (select vchcode from tran1 where t1=?) "
        strTotalentry = strTotalentry & "  group by vchcode) as v  "
        Dim rsTotalentry As New ADODB.Recordset
        ' Two copies of the filter value are passed because the query holds exactly two
        ' placeholders, one in each branch, bound in order.
        If ReportFilters.Item(5) <> "All" Then
            rsTotalentry = AccountingVoucherUDT.RunParamQuery(strTotalentry, New Object() {CStr(ReportFilters.Item(5)), CStr(ReportFilters.Item(5))})
        Else
            rsTotalentry = QueryExecutor.RunSqlQueryReturn(strTotalentry, 1)
        End If
        ' If no row comes back, Totalentry stays 0.
        If rsTotalentry.RecordCount > 0 Then
            Totalentry = rsTotalentry.Fields("entryno").Value
        End If
        Dim strsqlquery As String
        ' The outer select wraps a union so both branches can be sorted together. Cancel, GST
        ' nature, account name, mobile number and approvalstatus are fetched by per-row subqueries
        ' against tran1 and master1.
        strsqlquery = " select * from ( select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel, "
        ' ReportFilters(3) is pasted in as a master1 column name, not as a value, so it must name
        ' an existing column.
        strsqlquery = strsqlquery & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select " & ReportFilters.Item(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
        strsqlquery = strsqlquery & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno , (select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
        strsqlquery = strsqlquery & "  from tran2 "
        ' Only the srno=1 line of each voucher is listed. Its v3 is the amount that the loop shows
        ' and totals.
        strsqlquery = strsqlquery & "  where vchtype=" & EnumVoucherType.DebitNote & " and srno=1  "
        If ReportFilters(9) = "N" Then strsqlquery = strsqlquery & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & EnumVoucherType.DebitNote & " )  "
        strsqlquery = strsqlquery & "" & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "


        If ReportFilters(0) = "--All Series--" Then
            If UserRights.GeneralDetails.EnableTagSeriesGroup = True Then strsqlquery = strsqlquery & "" & " and seriescode in (" & TagSeries & ") "
        Else
            strsqlquery = strsqlquery & "" & " and seriescode = " & strsqlstring.MasterSeriesName2Code(ReportFilters(0), EnumVoucherType.DebitNote) & "  "
        End If


        If ReportFilters.Item(5) = "All" Then
            strsqlquery = strsqlquery & "   "
        ElseIf ReportFilters.Item(5) <> "All" Then
            ' Single quotes are doubled so the value stays one SQL literal; for example a'b
            ' becomes 'a''b'.
            strsqlquery = strsqlquery & "" & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "')  "
        End If

        strsqlquery = strsqlquery & "" & "  union all "
        ' Cancelled vouchers come from tran1 with blank text fields and a zero amount, and the
        ' account is read through tran1.v1. The column order must match the first branch for the
        ' union.
        strsqlquery = strsqlquery & "  select seriescode,dated,vchcode,vchno,'' as narration1,'' as t1,0 as Amount,cancelled as cancel,"
        strsqlquery = strsqlquery & "  '' as gstNature,(select " & ReportFilters.Item(3) & " from master1 where code=tran1.v1) as AccName ,"
        strsqlquery = strsqlquery & "  '' as mobileno , v40 as approvalstatus "
        strsqlquery = strsqlquery & "  from tran1 "
        strsqlquery = strsqlquery & "  where vchtype=" & EnumVoucherType.DebitNote & " and cancelled<>0 "
        If ReportFilters(9) = "N" Then strsqlquery = strsqlquery & " and (v40 <> 0 or approvalstatus=0) "
        strsqlquery = strsqlquery & "" & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "

        If ReportFilters(0) = "--All Series--" Then
            If UserRights.GeneralDetails.EnableTagSeriesGroup = True Then strsqlquery = strsqlquery & "" & " and seriescode in (" & TagSeries & ") "
        Else
            strsqlquery = strsqlquery & "" & " and seriescode = " & strsqlstring.MasterSeriesName2Code(ReportFilters(0), EnumVoucherType.DebitNote) & "  "
        End If

        If ReportFilters.Item(5) = "All" Then
            strsqlquery = strsqlquery & "   "
        ElseIf ReportFilters.Item(5) <> "All" Then
            strsqlquery = strsqlquery & "" & "  and tran1.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters.Item(5)), "'", "''") & "')  "
        End If

        ' Sorting by dated, vchno and vchcode keeps all rows of one voucher together, which the
        ' vchcode comparison in the loop depends on.
        strsqlquery = strsqlquery & " ) as v order by dated,vchno,vchcode"
        ' Despite its name, vchamount holds the vchcode of the last posted row. 99999999999.99 is
        ' converted to Double, so the first posted row compares unequal unless a vchcode has that
        ' exact value.
        vchamount = "99999999999.99"

        ' The series filter text is shown as given, including "--All Series--".
        Lbl_Header4.Text = "Series Name : " & ReportFilters.Item(0)

        ' Uses the same date-display rule as the Date cells in the loop.
        If Comp_CompanyDateType = DBDATE Then
            Lbl_Header5.Text = "From : " & ConvDate4Display(ReportFilters.Item(1)) & " To : " & ConvDate4Display(ReportFilters.Item(2))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If

        Dim rsReportQuery As ADODB.Recordset
        rsReportQuery = New ADODB.Recordset
        ' The loop relies on RecordCount for the progress bar, so the recordset must report a real
        ' count.
        rsReportQuery = QueryExecutor.RunSqlQueryReturn(strsqlquery, 1)
        tmpCnt = 1
        Do While rsReportQuery.EOF = False
            ' reportAbort is shared with other code. When it is set, the method returns at once,
            ' leaving the rows added so far and the progress bar still visible.
            If reportAbort Then
                Exit Sub
            End If
            ' The ratio is converted to the bar's Integer value. For example, row 1 of 3 gives
            ' 33.33, stored as 33, and row 3 of 3 gives 100.
            PrgressBar.Value = (tmpCnt / rsReportQuery.RecordCount) * 100
            tmpCnt = tmpCnt + 1
            ' Every slot is cleared for each row.
            For I = 0 To UBound(tmpArr)
                tmpArr(I) = "" & vbNullString
            Next

            ' cntrw is the index of the next cell to fill. Its value after the leading cells
            ' decides where Account, the amount and optional fields land.
            cntrw = 0

            ' cancel comes from tran1.cancelled. Zero means a posted voucher; any other value goes
            ' to the cancelled-row branch at the end of the loop.
            If (rsReportQuery.Fields("cancel").Value = 0) Then

                ' A new vchcode starts a new voucher. Here tmp_serid still refers to the previous
                ' voucher and tmp_vchid is -1 once a posted voucher has been listed, because they
                ' are replaced further down. On the first row, both are 0.
                If vchamount <> rsReportQuery.Fields("vchcode").Value Then

                    ' serialno counts vouchers started by posted rows only. Cancelled rows and
                    ' continuation rows of the same vchcode leave it unchanged.
                    serialno = serialno + 1
                    ' tmp_vchid is set to -1 after every posted row. This block therefore runs
                    ' only before the first posted row is listed, while tmp_vchid is still 0.
                    If ReportFilters.Item(7) = "Y" And tmp_vchid >= 0 Then


                        ColName = "select narration1 from tran1 "
                        ColName = ColName & "" & " where  vchcode=" & tmp_vchid
                        narrCnt = 0
                        Dim rsNarration As ADODB.Recordset
                        rsNarration = New ADODB.Recordset
                        rsNarration = QueryExecutor.RunSqlQueryReturn(ColName, 1)
                        Do While rsNarration.EOF = False
                            ' Only slot narrCnt is written below, and the rest of tmpArr was
                            ' already cleared. Clearing slots 0–6 covers every index narrCnt can
                            ' take, which is at most 4.
                            tmpArr(0) = "" & vbNullString
                            tmpArr(1) = "" & vbNullString
                            tmpArr(2) = "" & vbNullString
                            tmpArr(3) = "" & vbNullString
                            tmpArr(4) = "" & vbNullString
                            tmpArr(5) = "" & vbNullString
                            tmpArr(6) = "" & vbNullString


                            ' Empty or whitespace-only narration adds no row. narrCnt = 2 plus one
                            ' per switched-on GST or Mobile column, which is the Account column's
                            ' index. With GST on and Mobile off, for example, the text lands in
                            ' cell 3.
                            If Len(Trim(rsNarration.Fields("narration1").Value)) > 0 Then
                                narrCnt = 2
                                If ReportFilters.Item(6) = "Y" Then  'GST Nature
                                    narrCnt = narrCnt + 1
                                End If
                                If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                                    narrCnt = narrCnt + 1
                                End If

                                tmpArr(narrCnt) = rsNarration.Fields("narration1").Value
                                itmxx = New ListViewItem(tmpArr)
                                ' Narration rows carry only "vchcode;seriescode". Voucher rows
                                ' carry five fields, so code reading the Tag can tell the two
                                ' kinds apart by field count.
                                itmxx.Tag = tmp_vchid & ";" & tmp_serid
                                MastList.Items.Add(itmxx)

                            End If

                            rsNarration.MoveNext()
                        Loop

                        ' narration2 follows the same placement rule as narration1, and its rows
                        ' come after the narration1 rows.
                        ColName = "select narration2 from tran1 "
                        ColName = ColName & "" & " where  vchcode=" & tmp_vchid
                        narrCnt = 0
                        Dim rsNarration1 As ADODB.Recordset
                        rsNarration1 = New ADODB.Recordset
                        rsNarration1 = QueryExecutor.RunSqlQueryReturn(ColName, 1)
                        Do While rsNarration1.EOF = False
                            tmpArr(0) = "" & vbNullString
                            tmpArr(1) = "" & vbNullString
                            tmpArr(2) = "" & vbNullString
                            tmpArr(3) = "" & vbNullString
                            tmpArr(4) = "" & vbNullString
                            tmpArr(5) = "" & vbNullString
                            tmpArr(6) = "" & vbNullString
                            If Len(Trim(rsNarration1.Fields("narration2").Value)) > 0 Then
                                narrCnt = 2
                                If ReportFilters.Item(6) = "Y" Then  'GST Nature
                                    narrCnt = narrCnt + 1
                                End If
                                If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                                    narrCnt = narrCnt + 1
                                End If
                                tmpArr(narrCnt) = rsNarration1.Fields("narration2").Value
                                itmxx = New ListViewItem(tmpArr)
                                itmxx.Tag = tmp_vchid & ";" & tmp_serid
                                MastList.Items.Add(itmxx)
                            End If
                            rsNarration1.MoveNext()
                        Loop

                    End If

                    ' AcCnt 0 marks the first row of a voucher, and 1 marks a continuation row of
                    ' the same vchcode.
                    AcCnt = 0
                    If Comp_CompanyDateType = DBDATE Then
                        tmpArr(0) = ConvDate4Display(rsReportQuery.Fields("dated").Value) '---- Date
                    Else
                        tmpArr(0) = VB.Format(rsReportQuery.Fields("dated").Value, "dd-MM-yyyy") '---- Date
                    End If

                    tmpArr(1) = Trim(rsReportQuery.Fields("vchno").Value) '--- Vch No
                    ' Date and Vch No always take cells 0 and 1. The optional GST and Mobile cells
                    ' then advance cntrw in the same order as the columns were added.
                    cntrw = 2

                    If ReportFilters.Item(6) = "Y" Then  'GST Nature
                        tmpArr(cntrw) = rsReportQuery.Fields("gstNature").Value
                        cntrw = cntrw + 1
                    End If

                    If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                        tmpArr(cntrw) = rsReportQuery.Fields("mobileno").Value
                        cntrw = cntrw + 1
                    End If

                Else
                    ' Same vchcode as the previous posted row. The leading cells are left blank,
                    ' so only account, amount and narration are shown for that line.
                    AcCnt = 1
                    tmpArr(0) = "" & vbNullString '---- Date
                    tmpArr(1) = "" & vbNullString '--- Vch No
                    cntrw = 2

                    If ReportFilters.Item(6) = "Y" Then  'GST Nature
                        tmpArr(cntrw) = "" & vbNullString
                        cntrw = cntrw + 1
                    End If

                    If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                        tmpArr(cntrw) = "" & vbNullString
                        cntrw = cntrw + 1
                    End If
                End If

                ' The trackers are updated only after the new-voucher test and narration block
                ' above, which needed the previous voucher's values.
                tmp_serid = rsReportQuery.Fields("seriescode").Value
                tmp_vchid = rsReportQuery.Fields("vchcode").Value
                vchamount = rsReportQuery.Fields("vchcode").Value

                ' Account name comes from the master1 column chosen by ReportFilters(3).
                tmpArr(cntrw) = rsReportQuery.Fields("AccName").Value '--- Acc Name
                cntrw = cntrw + 1

                tmpArr(cntrw) = ToDoubleStr(rsReportQuery.Fields("Amount").Value * (-1), ObjGcomp.CurrencyDecimalPlace)  '--- Total Amt
                ' The footer array is indexed by column, so the total sits at the same index as
                ' the Total Amount cell. A blank slot is seeded with 0 so that CDbl can read it.
                If Len(Trim(Throw_Total_Footer(cntrw))) = 0 Then
                    Throw_Total_Footer(cntrw) = 0
                End If
                Throw_Total_Footer(cntrw) = ToDoubleStr(CDbl(Throw_Total_Footer(cntrw)) + rsReportQuery.Fields("Amount").Value * (-1), 2)
                cntrw = cntrw + 1

                ' t1 is the same tran1/tran2 field that ReportFilters(5) filters on.
                tmpArr(cntrw) = rsReportQuery.Fields("t1").Value '--- ShortNarn
                cntrw = cntrw + 1

                ' Reads only the first vchotherinfo row for the voucher. With no row, the optional
                ' cells stay empty.
                If ReportFilters.Item(8) = "Y" Then
                    ' One query runs per posted row, keyed by that row's vchcode.
                    cond = "select * from vchotherinfo where vchcode=" & rsReportQuery.Fields("vchcode").Value & ""
                    Dim rsvchoptional As ADODB.Recordset
                    rsvchoptional = New ADODB.Recordset
                    rsvchoptional = QueryExecutor.RunSqlQueryReturn(cond, 1)
                    ' If the voucher has a row, the first record's op1..op20 fill twenty
                    ' consecutive cells after Short Narration, in field order.
                    If rsvchoptional.RecordCount > 0 Then
                        tmpArr(cntrw) = rsvchoptional.Fields("op1").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op2").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op3").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op4").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op5").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op6").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op7").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op8").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op9").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op10").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op11").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op12").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op13").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op14").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op15").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op16").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op17").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op18").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op19").Value
                        cntrw = cntrw + 1
                        tmpArr(cntrw) = rsvchoptional.Fields("op20").Value
                        cntrw = cntrw + 1
                    End If
                End If

                ' The first array element becomes the item text, and each later element becomes a
                ' subitem in column order.
                itmxx = New ListViewItem(tmpArr)
                ' The Tag holds vchcode, seriescode, 17, serialno and Totalentry, separated by
                ' semicolons and ending with one. The third voucher of 40, for example, has "3"
                ' and "40" as its fourth and fifth fields.
                itmxx.Tag = rsReportQuery.Fields("Vchcode").Value & ";" & rsReportQuery.Fields("seriescode").Value & ";" & 17 & ";" & serialno & ";" & Totalentry & ";"

                ' approvalstatus is tran1.v40. Rows with 0 are coloured maroon only when filter 9
                ' is "Y", which is when those rows were not filtered out of the query.
                If ReportFilters.Item(9) = "Y" And rsReportQuery.Fields("approvalstatus").Value = 0 Then
                    itmxx.ForeColor = Color.Maroon
                End If

                MastList.Items.Add(itmxx)
                ' tmpArr is cleared again so the narration rows that follow start from blank
                ' cells.
                For I = 0 To UBound(tmpArr)
                    tmpArr(I) = "" & vbNullString
                Next

                ' tmp_vchid now holds the voucher just listed, so its narration rows appear
                ' directly beneath its row.
                If ReportFilters.Item(7) = "Y" And tmp_vchid >= 0 Then


                    ColName = "select narration1 from tran1 "
                    ColName = ColName & "" & " where  vchcode=" & tmp_vchid
                    narrCnt = 0
                    Dim rsNarration As ADODB.Recordset
                    rsNarration = New ADODB.Recordset
                    rsNarration = QueryExecutor.RunSqlQueryReturn(ColName, 1)
                    Do While rsNarration.EOF = False
                        tmpArr(0) = "" & vbNullString
                        tmpArr(1) = "" & vbNullString
                        tmpArr(2) = "" & vbNullString
                        tmpArr(3) = "" & vbNullString
                        tmpArr(4) = "" & vbNullString
                        tmpArr(5) = "" & vbNullString
                        tmpArr(6) = "" & vbNullString


                        If Len(Trim(rsNarration.Fields("narration1").Value)) > 0 Then
                            narrCnt = 2
                            If ReportFilters.Item(6) = "Y" Then  'GST Nature
                                narrCnt = narrCnt + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                                narrCnt = narrCnt + 1
                            End If

                            tmpArr(narrCnt) = rsNarration.Fields("narration1").Value
                            itmxx = New ListViewItem(tmpArr)
                            itmxx.Tag = tmp_vchid & ";" & tmp_serid
                            MastList.Items.Add(itmxx)


                        End If

                        rsNarration.MoveNext()
                    Loop

                    ColName = "select narration2 from tran1 "
                    ColName = ColName & "" & " where  vchcode=" & tmp_vchid
                    narrCnt = 0
                    Dim rsNarration1 As ADODB.Recordset
                    rsNarration1 = New ADODB.Recordset
                    rsNarration1 = QueryExecutor.RunSqlQueryReturn(ColName, 1)
                    Do While rsNarration1.EOF = False
                        tmpArr(0) = "" & vbNullString
                        tmpArr(1) = "" & vbNullString
                        tmpArr(2) = "" & vbNullString
                        tmpArr(3) = "" & vbNullString
                        tmpArr(4) = "" & vbNullString
                        tmpArr(5) = "" & vbNullString
                        tmpArr(6) = "" & vbNullString
                        If Len(Trim(rsNarration1.Fields("narration2").Value)) > 0 Then
                            narrCnt = 2
                            If ReportFilters.Item(6) = "Y" Then  'GST Nature
                                narrCnt = narrCnt + 1
                            End If
                            If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                                narrCnt = narrCnt + 1
                            End If
                            tmpArr(narrCnt) = rsNarration1.Fields("narration2").Value
                            itmxx = New ListViewItem(tmpArr)
                            itmxx.Tag = tmp_vchid & ";" & tmp_serid
                            MastList.Items.Add(itmxx)
                        End If
                        rsNarration1.MoveNext()
                    Loop

                End If
                ' Setting -1 stops the new-voucher block at the top from listing this voucher's
                ' narration again when the next voucher starts.
                tmp_vchid = -1


            Else

                ' Cancelled rows fill only the date and voucher number cells, plus blanks for any
                ' GST or Mobile cells.
                If Comp_CompanyDateType = DBDATE Then
                    tmpArr(0) = ConvDate4Display(rsReportQuery.Fields("dated").Value) '---- Date
                Else
                    tmpArr(0) = VB.Format(rsReportQuery.Fields("dated").Value, "dd-MM-yyyy") '---- Date
                End If

                ' The " - Cancelled" suffix marks the row in the list. The row is also coloured
                ' chocolate below.
                tmpArr(1) = Trim(rsReportQuery.Fields("vchno").Value) & " - Cancelled" '--- Vch No

                cntrw = 2

                If ReportFilters.Item(6) = "Y" Then  'GST Nature
                    tmpArr(cntrw) = "" & vbNullString
                    cntrw = cntrw + 1
                End If

                If ReportFilters.Item(4) = "Y" Then  'Include Mobile No
                    tmpArr(cntrw) = "" & vbNullString
                    cntrw = cntrw + 1
                End If

                ' The item has no Tag and adds nothing to serialno or the footer. vchamount and
                ' tmp_vchid are left as the last posted row set them.
                itmxx = New ListViewItem(tmpArr)
                itmxx.ForeColor = Color.Chocolate
                MastList.Items.Add(itmxx)

            End If


            ' Advances to the next result row. Every path through the loop body that does not
            ' return reaches this step.
            rsReportQuery.MoveNext()

        Loop


        ' Completion sets the same shared flags as the early-exit path, then hides the progress
        ' bar and lets the form repaint.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

        Exit Sub
    End Sub

#End Region

End Class
