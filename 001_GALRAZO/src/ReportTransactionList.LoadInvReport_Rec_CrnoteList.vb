' Fills a ListView with one row per voucher line for the voucher type picked by ReportID, read
' from tran2 and tran1 with account names from master1 and optional values from vchotherinfo. The
' ReportFilters array drives the whole method: the series, the date range, which extra columns
' appear, approval handling, narration rows and rows for vouchers that have no lines. Columns are
' added first, and each row is then built so that its cells line up with them. A count query
' supplies the voucher total stored in every row's Tag, and running amount totals build up in
' Throw_Total_Footer. The method works through the AppGlobals flags reportAbort and tmpentercnt,
' which it sets on exit.
Partial Public Class ReportTransactionList

    Public Sub LoadInvReport_Rec_CrnoteList(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean, ByRef ReportID As String)
        ' One-based row counter for the progress bar. It is set to 1 just before the loop and goes
        ' up once per main row.
        Dim tmpentercnt As Long
        Dim modVoucherConfig As GALRAZO.ConfigurationInfo = AppGlobals.Configuration
        Dim CompanySetup As GALRAZO.UserControl.udtUserControl = AppGlobals.UserRights
        ' Compared with AppGlobals.Comp_CompanyDateType. When they match, dates are shown through
        ' ConvDateToBS, both in the header and in each row; otherwise they are shown as
        ' dd-MM-yyyy.
        Const F_F As String = CompanyDateTypeAD
        ' Filled only when a single series is chosen. Its OptFld count and udtMasterOptionalFld
        ' captions decide which named optional columns are added.
        Dim tmpOptionalName As GALRAZO.ConfigurationInfo.udtVoucherSeriesConfig

        ' ReportReload is set to True below, before the list is rebuilt. A later call made while
        ' RefreshReport is checked therefore stops here: it raises both AppGlobals flags, hides
        ' the bar and returns without touching the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        '*****************
        'step 1 : check its group
        Dim strtmpseries As String = -1

        ' When series grouping is on, p1 of the configured group record is used as the text inside
        ' a later "seriescode in (...)" clause. If no record is found, strtmpseries keeps its
        ' starting value of -1.
        If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
            Dim rs9 As New ADODB.Recordset
            rs9.CursorLocation = ADODB.CursorLocationEnum.adUseClient
            Dim sqlstr As String = "select top 1 p1 from master1  where mastertype=51 and code =" & CompanySetup.GeneralDetails.TagSeriesGroup & " "
            rs9 = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
            If rs9.RecordCount > 0 Then
                strtmpseries = rs9.Fields("p1").Value
            End If
        End If

        '-------------------------------------------------------------------------------------
        'STEP 02 : GET OPTIONAL FIELD STATUS
        Dim show1 As Boolean
        Dim show2 As Boolean
        Dim show3 As Boolean
        Dim show4 As Boolean
        Dim show5 As Boolean
        Dim show6 As Boolean
        Dim show7 As Boolean
        Dim show8 As Boolean
        Dim show9 As Boolean
        Dim show10 As Boolean
        Dim show11 As Boolean
        Dim show12 As Boolean
        Dim show13 As Boolean
        Dim show14 As Boolean
        Dim show15 As Boolean
        Dim show16 As Boolean
        Dim show17 As Boolean
        Dim show18 As Boolean
        Dim show19 As Boolean
        Dim show20 As Boolean

        ' Maps ReportID to the vchtype code used in every query below. For an unknown ReportID it
        ' stays 0, and no heading text is set.
        Dim AccountType As Long = 0
        If ReportID = "RecList" Then AccountType = 14
        If ReportID = "PayList" Then AccountType = 19
        If ReportID = "JourList" Then AccountType = 16
        If ReportID = "ContraList" Then AccountType = 15
        If ReportID = "DrNoteList" Then AccountType = 17
        If ReportID = "CrNoteList" Then AccountType = 18

        ' ReportFilters(0) holds a series name, and "--All Series--" means no single series. The
        ' name is turned into a series code for this voucher type before its optional-field setup
        ' is loaded.
        If ReportFilters(0) <> "--All Series--" Then
            tmpOptionalName = modVoucherConfig.LoadVoucherSeriesConfig(MasterData.MasterSeriesName2Code(ReportFilters(0), AccountType), "OptionalWindow", 0)
            ' OptFld N turns on show1 to showN. For example, 3 enables the captions at indexes 0
            ' to 2. A value of 0 or anything above 20 leaves every flag False, so no captioned
            ' columns are added.
            If tmpOptionalName.OptFld = 1 Then
                show1 = True
            ElseIf tmpOptionalName.OptFld = 2 Then
                show1 = True
                show2 = True
            ElseIf tmpOptionalName.OptFld = 3 Then
                show1 = True
                show2 = True
                show3 = True
            ElseIf tmpOptionalName.OptFld = 4 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
            ElseIf tmpOptionalName.OptFld = 5 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
            ElseIf tmpOptionalName.OptFld = 6 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
            ElseIf tmpOptionalName.OptFld = 7 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
            ElseIf tmpOptionalName.OptFld = 8 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
            ElseIf tmpOptionalName.OptFld = 9 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
            ElseIf tmpOptionalName.OptFld = 10 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
            ElseIf tmpOptionalName.OptFld = 11 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
            ElseIf tmpOptionalName.OptFld = 12 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
            ElseIf tmpOptionalName.OptFld = 13 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
            ElseIf tmpOptionalName.OptFld = 14 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
            ElseIf tmpOptionalName.OptFld = 15 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
            ElseIf tmpOptionalName.OptFld = 16 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
                show16 = True
            ElseIf tmpOptionalName.OptFld = 17 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
                show16 = True
                show17 = True
            ElseIf tmpOptionalName.OptFld = 18 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
                show16 = True
                show17 = True
                show18 = True
            ElseIf tmpOptionalName.OptFld = 19 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
                show16 = True
                show17 = True
                show18 = True
                show19 = True
            ElseIf tmpOptionalName.OptFld = 20 Then
                show1 = True
                show2 = True
                show3 = True
                show4 = True
                show5 = True
                show6 = True
                show7 = True
                show8 = True
                show9 = True
                show10 = True
                show11 = True
                show12 = True
                show13 = True
                show14 = True
                show15 = True
                show16 = True
                show17 = True
                show18 = True
                show19 = True
                show20 = True
            End If
        End If

        '----------------------------------------------
        ReportReload = True
        ' Items and columns are cleared so that the column list can be rebuilt from the current
        ' filters before any row is added.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        'set the caption
        ShowRepHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


        Dim i As Integer = 0
        Dim ColPos As Integer = 0

        '----------------------------------------
        If ReportID = "RecList" Then
            LableHading.Text = "List of Receipt Vouchers"
        ElseIf ReportID = "PayList" Then
            LableHading.Text = "List of Payment Voucher"
        ElseIf ReportID = "JourList" Then
            LableHading.Text = "List of Journal Vouchers"
        ElseIf ReportID = "ContraList" Then
            LableHading.Text = "List of Contra Vouchers"
        ElseIf ReportID = "DrNoteList" Then
            LableHading.Text = "List of Debit Note"
        ElseIf ReportID = "CrNoteList" Then
            LableHading.Text = "List of Credit Note"
        End If

        ' When unapproved vouchers are included, an untitled 15-pixel column comes first and holds
        ' the "*" marker. Every later cell index then moves up by one.
        If ReportFilters(9) = "Y" Then
            MastList.Columns.Add("", 15, HorizontalAlignment.Center)
        End If
        MastList.Columns.Add("Date", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Vch No", 100, HorizontalAlignment.Center)
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("GST Nature", 100, HorizontalAlignment.Left)
        End If
        If ReportFilters(4) = "Y" Then
            MastList.Columns.Add("Mobile No.", 100, HorizontalAlignment.Left)
        End If
        MastList.Columns.Add("Account", 200, HorizontalAlignment.Left)
        ' Debit notes (17) and credit notes (18) get a single Total Amount column. The other types
        ' get separate Debit and Credit columns, filled by the sign split in the row loop.
        If AccountType = 17 Or AccountType = 18 Then
            MastList.Columns.Add("Total Amount", 100, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Short Narration", 240, HorizontalAlignment.Left)
        ' For a single series, one column is added per enabled caption. For all series, twenty
        ' fixed Op1 to Op20 headings are used, because there is no single series setup to name
        ' them.
        If ReportFilters(8) = "Y" Then
            If ReportFilters(0) <> "--All Series--" Then
                If show1 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(0).Caption, 100, HorizontalAlignment.Right)
                End If
                If show2 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(1).Caption, 100, HorizontalAlignment.Right)
                End If
                If show3 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(2).Caption, 100, HorizontalAlignment.Right)
                End If
                If show4 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(3).Caption, 100, HorizontalAlignment.Right)
                End If
                If show5 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(4).Caption, 100, HorizontalAlignment.Right)
                End If
                If show6 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(5).Caption, 100, HorizontalAlignment.Right)
                End If
                If show7 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(6).Caption, 100, HorizontalAlignment.Right)
                End If
                If show8 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(7).Caption, 100, HorizontalAlignment.Right)
                End If
                If show9 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(8).Caption, 100, HorizontalAlignment.Right)
                End If
                If show10 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(9).Caption, 100, HorizontalAlignment.Right)
                End If
                If show11 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(10).Caption, 100, HorizontalAlignment.Right)
                End If
                If show12 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(11).Caption, 100, HorizontalAlignment.Right)
                End If
                If show13 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(12).Caption, 100, HorizontalAlignment.Right)
                End If
                If show14 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(13).Caption, 100, HorizontalAlignment.Right)
                End If
                If show15 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(14).Caption, 100, HorizontalAlignment.Right)
                End If
                If show16 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(15).Caption, 100, HorizontalAlignment.Right)
                End If
                If show17 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(16).Caption, 100, HorizontalAlignment.Right)
                End If
                If show18 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(17).Caption, 100, HorizontalAlignment.Right)
                End If
                If show19 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(18).Caption, 100, HorizontalAlignment.Right)
                End If
                If show20 = True Then
                    MastList.Columns.Add(tmpOptionalName.udtMasterOptionalFld(19).Caption, 100, HorizontalAlignment.Right)
                End If
            Else '---- IF SERIES = ALL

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


        ' Runs once the full column set exists, before any row is added.
        Call AddExcelColumnHeading(MastList)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList.MultiSelect = True
        ' Reused for every row and passed whole to each ListViewItem. The widest row uses 29
        ' slots: the marker, date, number, GST nature, mobile, account, two amounts, narration and
        ' twenty optional values. The remaining slots have no column to show in.
        Dim tmpItemArr(70) As String
        '--------------------------------

        MastList.EndUpdate()

        ' tmpentrycnt receives the distinct voucher count from the query below. tmpIndentCount
        ' numbers each voucher as it starts in the loop. Both go into every main row's Tag.
        Dim tmpentrycnt As Long = 0
        Dim tmpIndentCount As Long = 0
        Dim aSql45 As String

        ' This counts distinct vouchers through group by vchcode, using the same approval, series,
        ' date and GST nature conditions as the main query. It does not apply the cs condition or
        ' the missing-data rows.
        aSql45 = " select count(vchcode) as entryno from(select vchcode from tran2 where vchtype=" & AccountType & " "
        ' Filter 9 "N" keeps only vouchers whose tran1 approval status is 0 or 6. "Y" leaves every
        ' status in, and those rows are marked instead.
        If ReportFilters(9) = "N" Then
            aSql45 = aSql45 & " and vchcode in (select vchcode from tran1 where (approvalstatus=6 or approvalstatus=0) and vchtype=" & AccountType & " )  "
        End If
        ' With all series chosen, the series is only restricted when series grouping is on. It
        ' then uses the same strtmpseries list as the main query.
        If ReportFilters(0) = "--All Series--" Then
            If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
                aSql45 = aSql45 & " and seriescode in (" & strtmpseries & ") "
            End If
        Else
            aSql45 = aSql45 & " and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), AccountType) & "  "
        End If

        aSql45 = aSql45 & " and dated >= " & FormatDateForSQLQuery(CDate(ReportFilters(1)), 0, False) & _
                          "  and dated <= " & FormatDateForSQLQuery(CDate(ReportFilters(2)), 0, False) & " "
        If ReportFilters(5) <> "All" Then aSql45 = aSql45 & "  and vchcode in (select vchcode from tran1 where t1=?) "
        aSql45 = aSql45 & "  group by vchcode ) as v  "
        Dim rsEntryCount As ADODB.Recordset
        rsEntryCount = New ADODB.Recordset
        ' The count query carries a "?" placeholder whenever the GST-nature filter is set, so it
        ' has to go through RunParamQuery with that value. Without the filter it is plain SQL.
        If ReportFilters(5) <> "All" Then
            rsEntryCount = AccountingVoucherUDT.RunParamQuery(aSql45, New Object() {CStr(ReportFilters(5))})
        Else
            rsEntryCount = QueryExecutor.RunSqlQueryReturn(aSql45, 1)
        End If
        ' If the query returns no row, tmpentrycnt stays 0, and 0 is what goes into each row's
        ' Tag.
        If rsEntryCount.RecordCount > 0 Then
            tmpentrycnt = rsEntryCount.Fields("entryno").Value
        End If

        Dim sSql As String
        ' Each tran2 row brings the approval status and GST nature of its tran1 header through
        ' correlated subqueries. tran2.v3 is exposed as Amount, and its sign decides which amount
        ' column is used.
        sSql = " select * from ( select seriescode,dated,vchcode,vchno,narration1,tran2.t1,tran2.v3 as Amount,srno, " & _
               "(select ApprovalStatus from tran1 where vchcode= tran2.vchcode) as approvalstatus,"
        ' ReportFilters(3) names the master1 column shown as the account name. It passes through
        ' QuoteColumnName before being placed into the SQL.
        sSql = sSql & "  (select t1 from tran1 where vchcode=tran2.vchcode) as gstNature,(select " & QuoteColumnName(ReportFilters(3)) & " from master1 where code=tran2.mastercode1) as AccName ,"
        sSql = sSql & "  (select t18 from master1 where code=tran2.mastercode1 and srno=1) as mobileno"
        ' The left join gives master1 the alias m, which the text returned by cs(2, "m.") refers
        ' to further down. The join keeps lines whose master is missing, and their AccName then
        ' comes back null.
        sSql = sSql & "  from tran2 left join master1 as m on m.Code = tran2.Mastercode1 where vchtype= " & AccountType
        If ReportFilters(9) = "N" Then
            sSql = sSql & " and vchcode in (select vchcode from tran1 where (approvalstatus=6 or approvalstatus=0)" _
                & " and vchtype=" & AccountType & ")  "
        End If
        If ReportFilters(0) <> "--All Series--" Then
            sSql = sSql & "   and seriescode = " & MasterData.MasterSeriesName2Code(ReportFilters(0), AccountType) & " "
        Else
            If CompanySetup.GeneralDetails.EnableTagSeriesGroup = True Then
                sSql = sSql & " and seriescode in (" & strtmpseries & ") "
            End If
        End If

        ' Both date bounds are inclusive. They come from ReportFilters(1) and (2) and are
        ' converted with CDate, so both must parse as dates.
        sSql = sSql & " and dated >= " & FormatDateForSQLQuery(CDate(ReportFilters(1)), 0, False) & _
                      "  and dated <= " & FormatDateForSQLQuery(CDate(ReportFilters(2)), 0, False)

        sSql = sSql & "" & cs(2, "m.")


        'ADD CONDITION OF REPORT FILTER
        If ReportFilters(5) <> "All" Then
            ' The GST nature is written into the SQL as a literal, with every single quote
            ' doubled, unlike the parameter used in the count query.
            sSql = sSql & "  and tran2.vchcode in (select vchcode from tran1 where t1='" & Replace(CStr(ReportFilters(5)), "'", "''") & "') "
        End If

        ' Filter 10 "Y" adds one row for each tran1 voucher of this type that has no tran2 line.
        ' Its narration1 is set to DataMissingNT, which later colours the row red. This branch
        ' filters only on vchtype, so the series, date and approval conditions above do not apply
        ' to it.
        If ReportFilters(10) = "Y" Then
            '------------------------------------------
            sSql = sSql & " union all "
            sSql = sSql & " Select t1.SeriesCode as seriescode , t1.dated as dated,t1.vchcode as vchcode , t1.VchNo as vchno,'DataMissingNT' as narration1,'' as t1, '' "
            sSql = sSql & " as  Amount,0 as srno,approvalstatus , '' as gstnature,'' as accname,'' as mobileno  from tran1 as t1 left join tran2 as t2 on "
            sSql = sSql & " t2.vchcode = t1.vchcode where t2.vchcode is null and t1.vchtype = " & AccountType & ""
            '------------------------------------------
        End If

        ' Sorting by date, number and vchcode keeps all lines of a voucher next to each other, and
        ' srno orders them within it. The loop relies on this, because it starts a new voucher
        ' only when vchcode changes between rows that follow one another.
        sSql = sSql & " ) As v   order by dated,vchno,vchcode,srno "

        ' Starting value for the previous-vchcode comparison. The first row opens a new voucher
        ' unless its vchcode equals this number.
        Dim tmpVchCode As Double = "99999999999.99"
        Dim rsListReport As ADODB.Recordset
        rsListReport = New ADODB.Recordset
        rsListReport = QueryExecutor.RunSqlQueryReturn(sSql, 1)

        Lbl_Header4.Text = "Series Name : " & ReportFilters(0)

        If AppGlobals.Comp_CompanyDateType = F_F Then
            Lbl_Header5.Text = "From : " & ConvDateToBS(CDate(ReportFilters(1))) & " To : " & ConvDateToBS(CDate(ReportFilters(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        ' The marker column only exists when unapproved vouchers are included, so the footer
        ' explaining "*" is set only then.
        If ReportFilters(9) = "Y" Then
            Lbl_Footer3.Text = " * Unapproved Vouchers "
            Lbl_Footer3.ForeColor = Color.Maroon
        End If

        '*******************************
        Dim tmpFirstPrev_Vchcode As Long = 0
        ' Together with tmpFirstPrev_Vchcode, this holds the voucher most recently written, whose
        ' narrations are added when the next voucher starts. Both start at 0, so the >= 0 guard is
        ' true at the first change as well, and the narration queries then run for vchcode 0.
        Dim tmpFirstPrev_Seriescode As Long = 0
        ' Cell index of the next value in tmpItemArr. It restarts at 0 for every row and goes up
        ' once per filled column, so cells follow the column order built above.
        Dim Opcnt As Double

        tmpentercnt = 1


        Do While Not rsListReport.EOF
            ' This method never clears reportAbort, and it sets it to True on exit. The caller
            ' must reset the flag before calling, or the loop stops at its first row. An abort
            ' returns at once: the bar stays visible and the closing narration rows and flag
            ' updates are skipped.
            If AppGlobals.reportAbort = True Then Exit Sub

            ' Example: with 4 rows the bar reads 25, 50, 75 and then 100. With no rows the loop
            ' body never runs, so RecordCount is never used as a divisor.
            PrgressBar.Value = (tmpentercnt / rsListReport.RecordCount) * 100        'bar % with respect to number of records
            tmpentercnt = tmpentercnt + 1

            ' Only slots 0 to 7 are blanked here. Later slots are written again as the row is
            ' built.
            tmpItemArr(0) = ""
            tmpItemArr(1) = ""
            tmpItemArr(2) = ""
            tmpItemArr(3) = ""
            tmpItemArr(4) = ""
            tmpItemArr(5) = ""
            tmpItemArr(6) = ""
            tmpItemArr(7) = ""
            Opcnt = 0
            ' A change of vchcode marks the first line of a voucher. That line carries the date,
            ' number, GST nature and mobile, while the following lines leave those cells blank.
            If tmpVchCode <> rsListReport.Fields("vchcode").Value Then
                tmpIndentCount = tmpIndentCount + 1
                ' With narrations enabled, the previous voucher's tran1 narrations are added
                ' before this voucher's first line, so they appear under the previous voucher's
                ' lines. The last voucher is handled after the loop.
                If ReportFilters(7) = "Y" And tmpFirstPrev_Vchcode >= 0 Then
                    Dim rs7 As New ADODB.Recordset
                    Dim sSql7 As String
                    sSql7 = "select narration1 from tran1 "
                    sSql7 = sSql7 & " where  vchcode=" & tmpFirstPrev_Vchcode
                    rs7 = QueryExecutor.RunSqlQueryReturn(sSql7, 1)
                    Dim locali As Long = 0
                    Do While Not rs7.EOF
                        ' The whole array is cleared so that a narration row shows only its text
                        ' and no values left from the voucher row.
                        For clr As Integer = 0 To UBound(tmpItemArr)
                            tmpItemArr(clr) = ""
                        Next
                        ' Blank narrations are skipped. The text goes at index 2 plus one each for
                        ' the approval, GST nature and mobile columns. For example, with only the
                        ' GST nature and mobile shown it lands at index 4.
                        If Len(Trim(rs7.Fields("narration1").Value)) > 0 Then '--- ADD VALIDATION TO REMOVE BLANK NARRATION
                            locali = 2
                            If ReportFilters(9) = "Y" Then
                                locali = locali + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                locali = locali + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                locali = locali + 1
                            End If
                            tmpItemArr(locali) = rs7.Fields("narration1").Value
                            PrintItemtoGrid(MastList, tmpItemArr, rsListReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim ListEntryNarr As New ListViewItem(tmpItemArr)
                            ListEntryNarr.ForeColor = Color.Blue
                            ' Narration rows carry only "vchcode;seriescode" in their Tag, while
                            ' main rows carry five fields. This lets code that reads the Tag tell
                            ' the two apart.
                            ListEntryNarr.Tag = tmpFirstPrev_Vchcode & ";" & tmpFirstPrev_Seriescode
                            MastList.Items.Add(ListEntryNarr)

                        End If
                        rs7.MoveNext()
                    Loop

                    ' narration2 is placed in the same column as narration1, using the same offset
                    ' rule, and also in blue.
                    Dim sSql9 As String
                    sSql9 = "select narration2 from tran1 "
                    sSql9 = sSql9 & " where  vchcode=" & tmpFirstPrev_Vchcode
                    Dim localj As Long = 0
                    Dim rs9 As New ADODB.Recordset
                    rs9 = QueryExecutor.RunSqlQueryReturn(sSql9, 1)
                    Do While Not rs9.EOF
                        For clr As Integer = 0 To UBound(tmpItemArr)
                            tmpItemArr(clr) = ""
                        Next
                        If Len(Trim(rs9.Fields("narration2").Value)) > 0 Then '--- ADD VALIDATION TO REMOVE BLANK NARRATION
                            localj = 2
                            If ReportFilters(9) = "Y" Then
                                localj = localj + 1
                            End If
                            If ReportFilters(6) = "Y" Then
                                localj = localj + 1
                            End If
                            If ReportFilters(4) = "Y" Then
                                localj = localj + 1
                            End If
                            tmpItemArr(localj) = rs9.Fields("narration2").Value
                            PrintItemtoGrid(MastList, tmpItemArr, rsListReport.Fields("Vchcode").Value, 1, 1, 1, 0)
                            Dim ListEntryNarr As New ListViewItem(tmpItemArr)
                            ListEntryNarr.ForeColor = Color.Blue
                            ListEntryNarr.Tag = tmpFirstPrev_Vchcode & ";" & tmpFirstPrev_Seriescode
                            MastList.Items.Add(ListEntryNarr)
                        End If
                        rs9.MoveNext()
                    Loop
                End If
                i = 0
                If ReportFilters(9) = "Y" Then
                    ' Any status other than 0 or 6 gets "*" in the first column. This is checked
                    ' on every line of a voucher, not just the first.
                    If rsListReport.Fields("approvalstatus").Value <> 0 And rsListReport.Fields("approvalstatus").Value <> 6 Then
                        tmpItemArr(Opcnt) = "*"
                    End If
                    Opcnt = Opcnt + 1
                End If

                If AppGlobals.Comp_CompanyDateType = F_F Then
                    tmpItemArr(Opcnt) = ConvDateToBS(rsListReport.Fields("dated").Value)
                Else
                    tmpItemArr(Opcnt) = Format(rsListReport.Fields("dated").Value, "dd-MM-yyyy")
                End If
                Opcnt = Opcnt + 1
                ' The voucher number is trimmed before display.
                tmpItemArr(Opcnt) = Trim(rsListReport.Fields("vchno").Value)
                Opcnt = Opcnt + 1
                If ReportFilters(6) = "Y" Then
                    tmpItemArr(Opcnt) = rsListReport.Fields("gstNature").Value
                    Opcnt = Opcnt + 1
                End If
                If ReportFilters(4) = "Y" Then
                    tmpItemArr(Opcnt) = rsListReport.Fields("mobileno").Value
                    Opcnt = Opcnt + 1
                End If
            Else
                ' Continuation lines still move Opcnt past the date, number, GST and mobile cells.
                ' Without this, the account and amounts would shift left into the wrong columns.
                i = 1
                If ReportFilters(9) = "Y" Then
                    If rsListReport.Fields("approvalstatus").Value <> 0 And rsListReport.Fields("approvalstatus").Value <> 6 Then
                        tmpItemArr(Opcnt) = "*"
                    End If
                    Opcnt = Opcnt + 1
                End If
                tmpItemArr(Opcnt) = ""
                Opcnt = Opcnt + 1
                tmpItemArr(Opcnt) = ""
                Opcnt = Opcnt + 1
                If ReportFilters(6) = "Y" Then
                    tmpItemArr(Opcnt) = ""
                    Opcnt = Opcnt + 1
                End If
                If ReportFilters(4) = "Y" Then
                    tmpItemArr(Opcnt) = ""
                    Opcnt = Opcnt + 1
                End If
            End If

            ' The trackers are updated only after the previous voucher's narrations have been
            ' written. Moving this above those queries would attach the narration to the wrong
            ' voucher.
            tmpFirstPrev_Seriescode = rsListReport.Fields("seriescode").Value
            tmpFirstPrev_Vchcode = rsListReport.Fields("vchcode").Value
            tmpVchCode = rsListReport.Fields("vchcode").Value 'used for comparing the diff between voucher

            ' A line whose master record is missing, or a missing-data row, shows a blank account.
            If Not IsDBNull(rsListReport.Fields("AccName").Value) Then
                tmpItemArr(Opcnt) = rsListReport.Fields("AccName").Value
                Opcnt = Opcnt + 1
            Else
                tmpItemArr(Opcnt) = "" '- CURRENT
                Opcnt = Opcnt + 1
            End If
            ' Debit-note amounts are shown and totalled with the sign reversed, while credit notes
            ' keep their sign. For example, v3 values of -150.5 and -49.5 on a debit note show as
            ' 150.5 and 49.5 and add 200 to the footer.
            If AccountType = 17 Then
                tmpItemArr(Opcnt) = FRound(rsListReport.Fields("Amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                ' A blank footer slot is set to 0 before adding, so CDbl always has a number. The
                ' total then builds up with rounding to the currency's decimal places.
                If Len(Trim(Throw_Total_Footer(Opcnt))) = 0 Then Throw_Total_Footer(Opcnt) = 0
                Throw_Total_Footer(Opcnt) = FRound(CDbl(Throw_Total_Footer(Opcnt)) + CDbl(rsListReport.Fields("Amount").Value * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                Opcnt = Opcnt + 1
            ElseIf AccountType = 18 Then
                tmpItemArr(Opcnt) = FRound(rsListReport.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                If Len(Trim(Throw_Total_Footer(Opcnt))) = 0 Then Throw_Total_Footer(Opcnt) = 0
                Throw_Total_Footer(Opcnt) = FRound(CDbl(Throw_Total_Footer(Opcnt)) + CDbl(rsListReport.Fields("Amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                Opcnt = Opcnt + 1
            Else
                ' For the other voucher types, zero or positive amounts go in the Credit column
                ' and negative amounts go in Debit with the sign dropped. For example, -200 shows
                ' 200 under Debit and adds 200 to that column's footer total.
                If rsListReport.Fields("Amount").Value >= 0 Then
                    tmpItemArr(Opcnt) = ""
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = FRound(rsListReport.Fields("Amount").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Opcnt))) = 0 Then Throw_Total_Footer(Opcnt) = 0
                    Throw_Total_Footer(Opcnt) = FRound(CDbl(Throw_Total_Footer(Opcnt)) + CDbl(rsListReport.Fields("Amount").Value), DefaultInfoSettings.CurrencyDecimalPlace)
                    Opcnt = Opcnt + 1

                ElseIf rsListReport.Fields("Amount").Value < 0 Then

                    tmpItemArr(Opcnt) = FRound(rsListReport.Fields("Amount").Value * (-1), DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(Opcnt))) = 0 Then Throw_Total_Footer(Opcnt) = 0
                    Throw_Total_Footer(Opcnt) = FRound(CDbl(Throw_Total_Footer(Opcnt)) + CDbl(rsListReport.Fields("Amount").Value * (-1)), DefaultInfoSettings.CurrencyDecimalPlace)
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = ""
                    Opcnt = Opcnt + 1
                End If
            End If

            'actual narration..
            tmpItemArr(Opcnt) = rsListReport.Fields("t1").Value
            Opcnt = Opcnt + 1

            ' Optional values are read from vchotherinfo once per line, and all twenty op fields
            ' are always written. If a voucher has no vchotherinfo record, twenty blank cells are
            ' written instead.
            If ReportFilters(8) = "Y" Then

                Dim aSql1 As String = "select * from vchotherinfo where vchcode=" & rsListReport.Fields("vchcode").Value & ""

                Dim rs1 As New ADODB.Recordset
                rs1 = QueryExecutor.RunSqlQueryReturn(aSql1, 1)

                If rs1.RecordCount > 0 Then

                    tmpItemArr(Opcnt) = rs1.Fields("op1").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op2").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op3").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op4").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op5").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op6").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op7").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op8").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op9").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op10").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op11").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op12").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op13").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op14").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op15").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op16").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op17").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op18").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op19").Value
                    Opcnt = Opcnt + 1

                    tmpItemArr(Opcnt) = rs1.Fields("op20").Value
                    Opcnt = Opcnt + 1

                Else
                    For opi As Integer = 0 To 19
                        tmpItemArr(Opcnt + opi) = ""
                    Next
                End If
            End If

            PrintItemtoGrid(MastList, tmpItemArr, rsListReport.Fields("Vchcode").Value, 1, 1, 1, 0)
            Dim ListEntry As New ListViewItem(tmpItemArr)
            ' The main-row Tag is "vchcode;seriescode;vchtype;voucher sequence;voucher count;",
            ' with a trailing semicolon.
            ListEntry.Tag = rsListReport.Fields("vchcode").Value & ";" & rsListReport.Fields("seriescode").Value & ";" & AccountType & ";" & tmpIndentCount & ";" & tmpentrycnt & ";"
            ' Unapproved lines turn maroon. A missing-data row is set to red on the next line, so
            ' red wins when both apply.
            If ReportFilters(9) = "Y" And rsListReport.Fields("approvalstatus").Value <> 0 And rsListReport.Fields("approvalstatus").Value <> 6 Then ListEntry.ForeColor = Color.Maroon
            If rsListReport.Fields("narration1").Value = "DataMissingNT" Then ListEntry.ForeColor = Color.Red
            MastList.Items.Add(ListEntry)
            rsListReport.MoveNext()
        Loop

        ' The last voucher is never followed by a vchcode change, so its narrations are added
        ' here, after the loop, using the same placement rules.
        If ReportFilters(7) = "Y" And tmpFirstPrev_Vchcode >= 0 Then
            Dim sSql6 As String
            sSql6 = "select narration1 from tran1 "
            sSql6 = sSql6 & " where  vchcode=" & tmpFirstPrev_Vchcode
            Dim localk As Long = 0
            Dim rs6 As New ADODB.Recordset
            rs6 = QueryExecutor.RunSqlQueryReturn(sSql6, 1)

            Do While Not rs6.EOF

                For clr As Integer = 0 To UBound(tmpItemArr)
                    tmpItemArr(clr) = ""
                Next
                If Len(Trim(rs6.Fields("narration1").Value)) > 0 Then '--- ADD VALIDATION TO REMOVE BLANK NARRATION
                    localk = 2
                    If ReportFilters(9) = "Y" Then
                        localk = localk + 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        localk = localk + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        localk = localk + 1
                    End If
                    tmpItemArr(localk) = rs6.Fields("narration1").Value
                    PrintItemtoGrid(MastList, tmpItemArr, tmpFirstPrev_Vchcode, 1, 1, 1, 0)
                    Dim ListEntryNarr As New ListViewItem(tmpItemArr)
                    ListEntryNarr.ForeColor = Color.Blue
                    ListEntryNarr.Tag = tmpFirstPrev_Vchcode & ";" & tmpFirstPrev_Seriescode
                    MastList.Items.Add(ListEntryNarr)

                End If
                rs6.MoveNext()
            Loop
            Dim sSql8 As String
            sSql8 = "select narration2 from tran1 "
            sSql8 = sSql8 & " where  vchcode=" & tmpFirstPrev_Vchcode
            Dim localq As Long = 0
            Dim rs8 As New ADODB.Recordset
            rs8 = QueryExecutor.RunSqlQueryReturn(sSql8, 1)
            Do While Not rs8.EOF
                For clr As Integer = 0 To UBound(tmpItemArr)
                    tmpItemArr(clr) = ""
                Next
                If Len(Trim(rs8.Fields("narration2").Value)) > 0 Then '--- ADD VALIDATION TO REMOVE BLANK NARRATION

                    localq = 2
                    If ReportFilters(9) = "Y" Then
                        localq = localq + 1
                    End If
                    If ReportFilters(6) = "Y" Then
                        localq = localq + 1
                    End If
                    If ReportFilters(4) = "Y" Then
                        localq = localq + 1
                    End If
                    tmpItemArr(localq) = rs8.Fields("narration2").Value
                    PrintItemtoGrid(MastList, tmpItemArr, tmpFirstPrev_Vchcode, 1, 1, 1, 0)
                    Dim ListEntryNarr As New ListViewItem(tmpItemArr)
                    ListEntryNarr.ForeColor = Color.Blue
                    ListEntryNarr.Tag = tmpFirstPrev_Vchcode & ";" & tmpFirstPrev_Seriescode
                    MastList.Items.Add(ListEntryNarr)
                End If
                rs8.MoveNext()
            Loop
        End If

        ' Raising both flags and hiding the bar marks the run as finished. DoEvents lets the form
        ' repaint before control goes back to the caller.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub

End Class
