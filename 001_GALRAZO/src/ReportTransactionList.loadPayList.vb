' Fills a ListView with the lines of vchtype 19 vouchers from tran2 within a date range, one row
' per line, and adds each Debit or Credit amount into Throw_Total_Footer at that column's index.
' loadPayList first builds the columns from the ReportFilters flags. It then counts the matching
' vouchers with one query and walks a second, ordered query row by row, leaving date and number
' blank on follow-on lines of the same voucher. When narration rows are requested, each voucher's
' narrations are appended once the next voucher starts, and once more after the loop for the last
' voucher. AppGlobals.reportAbort is checked before each row, and ReportReload together with the
' RefreshReport box makes a repeat call return before the list is touched.
Imports ADODB


Partial Public Class ReportTransactionList

    ''' <summary>
    ''' ReportFilters positions as read here: 0 series name or "--All Series--", 1 and 2 from and to
    ''' dates, 3 the master1 column used for the account name, 4 "Y" for the Mobile column, 5 a
    ''' tran1.t1 value or "All", 6 "Y" for the GST Nature column, 7 "Y" for narration rows, 8 "Y"
    ''' for optional-field columns, 9 "N" to keep only rows where v40 &lt;&gt; 0 or approvalstatus =
    ''' 0, "Y" to show all and colour v40 = 0 rows maroon.
    ''' </summary>
    Public Sub loadPayList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim SeriesConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim MasterCodes As GALRAZO.MasterService = AppGlobals.MasterData
        Dim CompanyConfig As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        Const DisplayDate As String = CompanyDateTypeAD
        Dim tmpOption As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig
        ' ReportReload is set True further down on every load that passes this point, so with
        ' RefreshReport ticked a second call only sets both globals, hides the progress bar and
        ' pumps pending messages, leaving the list and footers as they are.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Assigning -1 to a String stores the text "-1". With All Series and the tag group enabled
        ' it becomes the contents of "seriescode in (...)", so if no master1 row is found both
        ' queries are filtered to seriescode -1.
        Dim TagSeriesCode As String = -1
        If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim RecR As New ADODB.Recordset
            RecR.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            ' TagSeriesGroup is concatenated unquoted, so it must be numeric text. The p1 of the
            ' matching mastertype 51 record is later inserted as-is into the IN list of both
            ' queries.
            Dim SqlStr As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanyConfig.GeneralDetails.TagSeriesGroup & " "
            RecR = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            If RecR.RecordCount > 0 Then
                TagSeriesCode = RecR.Fields("p1").Value
            End If
        End If

        ' All twenty flags start False. They decide only which optional-field headers are added;
        ' the row values from vchotherinfo are written without looking at them.
        Dim Op1, Op2, Op3, Op4, Op5, Op6, Op7, Op8, Op9, Op10, Op11, Op12, Op13, Op14, Op15, Op16, Op17, Op18, Op19, Op20 As Boolean

        ' Only a specific series has an optional-field setup. With All Series tmpOption stays at
        ' its default and the generic Op1 to Op20 headers are used instead.
        If ReportFilters(0) <> "--All Series--" Then
            ' The series name is turned into a code with 19, the same number both queries use for
            ' vchtype. The flags are cumulative: OptFld = n switches on Op1 through Opn. For
            ' example, OptFld 3 adds headers from udtMasterOptionalFld(0), (1) and (2). Any value
            ' outside 1 to 20 leaves every flag off.
            tmpOption = SeriesConfig.LoadVoucherSeriesConfig(MasterCodes.MasterSeriesName2Code(ReportFilters(0), 19), "OptionalWindow", 0)
            If tmpOption.OptFld = 1 Then
                Op1 = True
            ElseIf tmpOption.OptFld = 2 Then
                Op1 = True
                Op2 = True
            ElseIf tmpOption.OptFld = 3 Then
                Op1 = True
                Op2 = True
                Op3 = True
            ElseIf tmpOption.OptFld = 4 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
            ElseIf tmpOption.OptFld = 5 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
            ElseIf tmpOption.OptFld = 6 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
            ElseIf tmpOption.OptFld = 7 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
            ElseIf tmpOption.OptFld = 8 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
            ElseIf tmpOption.OptFld = 9 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
            ElseIf tmpOption.OptFld = 10 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
            ElseIf tmpOption.OptFld = 11 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
            ElseIf tmpOption.OptFld = 12 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
            ElseIf tmpOption.OptFld = 13 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
            ElseIf tmpOption.OptFld = 14 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
            ElseIf tmpOption.OptFld = 15 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
            ElseIf tmpOption.OptFld = 16 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
            ElseIf tmpOption.OptFld = 17 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
            ElseIf tmpOption.OptFld = 18 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
            ElseIf tmpOption.OptFld = 19 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
                Op19 = True
            ElseIf tmpOption.OptFld = 20 Then
                Op1 = True
                Op2 = True
                Op3 = True
                Op4 = True
                Op5 = True
                Op6 = True
                Op7 = True
                Op8 = True
                Op9 = True
                Op10 = True
                Op11 = True
                Op12 = True
                Op13 = True
                Op14 = True
                Op15 = True
                Op16 = True
                Op17 = True
                Op18 = True
                Op19 = True
                Op20 = True
            End If
        End If

        ' Marked before the list is rebuilt, so the guard at the top stops the next call while
        ' RefreshReport is ticked.
        ReportReload = True
        LableHading.Text = "List of Payment Voucher"
        ' Items and columns are both cleared so column indexes restart at 0. Throw_Total_Footer
        ' and the row arrays rely on those indexes.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call SetFooterHeaderCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim tmpCnt As Integer = 0
        Dim LastCol As Integer = 0

        ' Column order is Date 0, Vch No 1, optional GST Nature and Mobile, then Account, Debit,
        ' Credit and Short Narration. The row code derives its indexes from the same two flags (6
        ' and 4), so any change here must be matched there.
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)

        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100)
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100)
        End If


        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Short Narration", 240)

        ' Optional-field headers go after Short Narration. A specific series gets one captioned
        ' header per enabled flag, in order. All Series gets twenty fixed headers.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If Op1 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op2 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op3 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op4 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op5 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op6 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If

                If Op7 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op8 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op9 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op10 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op11 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op12 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op13 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op14 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op15 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op16 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op17 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op18 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op19 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If Op20 = True Then
                    MastList.Columns.Add(tmpOption.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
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

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True

        ' One row's cell texts, indexes 0 to 70, reused for every row. New ListViewItem(ColHd)
        ' makes the first element the item text and the rest subitems, so each added row carries
        ' all 71 cells.
        Dim ColHd(70) As String
        Call ResetListViewColumnNo("PayList", MastList)

        Dim CntEnt As Long = 0
        Dim CntEntTotal As Long = 0
        ' Counts vouchers, not lines: the inner select groups matching tran2 lines by vchcode and
        ' the outer count counts those groups. The result goes into each row's Tag as the voucher
        ' total.
        Dim SqlStr9 = " select count(vchcode) as entryno from(select vchcode from tran2 where vchtype=" & 19 & " "
        If ReportFilters(9) = "N" Then
            ' With filter 9 = "N", only vouchers whose tran1 row has v40 <> 0 or approvalstatus =
            ' 0 are kept. The main query below applies the same condition so the count and the
            ' rows agree.
            SqlStr9 = SqlStr9 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype=" & 19 & " )  "
        End If
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlStr9 = SqlStr9 & " and seriescode in (" & TagSeriesCode & ") "
            End If
        Else
            SqlStr9 = SqlStr9 & " and seriescode = " & MasterCodes.MasterSeriesName2Code(ReportFilters(0), 19) & "  "
        End If
        ' Both bounds are inclusive and come from filters 1 and 2 through CDate, so those entries
        ' must be parseable dates or CDate throws.
        SqlStr9 = SqlStr9 & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & _
                    "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "
        Dim Rec9 As New ADODB.Recordset
        ' Both branches close the derived table "v". The t1 value is passed as a parameter for the
        ' "?" here. The main query below quotes the same value inline instead.
        If ReportFilters(5) <> "All" Then
            SqlStr9 = SqlStr9 & "  and vchcode in (select vchcode from tran1 where t1=?)  group by vchcode ) as v  "
            Rec9 = AccountingVoucherUDT.RunParamQuery(SqlStr9, New Object() {CStr(ReportFilters(5))})
        Else
            SqlStr9 = SqlStr9 & "  group by vchcode ) as v  "
            Rec9 = QueryExecutor.RunSqlQueryReturn(SqlStr9, 1)
        End If
        ' If no voucher matches, CntEnt stays 0.
        If Rec9.RecordCount > 0 Then
            CntEnt = Rec9.Fields("entryno").Value
        End If

        ' One result row per tran2 line. approvalstatus here is tran1.v40 under an alias, not the
        ' tran1 approvalstatus column used in the filter. AccName reads whichever master1 column
        ' filter 3 names, and mobileno comes from master1.t18 on the srno = 1 row.
        Dim SqlStr3 = "  select seriescode,dated,vchcode,vchno,narration1,t1,v3 as Amount,(select v40 from tran1 where vchcode= tran2.vchcode) as approvalstatus,"
        SqlStr3 = SqlStr3 & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select " & ReportFilters(3) & " from master1 where code=tran2.mastercode1) as AccName ,"
        SqlStr3 = SqlStr3 & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno"
        SqlStr3 = SqlStr3 & "  from tran2   where vchtype=19  "
        If ReportFilters(9) = "N" Then
            SqlStr3 = SqlStr3 & " and vchcode in (select vchcode from tran1 where (v40 <> 0 or approvalstatus=0) and vchtype =" & 19 & " )  "
        End If
        SqlStr3 = SqlStr3 & " and dated >= " & GetSQLDateString(CDate(ReportFilters(1)), 0, False) & _
                    "  and dated <= " & GetSQLDateString(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(0) = "--All Series--" Then
            If CompanyConfig.GeneralDetails.EnableTagSeriesGroup = True Then
                SqlStr3 = SqlStr3 & " and seriescode in (" & TagSeriesCode & ") "
            End If
        Else
            SqlStr3 = SqlStr3 & " and seriescode = " & MasterCodes.MasterSeriesName2Code(ReportFilters(0), 19) & "  "
        End If

        If ReportFilters(5) = "All" Then
            SqlStr3 = SqlStr3 & "   "
        ElseIf ReportFilters(5) <> "All" Then
            ' Single quotes in the value are doubled so it stays one SQL string literal.
            SqlStr3 = SqlStr3 & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') "
        End If
        ' Sorting by dated, vchno, vchcode, srno keeps each voucher's lines next to each other and
        ' in line order. The loop below starts a new voucher only when vchcode changes between
        ' consecutive rows.
        SqlStr3 = SqlStr3 & "   order by dated,vchno,vchcode,srno "

        ' Despite its name, this holds the previous row's vchcode. It starts at a non-integer
        ' sentinel so the first row is treated as the start of a voucher.
        Dim AmountTotal As Double = "99999999999.99"
        Dim Rec3 As New ADODB.Recordset
        Rec3 = QueryExecutor.RunSqlQueryReturn(SqlStr3, 1)
        Dim AccName As String = ""
        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)
        ' When the company date type equals CompanyDateTypeAD, dates go through ConvertDate;
        ' otherwise they are shown as dd-MM-yyyy. The same choice is made for each row's Date
        ' cell.
        If AppGlobals.Comp_CompanyDateType = DisplayDate Then
            Lbl_Header5.Text = "From : " & ConvertDate(ReportFilters(1)) & " To : " & ConvertDate(ReportFilters(2))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If


        Dim percReport As Integer = 1

        Dim ColCnt As Double
        ' Both start at 0, so the LastVchCode >= 0 test below also passes on the first row, when
        ' no earlier voucher exists yet.
        Dim LastVchCode As Long
        Dim LastSeriesCode As Long

        While Rec3.EOF = False
            ' Checked before each row. Leaving here keeps the rows added so far and does not hide
            ' the progress bar.
            If AppGlobals.reportAbort = True Then
                Exit Sub
            End If
            ' percReport starts at 1, so the bar reaches 100 on the last row. For example, with
            ' 200 rows, row 100 sets 50. The query must return a nonzero RecordCount, which holds
            ' inside this loop.
            PrgressBar.Value = (percReport / Rec3.RecordCount) * 100
            percReport = percReport + 1

            ' Every cell is blanked so values from the previous row, including optional fields at
            ' index 8 and above, do not carry over.
            ColHd(0) = ""
            ColHd(1) = ""
            ColHd(2) = ""
            ColHd(3) = ""
            ColHd(4) = ""
            ColHd(5) = ""
            ColHd(6) = ""
            ColHd(7) = ""
            For i As Integer = 8 To UBound(ColHd)
                ColHd(i) = ""
            Next

            ColCnt = 0

            ' A change of vchcode marks the first line of a new voucher: it gets the date, number
            ' and optional GST and mobile cells. Later lines of the same voucher leave those cells
            ' blank.
            If AmountTotal <> Rec3.Fields("vchcode").Value Then

                ' Ordinal of the current voucher within this report, written into each row's Tag
                ' beside the CntEnt total.
                CntEntTotal = CntEntTotal + 1

                ' The previous voucher's narration rows are added before the first line of the
                ' next voucher. Each tran1 row with non-blank narration1, and then narration2,
                ' gives one extra list row.
                If ReportFilters(7) = "Y" And LastVchCode >= 0 Then
                    Dim SqlNarr1 = "select narration1 from tran1 "
                    SqlNarr1 = SqlNarr1 & " where  vchcode=" & LastVchCode
                    Dim ColNarr1 As Long = 0
                    Dim RecNarr1 As New ADODB.Recordset
                    RecNarr1 = QueryExecutor.RunSqlQueryReturn(SqlNarr1, 1)
                    Do While RecNarr1.EOF = False
                        ColHd(0) = ""
                        ColHd(1) = ""
                        ColHd(2) = ""
                        ColHd(3) = ""
                        ColHd(4) = ""
                        ColHd(5) = ""
                        ColHd(6) = ""
                        ColHd(7) = ""
                        If Len(Trim(RecNarr1.Fields("narration1").Value)) > 0 Then
                            ' The narration text goes into the Account column: index 2, plus one
                            ' for GST Nature and one for Mobile. For example, with both on it
                            ' lands in cell 4.
                            ColNarr1 = 2
                            If ReportFilters(6) = "Y" Then
                                ColNarr1 = ColNarr1 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                ColNarr1 = ColNarr1 + 1
                            End If
                            ColHd(ColNarr1) = RecNarr1.Fields("narration1").Value
                            Dim lvi3 As New ListViewItem(ColHd)
                            ' Narration rows carry only "vchcode;seriescode", while line rows
                            ' carry five fields. Code that reads Tag has to allow for both forms.
                            lvi3.Tag = LastVchCode & ";" & LastSeriesCode
                            MastList.Items.Add(lvi3)
                        End If
                        RecNarr1.MoveNext()
                    Loop

                    Dim SqlNarr2 = "select narration2 from tran1 "
                    SqlNarr2 = SqlNarr2 & " where  vchcode=" & LastVchCode
                    Dim ColNarr2 As Long = 0
                    Dim RecNarr2 As New ADODB.Recordset
                    RecNarr2 = QueryExecutor.RunSqlQueryReturn(SqlNarr2, 1)
                    Do While RecNarr2.EOF = False
                        ColHd(0) = ""
                        ColHd(1) = ""
                        ColHd(2) = ""
                        ColHd(3) = ""
                        ColHd(4) = ""
                        ColHd(5) = ""
                        ColHd(6) = ""
                        ColHd(7) = ""
                        If Len(Trim(RecNarr2.Fields("narration2").Value)) > 0 Then
                            ColNarr2 = 2
                            If ReportFilters(6) = "Y" Then
                                ColNarr2 = ColNarr2 + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                ColNarr2 = ColNarr2 + 1
                            End If
                            ColHd(ColNarr2) = RecNarr2.Fields("narration2").Value
                            Dim lvi3 As New ListViewItem(ColHd)
                            lvi3.Tag = LastVchCode & ";" & LastSeriesCode
                            MastList.Items.Add(lvi3)
                        End If
                        RecNarr2.MoveNext()

                    Loop

                End If

                ' Date and voucher number are written only on a voucher's first line.
                tmpCnt = 0
                If AppGlobals.Comp_CompanyDateType = DisplayDate Then
                    ColHd(0) = ConvertDate(Rec3.Fields("dated").Value)
                Else
                    ColHd(0) = Format(Rec3.Fields("dated").Value, "dd-MM-yyyy")
                End If

                ColHd(1) = Trim(Rec3.Fields("vchno").Value)
                ColCnt = 2

                If ReportFilters(6) = "Y" Then
                    ColHd(ColCnt) = Rec3.Fields("gstNature").Value
                    ColCnt = ColCnt + 1
                End If

                If ReportFilters(4) = "Y" Then
                    ColHd(ColCnt) = Rec3.Fields("mobileno").Value
                    ColCnt = ColCnt + 1
                End If
            Else
                ' Follow-on line of the same voucher: the leading cells stay blank, but ColCnt
                ' still advances past the optional GST and Mobile columns so Account lines up.
                tmpCnt = 1
                ColHd(0) = ""
                ColHd(1) = ""

                ColCnt = 2

                If ReportFilters(6) = "Y" Then
                    ColHd(ColCnt) = ""
                    ColCnt = ColCnt + 1
                End If

                If ReportFilters(4) = "Y" Then
                    ColHd(ColCnt) = ""
                    ColCnt = ColCnt + 1
                End If

            End If


            ' Recorded after the new-voucher check, so the next iteration compares against this
            ' row and emits this voucher's narrations when it changes.
            LastSeriesCode = Rec3.Fields("seriescode").Value
            LastVchCode = Rec3.Fields("vchcode").Value
            AmountTotal = Rec3.Fields("vchcode").Value

            ' A null account name keeps the previous row's AccName instead of clearing it.
            If IsDBNull(Rec3.Fields("AccName").Value) = False Then
                AccName = Rec3.Fields("AccName").Value
            End If

            ColHd(ColCnt) = AccName
            ColCnt = ColCnt + 1

            ' ColCnt now points at Debit. A non-negative Amount skips to Credit, and a negative
            ' one is negated into Debit. For example, with no GST or Mobile columns (Account 2,
            ' Debit 3, Credit 4), Amount 500 goes to cell 4 and -200 shows as 200 in cell 3. Both
            ' paths leave ColCnt at Credit.
            If Rec3.Fields("Amount").Value >= 0 Then
                ColCnt = ColCnt + 1
                ColHd(ColCnt) = GetRoundDoff(Rec3.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                ' The footer entry is seeded with 0 when blank so CDbl below does not fail on
                ' empty text.
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                ' Totals are accumulated per column index, so they sit under the Debit or Credit
                ' column. They round to 2 places, while the cell uses CurrencyDecimalPlace.
                Throw_Total_Footer(ColCnt) = GetRoundDoff(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(Rec3.Fields("Amount").Value), 2)

            ElseIf Rec3.Fields("Amount").Value < 0 Then
                ColHd(ColCnt) = GetRoundDoff(Rec3.Fields("Amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(ColCnt))) = 0 Then
                    Throw_Total_Footer(ColCnt) = 0
                End If
                Throw_Total_Footer(ColCnt) = GetRoundDoff(CDbl(Throw_Total_Footer(ColCnt)) + CDbl(Rec3.Fields("Amount").Value * (-1)), 2)
                ColCnt = ColCnt + 1
            End If
            ' Moves from Credit to Short Narration, which holds the line's tran2.t1. ColCnt then
            ' points at the first optional-field column.
            ColCnt = ColCnt + 1
            ColHd(ColCnt) = Rec3.Fields("t1").Value
            ColCnt = ColCnt + 1

            ' A query runs for every line, not once per voucher. When a vchotherinfo row exists,
            ' op1 to op20 fill twenty consecutive cells whatever the Op flags are. If no row
            ' exists those cells stay blank.
            If ReportFilters(8) = "Y" Then
                Dim SqlStrOpt As String = "select * from vchotherinfo where vchcode=" & Rec3.Fields("vchcode").Value & ""
                Dim RecOpt As New ADODB.Recordset
                RecOpt = QueryExecutor.RunSqlQueryReturn(SqlStrOpt, 1)
                If RecOpt.RecordCount > 0 Then
                    ColHd(ColCnt) = RecOpt.Fields("op1").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op2").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op3").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op4").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op5").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op6").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op7").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op8").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op9").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op10").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op11").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op12").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op13").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op14").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op15").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op16").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op17").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op18").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op19").Value
                    ColCnt = ColCnt + 1
                    ColHd(ColCnt) = RecOpt.Fields("op20").Value
                    ColCnt = ColCnt + 1
                End If
            End If

            Dim lvi As New ListViewItem(ColHd)
            ' Tag format is "vchcode;seriescode;19;voucher ordinal;voucher count;", with a
            ' trailing separator.
            lvi.Tag = Rec3.Fields("vchcode").Value & ";" & Rec3.Fields("seriescode").Value & ";" & 19 & ";" & CntEntTotal & ";" & CntEnt & ";"
            ' Only when all approval states are shown (filter 9 = "Y") are rows whose tran1.v40 is
            ' 0 drawn in maroon.
            If ReportFilters(9) = "Y" And Rec3.Fields("approvalstatus").Value = 0 Then
                lvi.ForeColor = Color.Maroon
            End If
            MastList.Items.Add(lvi)

            Rec3.MoveNext()
        End While

        ' The loop emits narrations only when the next voucher starts, so the last voucher's
        ' narration rows are added here. Inside the loop LastVchCode is 0 only on the first row,
        ' so after any rows it holds the final voucher's code.
        If ReportFilters(7) = "Y" And LastVchCode >= 0 Then
            ' Cells 8 and above still hold the last line's optional values, and the narration
            ' loops below clear only 0 to 7.
            For i As Integer = 8 To UBound(ColHd)
                ColHd(i) = ""
            Next
            Dim SqlNarr1 = "select narration1 from tran1 "
            SqlNarr1 = SqlNarr1 & " where  vchcode=" & LastVchCode
            Dim ColNarr1 As Long = 0
            Dim RecNarr1 As New ADODB.Recordset
            RecNarr1 = QueryExecutor.RunSqlQueryReturn(SqlNarr1, 1)
            Do While RecNarr1.EOF = False
                ColHd(0) = ""
                ColHd(1) = ""
                ColHd(2) = ""
                ColHd(3) = ""
                ColHd(4) = ""
                ColHd(5) = ""
                ColHd(6) = ""
                ColHd(7) = ""
                If Len(Trim(RecNarr1.Fields("narration1").Value)) > 0 Then
                    ColNarr1 = 2
                    If ReportFilters(6) = "Y" Then
                        ColNarr1 = ColNarr1 + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        ColNarr1 = ColNarr1 + 1
                    End If
                    ColHd(ColNarr1) = RecNarr1.Fields("narration1").Value
                    Dim lvi3 As New ListViewItem(ColHd)
                    lvi3.Tag = LastVchCode & ";" & LastSeriesCode
                    MastList.Items.Add(lvi3)
                End If
                RecNarr1.MoveNext()
            Loop

            Dim SqlNarr2 = "select narration2 from tran1 "
            SqlNarr2 = SqlNarr2 & " where  vchcode=" & LastVchCode
            Dim ColNarr2 As Long = 0
            Dim RecNarr2 As New ADODB.Recordset
            RecNarr2 = QueryExecutor.RunSqlQueryReturn(SqlNarr2, 1)
            Do While RecNarr2.EOF = False
                ColHd(0) = ""
                ColHd(1) = ""
                ColHd(2) = ""
                ColHd(3) = ""
                ColHd(4) = ""
                ColHd(5) = ""
                ColHd(6) = ""
                ColHd(7) = ""
                If Len(Trim(RecNarr2.Fields("narration2").Value)) > 0 Then
                    ColNarr2 = 2
                    If ReportFilters(6) = "Y" Then
                        ColNarr2 = ColNarr2 + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        ColNarr2 = ColNarr2 + 1
                    End If
                    ColHd(ColNarr2) = RecNarr2.Fields("narration2").Value
                    Dim lvi3 As New ListViewItem(ColHd)
                    lvi3.Tag = LastVchCode & ";" & LastSeriesCode
                    MastList.Items.Add(lvi3)
                End If
                RecNarr2.MoveNext()

            Loop

        End If


        ' Same exit state as the early return: both globals set True and the bar hidden. This
        ' method never sets reportAbort back to False.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
