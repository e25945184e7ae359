Partial Public Class AuditApproveRepModule

    Public Sub Loadlogincomputers(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' A call made while refresh is ticked and a report is already loaded does not rebuild the
        ' list. It only stops any running loop and hides the progress bar. ReportReload is ByRef
        ' so the caller sees the value set below.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ' Set before loading so the next call with refresh ticked takes the short branch
            ' above.
            ReportReload = True
            LableHading.Text = "Computers Login"


            MastList.Items.Clear()
            MastList.Columns.Clear()
            ' Redraws the emptied list before the query runs.
            MastList.Refresh()

            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Instances", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Host Name", 200, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim ShowRecord(20) As String

            ShowODBCColumnWidth("LoginComputers", MastList)

            Dim strsql As String
            Dim itmx As ListViewItem
            ' The inner query keeps one row per host, client process and status among sessions
            ' whose program_name equals that literal. The outer count gives the number of those
            ' rows per host. A host running processes 100 and 200, each with two sleeping
            ' sessions, shows Instances 2.
            strsql = "select count(host_name) as Instances,host_name from (SELECT  host_name from sys.dm_exec_sessions as g where"
            strsql = strsql + " host_process_id > 0 and program_name = 'DollarERP' "
            strsql = strsql + " group by program_name,status,host_name ,host_process_id) as v group by v.host_name"

            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1
            Do While RunningRs.EOF = False
                ' Checked once per row, and leaving early keeps the rows already added.
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                ' The counter starts at 1 so the last row gives exactly 100. Row 3 of 8 gives
                ' 37.5, which becomes 38 when stored in the Integer Value. RecordCount must be the
                ' real row count for the value to stay within 0 to 100.
                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1

                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""

                ShowRecord(0) = RunningRs.Fields("Instances").Value
                ShowRecord(1) = RunningRs.Fields("host_name").Value

                itmx = New ListViewItem(ShowRecord)
                MastList.Items.Add(itmx)

                RunningRs.MoveNext()
            Loop
        End If
        ' Both branches end here with reportAbort True. A later run therefore stops at its first
        ' row unless reportAbort is set back to False before the call.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        ' Lets the form repaint with the bar hidden and handle input queued during the load.
        Application.DoEvents()
    End Sub
    Public Sub loadAuditTrailRepMasters(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "List Of Masters"

            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Master Name ", 250, HorizontalAlignment.Left)
            MastList.Columns.Add("Master Type", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Computer Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 70, HorizontalAlignment.Left)
            If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                Lbl_Header2.Text = ("From : " & FormatDisplayDate(CDate(ReportFilters(2))) & " To : " & FormatDisplayDate(CDate(ReportFilters(3))))

            Else
                Lbl_Header2.Text = ("From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy"))
            End If
            Call ShowBookTypeOnReportForm(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True


            Dim ShowRecord(20) As String

            ShowODBCColumnWidth("AuditTrailRepMasters", MastList)

            Dim strsql As String
            ' Here type 1 selects master entries, while the accounts report reads type 2.
            strsql = "Select *,(select name from master1 as m where m.code=checklist.vchcode) as Un from checklist where type in (1) "
            ' Both bounds are inclusive. In this report ReportFilters(2) and (3) are the dates and
            ' (4) is the action, while the accounts report uses (3) and (4) for dates and (2) for
            ' the action.
            strsql = strsql & " and entrydate1 >= " & CommanFormattedDate(CDate(ReportFilters(2)), 0, False)
            strsql = strsql & " and  entrydate1 <= " & CommanFormattedDate(CDate(ReportFilters(3)), 0, False)
            strsql = strsql & ""
            ' Only these exact strings add a method filter, and any other text lists every action.
            If ReportFilters(4) = "Added Entries" Then
                strsql = strsql & " and method=1 "
            ElseIf ReportFilters(4) = "Modified Entries" Then
                strsql = strsql & " and method=2 "
            ElseIf ReportFilters(4) = "Regenerated Entries" Then
                strsql = strsql & " and method=3 "
            ElseIf ReportFilters(4) = "Deleted Entries" Then
                strsql = strsql & " and method=4 "
            ElseIf ReportFilters(4) = "Cancel Entries" Then
                strsql = strsql & " and method=5 "
            Else
                strsql = strsql & ""
            End If
            If ReportFilters(0) = "ALL" Then
                strsql = strsql & " "
            Else
                ' ReportFilters(0) says whether one user was chosen, and ReportFilters(1) holds
                ' that name. Doubling single quotes keeps a name containing an apostrophe inside
                ' the string literal.
                strsql = strsql & " and username=" & "'" & Replace(CStr(ReportFilters(1)), "'", "''") & "'"
            End If

            Dim itmx As ListViewItem

            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1

            Do While RunningRs.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1

                ' Clearing first leaves the Action column blank when method is outside 1 to 5,
                ' instead of keeping the previous row's text.
                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""
                ShowRecord(3) = ""
                ShowRecord(4) = ""
                ShowRecord(5) = ""
                ShowRecord(0) = MasterLookup.MasterCode2Name(RunningRs.Fields("vchcode").Value)
                ShowRecord(1) = Vchtype2Name(RunningRs.Fields("Tranmasttype").Value)
                ShowRecord(2) = RunningRs.Fields("Computername").Value
                ShowRecord(3) = RunningRs.Fields("username").Value
                ShowRecord(4) = RunningRs.Fields("entrydate").Value
                If RunningRs.Fields("method").Value = 1 Then
                    ShowRecord(5) = "Add"
                ElseIf RunningRs.Fields("method").Value = 2 Then
                    ShowRecord(5) = "Modify"
                ElseIf RunningRs.Fields("method").Value = 3 Then
                    ShowRecord(5) = "Regenerate"
                ElseIf RunningRs.Fields("method").Value = 4 Then
                    ShowRecord(5) = "Delete"
                ElseIf RunningRs.Fields("method").Value = 5 Then
                    ShowRecord(5) = "Cancel"
                End If

                Call ShoeRecordOnListView(MastList, ShowRecord, 0, 1, 1, 1, 0)

                itmx = New ListViewItem(ShowRecord)
                ' The two zeros keep the same three-part "code;series;type;" shape as the Tag on
                ' account rows, so the same split on ';' reads either report.
                itmx.Tag = RunningRs.Fields("vchcode").Value & ";" & "0;0;"

                MastList.Items.Add(itmx)

                RunningRs.MoveNext()
            Loop
        End If
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    Public Sub loadAuditTrailRepAcc(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else

            ReportReload = True
            LableHading.Text = "Audit Trail Accounts"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ShowHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date & Time", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Series", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 70, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Date", 100, HorizontalAlignment.Left)
            ' Whether these three columns exist decides every later column position, both in the
            ' voucher rows and in the detail rows.
            If ReportFilters(5) = "Y" Then
                MastList.Columns.Add("Account", 100, HorizontalAlignment.Left)
                MastList.Columns.Add("Debit", 100, HorizontalAlignment.Right)
                MastList.Columns.Add("Credit", 100, HorizontalAlignment.Right)
            End If
            MastList.Columns.Add("Org. Vch. Amt.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Final Vch. Amt.", 150, HorizontalAlignment.Right)

            If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                Lbl_Header2.Text = ("From : " & FormatDisplayDate(CDate(ReportFilters(3))) & " To : " & FormatDisplayDate(CDate(ReportFilters(4))))

            Else
                Lbl_Header2.Text = ("From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy"))
            End If

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The 31 slots cover the 13 columns of the widest layout, which has the three detail
            ' columns.
            Dim ShowRecord(30) As String
            ShowODBCColumnWidth("AuditTrailRepAcc", MastList)
            Dim strsql As String
            strsql = "select vchcode,vchno,vchdate,method,entrydate,username,computername,vchamount,tranMastType, "
            ' Each of these three is a scalar subquery. SQL Server raises an error if a voucher
            ' has more than one tran1 row, or if its v1 or seriescode matches more than one
            ' master. When no row matches, the value is NULL, which the loop shows as a blank.
            strsql = strsql & " (select name from master1 as m where m.code in(select v1 from tran1 where tran1.vchcode=CheckList.vchcode)) as pname, "
            strsql = strsql & " (select name from master1 as m where m.code in(select seriescode from tran1 where tran1.vchcode=CheckList.vchcode)) as series, "
            strsql = strsql & " (select amount from tran1 as m where m.vchcode=CheckList.vchcode) as orgamt from CheckList "
            strsql = strsql & " where type=2 and entrydate1 >= " & CommanFormattedDate(CDate(ReportFilters(3)), 0, False)
            strsql = strsql & " and  entrydate1 <= " & CommanFormattedDate(CDate(ReportFilters(4)), 0, False)
            strsql = strsql & ""
            If ReportFilters(2) = "Added Entries" Then
                strsql = strsql & " and method=1 "
            ElseIf ReportFilters(2) = "Modified Entries" Then
                strsql = strsql & " and method=2 "
            ElseIf ReportFilters(2) = "Regenerated Entries" Then
                strsql = strsql & " and method=3 "
            ElseIf ReportFilters(2) = "Deleted Entries" Then
                strsql = strsql & " and method=4 "
            ElseIf ReportFilters(2) = "Canceled Entries" Then
                strsql = strsql & " and method=5 "
            Else
                strsql = strsql & " "
            End If

            If ReportFilters(6) <> "ALL" Then
                strsql = strsql & " and tranmasttype = " & Vchtype2Code(ReportFilters(6))
            Else
                ' With no voucher type chosen, only these type codes are listed, not every type in
                ' CheckList.
                strsql = strsql & " and tranmasttype in(2,3,9,10,14,15,19,16,17,18) "
            End If

            If ReportFilters(0) = "ALL" Then
                strsql = strsql & " "
            Else
                strsql = strsql & " and username=" & "'" & Replace(CStr(ReportFilters(1)), "'", "''") & "'"
            End If

            Dim itmx As ListViewItem
            Dim p As Integer
            p = 0


            Dim RunningRs As New ADODB.Recordset
            RunningRs = MyCompany.RunSqlQueryReturn(strsql, 1)
            ShowRecordCnt = 1

            Do While RunningRs.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If
                PrgressBar.Value = ShowRecordCnt / RunningRs.RecordCount * 100
                ShowRecordCnt = ShowRecordCnt + 1
                ' Clearing every slot a row can reach keeps text from the previous voucher or
                ' detail line from carrying over.
                ShowRecord(0) = ""
                ShowRecord(1) = ""
                ShowRecord(2) = ""
                ShowRecord(3) = ""
                ShowRecord(4) = ""
                ShowRecord(5) = ""
                ShowRecord(6) = ""
                ShowRecord(7) = ""
                ShowRecord(8) = ""
                ShowRecord(9) = ""
                ShowRecord(10) = ""
                ShowRecord(11) = ""
                ShowRecord(12) = ""
                ShowRecord(13) = ""
                ShowRecord(14) = ""
                ShowRecord(15) = ""
                p = 0

                ShowRecord(p) = RunningRs.Fields("computername").Value
                p = p + 1
                ShowRecord(p) = RunningRs.Fields("username").Value
                p = p + 1
                ShowRecord(p) = RunningRs.Fields("entrydate").Value
                p = p + 1
                If RunningRs.Fields("method").Value = 1 Then
                    ShowRecord(p) = "Add"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 2 Then
                    ShowRecord(p) = "Modify"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 3 Then
                    ShowRecord(p) = "Regenerate"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 4 Then
                    ShowRecord(p) = "Delete"
                    p = p + 1
                ElseIf RunningRs.Fields("method").Value = 5 Then
                    ShowRecord(p) = "Cancel"
                    p = p + 1
                End If
                ShowRecord(p) = MasterLookup.Vchtype2ShortName(RunningRs.Fields("tranMastType").Value)
                p = p + 1
                If IsDBNull(RunningRs.Fields("series").Value) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = RunningRs.Fields("series").Value
                    p = p + 1
                End If
                If IsDBNull(Trim(RunningRs.Fields("vchno").Value)) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = Trim(RunningRs.Fields("vchno").Value)
                    p = p + 1
                End If
                ' This uses the same date-type test as the header, so Vch Date and the From/To
                ' line share one format.
                If AppGlobals.Comp_CompanyDateType = DefaultDateType Then
                    ShowRecord(p) = FormatDisplayDate(CDate(RunningRs.Fields("vchdate").Value))
                Else
                    ShowRecord(p) = Format(RunningRs.Fields("vchdate").Value, "dd-MM-yyyy")
                End If
                p = p + 1


                ' These three blanks must stay in step with the Account, Debit and Credit columns
                ' added under the same "Y" test, or both amounts land under the wrong headers.
                If ReportFilters(5) = "Y" Then
                    ShowRecord(p) = ""
                    p = p + 1
                    ShowRecord(p) = ""
                    p = p + 1
                    ShowRecord(p) = ""
                    p = p + 1
                End If

                If IsDBNull(RunningRs.Fields("orgamt").Value) Then
                    ShowRecord(p) = ""
                    p = p + 1
                Else
                    ShowRecord(p) = Dung(RunningRs.Fields("orgamt").Value, CompanySettings.CurrencyDecimalPlace)
                    p = p + 1
                End If

                ShowRecord(p) = Dung(RunningRs.Fields("vchamount").Value, CompanySettings.CurrencyDecimalPlace)
                p = p + 1

                itmx = New ListViewItem(ShowRecord)
                itmx.Tag = RunningRs.Fields("vchcode").Value & ";" & RunningRs.Fields("series").Value & ";" & RunningRs.Fields("tranMastType").Value & ";"
                MastList.Items.Add(itmx)
                If ReportFilters(5) = "Y" Then
                    ' This runs one extra query per voucher. Lines come back in srno order, and
                    ' only trantype 0 rows are shown.
                    strsql = " select v8 as drcr, vchcode, (select name from master1 as m where m.code=tran2.mastercode1) as iname from tran2 where trantype=0 and vchcode=" & RunningRs.Fields("vchcode").Value & " order by srno "

                    Dim RunningRs1 As New ADODB.Recordset
                    RunningRs1 = MyCompany.RunSqlQueryReturn(strsql, 1)
                    ShowRecordCnt = 1

                    ' A detail row leaves the first eight columns blank so account, debit and
                    ' credit sit under their own headers. It gets no Tag, unlike the voucher row
                    ' above it.
                    Do While RunningRs1.EOF = False
                        p = 0

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1


                        If IsDBNull(RunningRs1.Fields("iname").Value) Then
                            ShowRecord(p) = ""
                            p = p + 1
                        Else
                            ShowRecord(p) = RunningRs1.Fields("iname").Value
                            p = p + 1
                        End If

                        ' The sign picks the side. A negative v8 goes under Debit as a positive
                        ' amount, and a positive one goes under Credit. For -250 the row shows
                        ' Debit 250 and a blank Credit, and a zero amount leaves both blank.
                        If RunningRs1.Fields("drcr").Value < 0 Then
                            ShowRecord(p) = Dung(RunningRs1.Fields("drcr").Value * -1, CompanySettings.CurrencyDecimalPlace)
                            p = p + 1
                        Else
                            ShowRecord(p) = ""
                            p = p + 1
                        End If

                        If RunningRs1.Fields("drcr").Value > 0 Then
                            ShowRecord(p) = Dung(RunningRs1.Fields("drcr").Value, CompanySettings.CurrencyDecimalPlace)
                            p = p + 1
                        Else
                            ShowRecord(p) = ""
                            p = p + 1
                        End If

                        ShowRecord(p) = ""
                        p = p + 1

                        ShowRecord(p) = ""
                        p = p + 1

                        itmx = New ListViewItem(ShowRecord)
                        MastList.Items.Add(itmx)
                        RunningRs1.MoveNext()
                    Loop
                End If

                RunningRs.MoveNext()
            Loop
        End If
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub


End Class
