' Builds the contra voucher list (voucher type 15) in a ListView. It reads the filter array, may
' narrow the series to a tag group, adds columns, counts the matching vouchers, then walks one
' ordered recordset of voucher lines and appends a row for each line. The query orders by date,
' number, code and line, so lines of one voucher arrive together, and a change of voucher code
' starts a new block; when narrations are wanted, the block is preceded by the narration rows of
' the voucher just ended. Debit and credit amounts are summed into the caller's footer array by
' column position. AppGlobals.reportAbort is polled on every row and is left True at the end, and
' ReportReload is set so that a later call with the refresh box ticked returns at once.
Imports System.Data.OleDb
Partial Public Class ReportTransactionList
    ''' <summary>
    ''' ReportFilters is read by position: 0 is the series name or "--All Series--", 1 and 2 are the
    ''' from and to dates, 3 is the master1 column shown as the account name, 4 = "Y" adds a mobile
    ''' column, 5 = "Y" adds narration rows, 6 = "Y" adds optional-field columns, and 7 chooses
    ''' between hiding unapproved vouchers ("N") and colouring them ("Y"). ReportReload and
    ''' Throw_Total_Footer are changed in place, so the caller sees the updated flag and the running
    ''' totals.
    ''' </summary>
    Sub loadContralList(ByRef LableHading As System.Windows.Forms.Label, ByRef PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim SeriesDetails As GALRAZO.MasterService = AppGlobals.MasterData
        Dim AdoConnExecuteQuery As GALRAZO.ExecuteQuery = AppGlobals.QueryExecutor
        Dim CompanySettings As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Dim OptionalFields As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        Dim ReportRowCounter As Long
        Dim retval As Boolean
        Dim rsreportcrtra As ADODB.Recordset
        Dim rsreportcrtr2 As ADODB.Recordset
        Dim ExptoText As Boolean
        Dim testint As Integer
        Dim SrNo As Integer
        Dim mySQL As String
        Dim TotalBrw As Double
        Dim validfoot As Double
        Dim lvi As System.Windows.Forms.ListViewItem
        Dim trow() As String
        Dim repromst As String
        Dim repromst1 As String
        Dim F1 As Boolean
        Dim F2 As Boolean
        Dim F3 As Boolean
        Dim F4 As Boolean
        Dim F5 As Boolean
        Dim F6 As Boolean
        Dim F7 As Boolean
        Dim F8 As Boolean
        Dim F9 As Boolean
        Dim F10 As Boolean
        Dim F11 As Boolean
        Dim F12 As Boolean
        Dim F13 As Boolean
        Dim F14 As Boolean
        Dim F15 As Boolean
        Dim F16 As Boolean
        Dim F17 As Boolean
        Dim F18 As Boolean
        Dim F19 As Boolean
        Dim F20 As Boolean
        Dim FnoSet As Boolean

        Dim ExptoTextCode As Integer
        Dim ExptoTextNam As Integer
        Dim ExptoTextDr As Integer
        Dim ExptoTextCr As Integer
        Dim ExptoText1 As Integer
        Dim ExptoText2 As Integer
        Dim ExptoText3 As Integer
        Dim ExptoText4 As Integer

        Dim alreadySelected1 As Boolean
        Dim alreadySelected2 As Boolean
        Dim alreadySelected3 As Boolean

        Dim AscKey As Integer
        Dim ValueA As Double
        Dim ValueB As Double

        ' This pairs with the assignment further down that sets ReportReload to True. Once a
        ' report has been loaded, a call with the refresh box ticked leaves the list as it is. It
        ' only resets the abort flags and hides the progress bar.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If


        ' The Integer -1 is converted to the string "-1". That value stays in place when tag
        ' grouping is off or no group row is found, so "seriescode in (-1)" is still valid SQL
        ' text.
        Dim allseriescodes As String = -1
        If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then

            Dim TagSeries As New ADODB.Recordset
            TagSeries.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' master1 rows with mastertype 51 hold series groups. Their p1 field is inserted
            ' unchanged between the brackets of "seriescode in (...)", so it must already be a
            ' comma-separated list of series codes.
            Dim TagSeriesSQL As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySettings.GeneralDetails.TagSeriesGroup & " "
            TagSeries = AdoConnExecuteQuery.RunSqlQueryReturn(TagSeriesSQL, 1)
            If TagSeries.RecordCount > 0 Then
                allseriescodes = TagSeries.Fields("p1").Value
            End If
        End If
        If ReportFilters(0) <> "--All Series--" Then

            ' The optional-field layout is loaded only for a single named series. In the ladder
            ' below, OptFld = N turns on F1 through FN; for example, 3 sets F1, F2 and F3. Any
            ' value outside 1 to 20 leaves every flag False, so no caption columns are added for
            ' that series.
            OptionalFields = Configuration.LoadVoucherSeriesConfig(SeriesDetails.MasterSeriesName2Code(ReportFilters(0), 15), "OptionalWindow", 0)

            'Optional Field Visible
            If OptionalFields.OptFld = 1 Then
                F1 = True
            ElseIf OptionalFields.OptFld = 2 Then
                F1 = True
                F2 = True
            ElseIf OptionalFields.OptFld = 3 Then
                F1 = True
                F2 = True
                F3 = True
            ElseIf OptionalFields.OptFld = 4 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
            ElseIf OptionalFields.OptFld = 5 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
            ElseIf OptionalFields.OptFld = 6 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
            ElseIf OptionalFields.OptFld = 7 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
            ElseIf OptionalFields.OptFld = 8 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
            ElseIf OptionalFields.OptFld = 9 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
            ElseIf OptionalFields.OptFld = 10 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
            ElseIf OptionalFields.OptFld = 11 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
            ElseIf OptionalFields.OptFld = 12 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
            ElseIf OptionalFields.OptFld = 13 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
            ElseIf OptionalFields.OptFld = 14 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
            ElseIf OptionalFields.OptFld = 15 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
            ElseIf OptionalFields.OptFld = 16 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
                F16 = True
            ElseIf OptionalFields.OptFld = 17 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
                F16 = True
                F17 = True
            ElseIf OptionalFields.OptFld = 18 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
                F16 = True
                F17 = True
                F18 = True
            ElseIf OptionalFields.OptFld = 19 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
                F16 = True
                F17 = True
                F18 = True
                F19 = True
            ElseIf OptionalFields.OptFld = 20 Then
                F1 = True
                F2 = True
                F3 = True
                F4 = True
                F5 = True
                F6 = True
                F7 = True
                F8 = True
                F9 = True
                F10 = True
                F11 = True
                F12 = True
                F13 = True
                F14 = True
                F15 = True
                F16 = True
                F17 = True
                F18 = True
                F19 = True
                F20 = True
            End If
        End If

        ' Setting the flag before any rows are loaded means that even an aborted load counts as
        ' loaded for the refresh check above.
        ReportReload = True
        LableHading.Text = "List of Contra Vouchers"
        ' Columns as well as items are cleared, because the column set depends on the mobile and
        ' optional-field filters and can differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' ReportHeading receives the footer array before the loop adds into it. Later cells are
        ' treated as zero when they are blank.
        Call ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim blankentry As Integer
        Dim savevchcode As Long
        Dim savesc As Long
        Dim totalrecords As Long
        Dim brecords As Long
        blankentry = 0
        SrNo = 0
        'Report Code Here
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 240)

        ' For a named series, only the first OptFld captions from the series configuration get
        ' columns. For all series, twenty generic Op1 to Op20 headers are used, because no single
        ' configuration applies.
        If ReportFilters(6) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If F1 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                If F2 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                If F3 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                If F4 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                If F5 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                If F6 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                If F7 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                If F8 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                If F9 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                If F10 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                If F11 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                If F12 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                If F13 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                If F14 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                If F15 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                If F16 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                If F17 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                If F18 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                If F19 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                If F20 = True Then MastList.Columns.Add(OptionalFields.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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
        ' Seventy-one cells cover the seven or eight fixed columns plus the twenty optional
        ' values. Extra empty cells are passed to each ListViewItem as subitems.
        ReDim trow(70)
        ' Saved user column widths are applied only after every column exists, so the stored
        ' widths can line up with the final column set.
        Call modGetSetUserColWidth("ContraList", MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        totalrecords = 0
        brecords = 0
        ' The count query counts vouchers, not lines. Its first branch takes each vchcode with
        ' trantype 1 lines in tran2, and its second takes each cancelled voucher header from
        ' tran1. The result becomes the last field of every main row's Tag.
        mySQL = " select count(vchcode) as entryno from(select vchcode from tran2 where trantype=1  and vchtype=" & 15 & " "
        If ReportFilters(7) = "N" Then
            ' With filter 7 set to "N", only vouchers whose tran1 header has v40 not equal to zero
            ' or approvalstatus equal to zero are kept. The same condition is repeated in every
            ' branch below.
            mySQL = mySQL & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 15 & " )  "
        End If
        If ReportFilters(0) <> "--All Series--" Then
            mySQL = mySQL & " and seriescode = " & SeriesDetails.MasterSeriesName2Code(ReportFilters(0), 15) & "  "
        Else
            If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                mySQL = mySQL & " and seriescode in (" & allseriescodes & ") "
            End If
        End If
        ' CondDate turns each filter date into SQL text for an inclusive range on dated, so
        ' vouchers dated on both boundary days are included.
        mySQL = mySQL & " and dated >= " & CondDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CondDate(CDate(ReportFilters(2)), 0, False) & " "
        mySQL = mySQL & "  group by vchcode "
        mySQL = mySQL & " union all "
        mySQL = mySQL & " select vchcode from tran1 where vchtype=" & 15 & " and cancelled<>0"
        If ReportFilters(7) = "N" Then
            mySQL = mySQL & " and (v40 <> 0 or approvalstatus=0) "
        End If
        If ReportFilters(0) <> "--All Series--" Then
            mySQL = mySQL & " and seriescode = " & SeriesDetails.MasterSeriesName2Code(ReportFilters(0), 15) & "  "
        Else
            If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                mySQL = mySQL & " and seriescode in (" & allseriescodes & ") "
            End If
        End If
        mySQL = mySQL & " and dated >= " & CondDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CondDate(CDate(ReportFilters(2)), 0, False) & " "
        ' The derived table needs an alias before the outer count can select from it.
        mySQL = mySQL & "  group by vchcode ) as v  "
        rsreportcrtra = New ADODB.Recordset
        rsreportcrtra = AdoConnExecuteQuery.RunSqlQueryReturn(mySQL, 1)
        If rsreportcrtra.RecordCount > 0 Then
            ' If the count query returns no row, totalrecords stays 0.
            totalrecords = rsreportcrtra.Fields("entryno").Value
        End If
        ' The first branch returns one row per tran2 line. It takes the cancel flag, approval
        ' value and GST nature from the voucher header, and the account name and mobile number
        ' from the line's master. The amount comes from v3, whose sign later decides between debit
        ' and credit.
        mySQL = " select * from (  select seriescode,srno,dated,vchcode,vchno,narration1,t1,v3 as Amount,(select cancelled from tran1 as t where t.vchcode=tran2.vchcode) as cancel,"
        mySQL = mySQL & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select " & ContraListColumnName(ReportFilters(3)) & " from master1 where code=tran2.mastercode1) as AccName ,"
        mySQL = mySQL & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno ,(select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus "
        mySQL = mySQL & "  from tran2  where vchtype=15  "
        If ReportFilters(7) = "N" Then
            mySQL = mySQL & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 15 & " )  "
        End If
        mySQL = mySQL & " and dated >= " & CondDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CondDate(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(0) <> "--All Series--" Then
            mySQL = mySQL & " and seriescode = " & SeriesDetails.MasterSeriesName2Code(ReportFilters(0), 15) & "  "
        Else
            If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                mySQL = mySQL & " and seriescode in (" & allseriescodes & ") "
            End If
        End If
        mySQL = mySQL & " union all "
        ' The second branch returns vouchers that have a header but no tran2 lines at all. They
        ' get srno 0 and amount 0, and take their account from tran1.v1, so they still appear once
        ' in the list.
        mySQL = mySQL & "  select seriescode,0,dated,vchcode,vchno,'' as narration1,'' as t1,0 as Amount,cancelled as cancel,"
        mySQL = mySQL & "  '' as gstNature,(select " & ContraListColumnName(ReportFilters(3)) & " from master1 where code=tran1.v1) as AccName ,"
        mySQL = mySQL & "  '' as mobileno, v40 as approvalstatus  from tran1 "
        mySQL = mySQL & "  where vchtype=15 and vchcode not in (select vchcode from tran2 where vchtype=15 group by vchcode) "
        If ReportFilters(7) = "N" Then
            mySQL = mySQL & " and (v40 <> 0 or approvalstatus=0) "
        End If
        mySQL = mySQL & " and dated >= " & CondDate(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & CondDate(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(0) <> "--All Series--" Then
            mySQL = mySQL & " and seriescode = " & SeriesDetails.MasterSeriesName2Code(ReportFilters(0), 15) & "  "
        Else
            If CompanySettings.GeneralDetails.EnableTagSeriesGroup = True Then
                mySQL = mySQL & " and seriescode in (" & allseriescodes & ") "
            End If
        End If
        ' The ordering keeps all lines of a voucher next to each other, with a header-only row
        ' first through srno 0. The voucher-change test in the loop relies on this ordering.
        mySQL = mySQL & " ) as v order by dated,vchno,vchcode,srno "


        ' validfoot holds the vchcode of the previous row. Its large starting value is meant to
        ' make the first row count as a new voucher.
        validfoot = CDbl("99999999999.99")
        rsreportcrtr2 = New ADODB.Recordset
        rsreportcrtr2 = AdoConnExecuteQuery.RunSqlQueryReturn(mySQL, 1)
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)


        ' The company date setting decides between the custom DateToString format and
        ' day-month-year. The same choice is made again for each row's date cell.
        If AppGlobals.Comp_CompanyDateType = CustomDateType Then
            Lbl_Header5.Text = "From : " & DateToString(ReportFilters(1)) & " To : " & DateToString(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ReportRowCounter = 1
        While rsreportcrtr2.EOF = False
            ' The flag is checked before each row, so setting it elsewhere stops the load with the
            ' rows already added. On this path the progress bar is not hidden.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' The counter starts at 1, so the bar reaches 100 on the last row. For example, with 3
            ' rows the values are 33, 67 and 100 after rounding to the Integer property.
            PrgressBar.Value = ReportRowCounter / rsreportcrtr2.RecordCount * 100
            ReportRowCounter = ReportRowCounter + 1
            ' Every cell is blanked for each line, so no value from the previous line can carry
            ' over. This covers the optional-field cells beyond index 7.
            trow(0) = ""
            trow(1) = ""
            trow(2) = ""
            trow(3) = ""
            trow(4) = ""
            trow(5) = ""
            trow(6) = ""
            trow(7) = ""
            For i As Integer = 8 To UBound(trow)
                trow(i) = ""
            Next
            ' coulmcount is the running cell index. It moves right after each column is written,
            ' so the layout follows the same order as the columns added above.
            Dim coulmcount As Double
            coulmcount = 0
            ' A vchcode different from the previous row's marks the first line of a new voucher.
            ' Only that line shows the date, number and mobile number; later lines of the same
            ' voucher leave those cells blank.
            If validfoot <> rsreportcrtr2.Fields("vchcode").Value Then
                brecords = brecords + 1
                ' Narration rows belong to the voucher that just ended and are added before the
                ' new voucher's first line. In the list, they therefore sit directly under the
                ' lines of their own voucher.
                If ReportFilters(5) = "Y" And savevchcode >= 0 Then
                    Dim strvfup As String
                    strvfup = "select narration1 from tran1 "
                    strvfup = strvfup & " where  vchcode=" & savevchcode
                    Dim narrationColumn As Long
                    narrationColumn = 0
                    Dim rsrepvfup As New ADODB.Recordset
                    rsrepvfup = AdoConnExecuteQuery.RunSqlQueryReturn(strvfup, 1)
                    While rsrepvfup.EOF = False
                        trow(0) = ""
                        trow(1) = ""
                        trow(2) = ""
                        trow(3) = ""
                        trow(4) = ""
                        trow(5) = ""
                        trow(6) = ""
                        trow(7) = ""
                        ' Only non-blank narrations produce a row. The text goes in the Account
                        ' column, index 2, or 3 when the mobile column is shown, and every other
                        ' cell stays empty.
                        If Len(Trim(Convert.ToString(rsrepvfup.Fields("narration1").Value))) > 0 Then
                            narrationColumn = 2
                            If ReportFilters(4) = "Y" Then
                                narrationColumn = narrationColumn + 1
                            End If
                            If Not IsDBNull(rsrepvfup.Fields("narration1").Value) Then trow(narrationColumn) = rsrepvfup.Fields("narration1").Value
                            lvi = New ListViewItem(trow)
                            ' Narration rows get a shorter two-part Tag, voucher code and series
                            ' code, without the type, position and count fields of line rows.
                            lvi.Tag = savevchcode & ";" & savesc
                            MastList.Items.Add(lvi)
                        End If

                        rsrepvfup.MoveNext()
                    End While

                    ' The second narration is handled in the same way as the first, and appears as
                    ' its own row under the first narration row.
                    Dim strvfup11 As String
                    strvfup11 = "select narration2 from tran1 "
                    strvfup11 = strvfup11 & " where  vchcode=" & savevchcode
                    Dim narration2Column As Long
                    narration2Column = 0
                    Dim rsrepvfup11 As New ADODB.Recordset
                    rsrepvfup11 = AdoConnExecuteQuery.RunSqlQueryReturn(strvfup11, 1)
                    While rsrepvfup11.EOF = False
                        trow(0) = ""
                        trow(1) = ""
                        trow(2) = ""
                        trow(3) = ""
                        trow(4) = ""
                        trow(5) = ""
                        trow(6) = ""
                        trow(7) = ""
                        If Len(Trim(Convert.ToString(rsrepvfup11.Fields("narration2").Value))) > 0 Then
                            narration2Column = 2
                            If ReportFilters(4) = "Y" Then
                                narration2Column = narration2Column + 1
                            End If
                            If Not IsDBNull(rsrepvfup11.Fields("narration2").Value) Then trow(narration2Column) = rsrepvfup11.Fields("narration2").Value
                            lvi = New ListViewItem(trow)
                            lvi.Tag = savevchcode & ";" & savesc
                            MastList.Items.Add(lvi)
                        End If

                        rsrepvfup11.MoveNext()
                    End While

                End If
                blankentry = 0
                If AppGlobals.Comp_CompanyDateType = CustomDateType Then
                    trow(0) = DateToString(rsreportcrtr2.Fields("dated").Value)
                Else
                    trow(0) = Format(rsreportcrtr2.Fields("dated").Value, "dd-MM-yyyy")
                End If
                ' Voucher numbers are trimmed before display, and a null number leaves the cell
                ' empty.
                If Not IsDBNull(rsreportcrtr2.Fields("vchno").Value) Then trow(1) = Trim(rsreportcrtr2.Fields("vchno").Value)
                coulmcount = 2
                If ReportFilters(4) = "Y" Then
                    If Not IsDBNull(rsreportcrtr2.Fields("mobileno").Value) Then trow(coulmcount) = rsreportcrtr2.Fields("mobileno").Value
                    coulmcount = coulmcount + 1
                End If
            Else
                ' Continuation lines of the same voucher blank the date, number and mobile cells,
                ' so the voucher header appears only once per block.
                blankentry = 1
                trow(0) = ""
                trow(1) = ""
                coulmcount = 2
                If ReportFilters(4) = "Y" Then
                    trow(coulmcount) = ""
                    coulmcount = coulmcount + 1
                End If
            End If
            ' These saved codes tell the narration lookups which voucher just ended, both at the
            ' next voucher change and after the loop.
            savesc = rsreportcrtr2.Fields("seriescode").Value
            savevchcode = rsreportcrtr2.Fields("vchcode").Value
            validfoot = rsreportcrtr2.Fields("vchcode").Value
            If Not IsDBNull(rsreportcrtr2.Fields("AccName").Value) Then trow(coulmcount) = rsreportcrtr2.Fields("AccName").Value
            coulmcount = coulmcount + 1
            ' A non-negative amount goes in Credit, and a negative one goes in Debit without its
            ' sign. Without the mobile column, 500 puts 500 in cell 4 and adds it to footer slot
            ' 4, while -250 puts 250 in cell 3 and adds 250 to slot 3. Header-only rows carry
            ' amount 0 and so show 0 under Credit.
            If rsreportcrtr2.Fields("Amount").Value >= 0 Then
                trow(coulmcount) = " "
                coulmcount = coulmcount + 1
                trow(coulmcount) = Math_Round(rsreportcrtr2.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' A blank or unset footer slot is treated as zero before adding. The running total
                ' is rounded to two places, whatever the currency decimal setting used for the
                ' cell.
                If Len(Trim(Throw_Total_Footer(coulmcount))) = 0 Then Throw_Total_Footer(coulmcount) = 0
                Throw_Total_Footer(coulmcount) = Math_Round(CDbl(Throw_Total_Footer(coulmcount)) + CDbl(rsreportcrtr2.Fields("Amount").Value), 2)
                coulmcount = coulmcount + 1
            ElseIf rsreportcrtr2.Fields("Amount").Value < 0 Then
                trow(coulmcount) = Math_Round(rsreportcrtr2.Fields("Amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(coulmcount))) = 0 Then Throw_Total_Footer(coulmcount) = 0
                Throw_Total_Footer(coulmcount) = Math_Round(CDbl(Throw_Total_Footer(coulmcount)) + CDbl(rsreportcrtr2.Fields("Amount").Value * (-1)), 2)
                coulmcount = coulmcount + 1
                trow(coulmcount) = " "
                coulmcount = coulmcount + 1
            End If
            ' The line's t1 value fills the Short Narration column, which follows Credit.
            If Not IsDBNull(rsreportcrtr2.Fields("t1").Value) Then trow(coulmcount) = rsreportcrtr2.Fields("t1").Value
            coulmcount = coulmcount + 1
            ' When the vchotherinfo row exists, op1 through op20 fill twenty consecutive cells
            ' after the narration. When it does not exist, those cells stay blank.
            If ReportFilters(6) = "Y" Then
                Dim rspt2o As String
                rspt2o = "select * from vchotherinfo where vchcode=" & rsreportcrtr2.Fields("vchcode").Value & ""
                Dim rsrepo As ADODB.Recordset = New ADODB.Recordset
                rsrepo = AdoConnExecuteQuery.RunSqlQueryReturn(rspt2o, 1)
                If rsrepo.RecordCount > 0 Then
                    trow(coulmcount) = rsrepo.Fields("op1").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op2").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op3").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op4").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op5").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op6").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op7").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op8").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op9").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op10").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op11").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op12").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op13").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op14").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op15").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op16").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op17").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op18").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op19").Value
                    coulmcount = coulmcount + 1
                    trow(coulmcount) = rsrepo.Fields("op20").Value
                    coulmcount = coulmcount + 1
                End If
            End If
            lvi = New ListViewItem(trow)

            ' The Tag holds voucher code, series code, voucher type 15, this voucher's position in
            ' the run (counted by voucher changes) and the total voucher count, each followed by a
            ' semicolon.
            lvi.Tag = rsreportcrtr2.Fields("vchcode").Value & ";" & rsreportcrtr2.Fields("seriescode").Value & ";" & 15 & ";" & brecords & ";" & totalrecords & ";"

            ' When unapproved vouchers are shown, rows whose approval value is 0 are drawn in
            ' maroon to mark them.
            If ReportFilters(7) = "Y" And rsreportcrtr2.Fields("approvalstatus").Value = 0 Then lvi.ForeColor = Color.Maroon
            MastList.Items.Add(lvi)
            rsreportcrtr2.MoveNext()


        End While

        ' The loop only clears cells up to 7 inside its narration blocks. Cells from 8 on still
        ' hold the last line's optional values, so they are cleared before the final narration
        ' rows are added.
        For i As Integer = 8 To UBound(trow)
            trow(i) = ""
        Next
        ' The loop emits narrations only when a new voucher starts, so the last voucher's
        ' narrations are added here, after every line.
        If ReportFilters(5) = "Y" And savevchcode >= 0 Then
            Dim strvfup As String
            strvfup = "select narration1 from tran1 "
            strvfup = strvfup & " where  vchcode=" & savevchcode
            Dim narrationColumn As Long
            narrationColumn = 0
            Dim rsrepvfup As New ADODB.Recordset
            rsrepvfup = AdoConnExecuteQuery.RunSqlQueryReturn(strvfup, 1)
            While rsrepvfup.EOF = False
                trow(0) = ""
                trow(1) = ""
                trow(2) = ""
                trow(3) = ""
                trow(4) = ""
                trow(5) = ""
                trow(6) = ""
                trow(7) = ""
                If Len(Trim(Convert.ToString(rsrepvfup.Fields("narration1").Value))) > 0 Then
                    narrationColumn = 2
                    If ReportFilters(4) = "Y" Then
                        narrationColumn = narrationColumn + 1
                    End If
                    If Not IsDBNull(rsrepvfup.Fields("narration1").Value) Then trow(narrationColumn) = rsrepvfup.Fields("narration1").Value
                    lvi = New ListViewItem(trow)
                    lvi.Tag = savevchcode & ";" & savesc
                    MastList.Items.Add(lvi)
                End If

                rsrepvfup.MoveNext()
            End While

            Dim strvfup11 As String
            strvfup11 = "select narration2 from tran1 "
            strvfup11 = strvfup11 & " where  vchcode=" & savevchcode
            Dim narration2Column As Long
            narration2Column = 0
            Dim rsrepvfup11 As New ADODB.Recordset
            rsrepvfup11 = AdoConnExecuteQuery.RunSqlQueryReturn(strvfup11, 1)
            While rsrepvfup11.EOF = False
                trow(0) = ""
                trow(1) = ""
                trow(2) = ""
                trow(3) = ""
                trow(4) = ""
                trow(5) = ""
                trow(6) = ""
                trow(7) = ""
                If Len(Trim(Convert.ToString(rsrepvfup11.Fields("narration2").Value))) > 0 Then
                    narration2Column = 2
                    If ReportFilters(4) = "Y" Then
                        narration2Column = narration2Column + 1
                    End If
                    If Not IsDBNull(rsrepvfup11.Fields("narration2").Value) Then trow(narration2Column) = rsrepvfup11.Fields("narration2").Value
                    lvi = New ListViewItem(trow)
                    lvi.Tag = savevchcode & ";" & savesc
                    MastList.Items.Add(lvi)
                End If

                rsrepvfup11.MoveNext()
            End While

        End If
        ' Both flags are left True on finish. If reportAbort is still True when this method next
        ' reaches its loop, it returns before adding a row.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Turns the caller-chosen account-name column into a bracket-quoted identifier for the SQL
    ''' text. The name is trimmed, one pair of surrounding brackets is removed, and any remaining
    ''' closing bracket is doubled. For example, "[Name]" becomes "[Name]" again, and "a]b" becomes
    ''' "[a]]b]".
    ''' </summary>
    Private Shared Function ContraListColumnName(ByVal columnName As Object) As String
        Dim name As String = Trim(CStr(columnName))
        ' The length check keeps a lone "[" from being cut down to a negative-length substring. It
        ' is left as it is and then wrapped.
        If name.StartsWith("[") AndAlso name.EndsWith("]") AndAlso name.Length >= 2 Then
            name = name.Substring(1, name.Length - 2)
        End If
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

End Class
