' Fills a caller-supplied ListView with one of four audit reports: add/modify history for a master
' code, history for a voucher, a user activity log over a date range, and vouchers marked as held
' within a date range. Each routine follows one pattern. If the refresh box is ticked and
' ReportReload is already True, it only raises the shared AppGlobals.reportAbort flag and hides
' the progress bar. Otherwise it sets ReportReload True through its ByRef argument, rebuilds the
' columns, resets header and footer labels through ResetReportLabels, runs a query through
' QueryExecutor.RunSqlQueryReturn and adds one row per record, checking reportAbort before each
' record. ReportFilters holds positional filter values whose meaning differs per routine, and
' every exit leaves reportAbort True with the progress bar hidden.
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Lists checklist rows of type 1 whose vchcode equals ReportFilters(0), one row per recorded
    ''' action, and puts the account name for that code in the second header label.
    ''' </summary>
    Public Sub loadMastercodehistory(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                          , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpInt1 As Long
        Dim mcode As Object
        ' A call made while the refresh box is ticked and a report has already loaded acts as a
        ' cancel request: it raises the shared abort flag so a running loop stops, and it reloads
        ' nothing.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' ReportReload is ByRef, so the caller sees True from here on, and the next call with
            ' the refresh box ticked takes the cancel branch above.
            ReportReload = True
            LableHading.Text = "Mastercode History"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            'set the header text according to the record selected.
            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Right)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Eleven slots are allocated, but only the first five are filled, one for each column
            ' added above.
            Dim MastInfo(10) As String
            ' Called once the columns exist, with a key that names this report.
            Call ApplyColumnSettings("Mastercodehistory", MastList)

            Dim ListItm As ListViewItem
            Dim SqlStr As String
            ' Val turns the filter into a number, so a non-numeric value becomes 0 and the query
            ' asks for vchcode=0. Because the value is a number, it is concatenated without
            ' quotes.
            SqlStr = "Select * from checklist where type=1 and vchcode=" & Val(ReportFilters(0))

            Dim rtemp As New ADODB.Recordset
            rtemp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            tmpInt1 = 1
            Do While rtemp.EOF = False
                If AppGlobals.reportAbort = True Then
                    GoTo EndReport
                End If
                ' Progress is the 1-based row position over the record count. With 4 records, the
                ' bar reads 25, 50, 75 and then 100.
                PrgressBar.Value = ((tmpInt1 / rtemp.RecordCount) * 100)
                tmpInt1 = tmpInt1 + 1


                ' The same array is reused for every record, so its cells are reset before this
                ' record's values go in.
                MastInfo(0) = ""
                MastInfo(1) = ""
                MastInfo(2) = ""
                MastInfo(3) = ""
                MastInfo(4) = ""
                MastInfo(0) = rtemp.Fields("computername").Value
                MastInfo(1) = rtemp.Fields("username").Value
                MastInfo(2) = rtemp.Fields("entrydate").Value
                ' A method value of 1 shows as Add, and every other value, not just 2, shows as
                ' Modify.
                If rtemp.Fields("method").Value = 1 Then
                    MastInfo(3) = "Add"
                Else
                    MastInfo(3) = "Modify"

                End If
                MastInfo(4) = "Master"
                ' Only the last record's vchcode survives the loop to feed the header. Every row
                ' matched the same vchcode in the WHERE clause, so any record gives the same
                ' value.
                mcode = rtemp.Fields("vchcode").Value

                ListItm = New ListViewItem(MastInfo)
                MastList.Items.Add(ListItm)
                rtemp.MoveNext()
            Loop
            ' This line runs only when the loop finishes normally. The GoTo taken on abort skips
            ' it.
            Lbl_Header2.Text = "AccountName : " & CodeLookup.MasterCode2Name(mcode)
        End If

' Shared exit for normal completion, the cancel branch and an abort. The abort flag is left True,
' tmpentercnt is set, and DoEvents lets the form repaint with the bar hidden.
EndReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Follows the same flow as loadMastercodehistory for checklist rows of type 2. It shows the
    ''' voucher number and long voucher type in the headers and recognises three method values
    ''' instead of two.
    ''' </summary>
    Public Sub loadVchodehistory(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                      , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpInt1 As Long
        Dim vchno As Object
        Dim vchtype As Object

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "Voucher History"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            'set the header text according to the record selected.
            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("Computer Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("User Name ", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Entry Date", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Left)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Dim MastInfo(10) As String
            Call ApplyColumnSettings("Vchodehistory", MastList)

            Dim ListItm As ListViewItem
            Dim SqlStr As String
            ' Ordering by entrydate and then method lists actions chronologically. Actions with
            ' the same timestamp appear in method order.
            SqlStr = "Select * from checklist where type=2 and vchcode=" & Val(ReportFilters(0)) & " order by entrydate,method"
            ' Clearing the flag lets the loop run, even though every routine's exit leaves it
            ' True. A later cancel call raises it again.
            AppGlobals.reportAbort = False
            Dim rtemp As New ADODB.Recordset
            rtemp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            tmpInt1 = 1
            Do While rtemp.EOF = False
                If AppGlobals.reportAbort = True Then
                    GoTo EndReport
                End If
                PrgressBar.Value = ((tmpInt1 / rtemp.RecordCount) * 100)
                tmpInt1 = tmpInt1 + 1


                MastInfo(0) = ""
                MastInfo(1) = ""
                MastInfo(2) = ""
                MastInfo(3) = ""
                MastInfo(4) = ""
                ' vchno can be NULL, so DBNull is replaced by an empty string before it reaches
                ' the header.
                If Not IsDBNull(rtemp.Fields("vchno").Value) Then
                    vchno = rtemp.Fields("vchno").Value
                Else
                    vchno = ""
                End If
                ' The stored Tranmasttype code is converted to a long display name. Like vchno, it
                ' is overwritten on each record, so the header shows the last record's type.
                vchtype = CodeLookup.Vchtype2LongName(rtemp.Fields("Tranmasttype").Value)
                MastInfo(0) = rtemp.Fields("computername").Value
                MastInfo(1) = rtemp.Fields("username").Value
                MastInfo(2) = rtemp.Fields("entrydate").Value
                ' Three outcomes: 1 is Add, 2 is Modify, and any other value, for example 3, is
                ' labelled Re Generate.
                If rtemp.Fields("method").Value = 1 Then
                    MastInfo(3) = "Add"
                ElseIf rtemp.Fields("method").Value = 2 Then
                    MastInfo(3) = "Modify"
                Else
                    MastInfo(3) = "Re Generate"
                End If
                MastInfo(4) = "Voucher"
                ListItm = New ListViewItem(MastInfo)
                MastList.Items.Add(ListItm)
                rtemp.MoveNext()
            Loop
            ' Both headers take the values from the last record read, and they are skipped when an
            ' abort jumps to EndReport.
            Lbl_Header2.Text = "Voucher No. : " & Trim(vchno)
            Lbl_Header4.Text = "Vouher Type : " & vchtype
        End If

EndReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists UserLog rows dated from ReportFilters(2) to ReportFilters(3) inclusive. It covers all
    ''' users when ReportFilters(0) is "ALL", and otherwise only the user name in ReportFilters(1).
    ''' Footer totals are computed after the rows are added.
    ''' </summary>
    Public Sub LoadUserAuditLog(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                                      , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpInt1 As Long

        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "User Activity Tracker"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            'set the header text according to the record selected.
            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            MastList.Columns.Add("User Name ", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Time", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Computer Name", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action Type", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Action Name", 200, HorizontalAlignment.Left)

            ' The date-range header follows the company date setting. compDateEnglish dates go
            ' through datetoweb, and any other setting prints the dd-MM-yyyy pattern.
            If AppGlobals.Comp_CompanyDateType = compDateEnglish Then
                Lbl_Header2.Text = "From : " & datetoweb(CDate(ReportFilters(2))) & " To : " & datetoweb(CDate(ReportFilters(3)))
            Else
                Lbl_Header2.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
            Call togglecolumn(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Twenty-one slots are allocated, and six are used, one per column.
            Dim MastInfo(20) As String
            Call ApplyColumnSettings("UserAuditLog", MastList)


            Dim ListItm As ListViewItem
            Dim SqlStr As String
            ' Both bounds use inclusive comparisons, so records dated on either end date are
            ' included.
            SqlStr = "select * from UserLog where" _
            & " Dated >= " & rsDate(CDate(ReportFilters(2)), 0, False) _
            & " and Dated <= " & rsDate(CDate(ReportFilters(3)), 0, False) & ""

            ' The test reads ReportFilters(0), but the name used in the condition comes from
            ' ReportFilters(1). Any value other than "ALL" in slot 0 adds the user condition.
            If ReportFilters(0) = "ALL" Then
                SqlStr = SqlStr & " "

            Else
                ' Appending "" turns Nothing into an empty string, and doubling single quotes
                ' keeps a name containing an apostrophe inside the SQL string literal.
                SqlStr = SqlStr & " and username='" & Replace(ReportFilters(1) & "", "'", "''") & "'"
            End If

            Dim rtemp As New ADODB.Recordset
            rtemp = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            tmpInt1 = 1
            Do While rtemp.EOF = False
                If AppGlobals.reportAbort = True Then
                    GoTo EndReport
                End If
                PrgressBar.Value = ((tmpInt1 / rtemp.RecordCount) * 100)
                tmpInt1 = tmpInt1 + 1


                MastInfo(0) = ""
                MastInfo(1) = ""
                MastInfo(2) = ""
                MastInfo(3) = ""
                MastInfo(4) = ""
                MastInfo(5) = ""
                MastInfo(0) = rtemp.Fields("username").Value
                ' Each row's date follows the same company date setting as the header.
                If AppGlobals.Comp_CompanyDateType = compDateEnglish Then
                    MastInfo(1) = datetoweb(CDate(rtemp.Fields("Dated").Value))
                Else
                    MastInfo(1) = Format(CDate(rtemp.Fields("Dated").Value), "dd-MM-yyyy")
                End If
                ' Fields c1 to c4 fill Time, Computer Name, Action Type and Action Name, in the
                ' order the columns were added.
                MastInfo(2) = rtemp.Fields("c1").Value
                MastInfo(3) = rtemp.Fields("c2").Value
                MastInfo(4) = rtemp.Fields("c3").Value
                MastInfo(5) = rtemp.Fields("c4").Value
                ' This runs before the ListViewItem is built, so any change it makes to the
                ' elements of MastInfo appears in the row.
                Call FormatRowValues(MastList, MastInfo, 0, 1, 1, 1, 0)

                ListItm = New ListViewItem(MastInfo)
                MastList.Items.Add(ListItm)
                rtemp.MoveNext()
            Loop
            ' The footer totals come from the finished list and are returned into the ByRef footer
            ' array. An abort jumps past this line.
            Throw_Total_Footer = CalcFooterTotals(MastList, Throw_Total_Footer)
        End If

EndReport:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Lists tran1 vouchers whose t25 equals 'HoldVch' and whose date falls from ReportFilters(0)
    ''' to ReportFilters(1), optionally narrowed to the voucher type named in ReportFilters(2), with
    ''' a count in the header. Unlike the other three routines, its cancel branch does not set
    ''' tmpentercnt, and an abort leaves the loop with Exit Do.
    ''' </summary>
    Public Sub loadHoldVoucher(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label _
                               , ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpInt1 As Long

        If RefreshReport.Checked = True And ReportReload = True Then

            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True
            LableHading.Text = "List of Hold Voucher"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            'set the header text according to the record selected.
            Call ResetReportLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            MastList.Columns.Add("Dated", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch No", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Party Name/MC", 300, HorizontalAlignment.Left)

            ' Five slots are allocated for four columns.
            Dim MastInfo(4) As String
            Call ApplyColumnSettings("HoldVch", MastList)


            Dim ListItm As ListViewItem
            Dim StrRpt As String
            Dim SqlNoRec As String
            Dim RecSel As New ADODB.Recordset
            Dim RsTmp As ADODB.Recordset
            StrRpt = ""
            SqlNoRec = ""

            ' The count query and the list query are built side by side with identical WHERE
            ' clauses, so the Count header reflects the same filter as the listed rows.
            SqlNoRec = "select count(*) as v1 from tran1 "
            ' The subquery replaces tran1.V1 with the matching master1 name. When no code matches,
            ' V1 comes back NULL, and the loop handles that case.
            StrRpt = "select dated,vchno,SeriesCode,vchcode,vchtype,(select name from master1 where code=tran1.V1) as V1 "
            StrRpt = StrRpt & " from tran1 "
            SqlNoRec = SqlNoRec & "where t25='HoldVch' And dated >= " & rsDate(CDate(ReportFilters(0)), 0, False) & " And dated <= " & rsDate(CDate(ReportFilters(1)), 0, False)
            StrRpt = StrRpt & "where t25='HoldVch' And dated >= " & rsDate(CDate(ReportFilters(0)), 0, False) & " And dated <= " & rsDate(CDate(ReportFilters(1)), 0, False)
            ' Each label maps to one vchtype number; for example, "Sale" adds vchtype=9. "All
            ' Vouchers" and any label not listed here add no type condition.
            If ReportFilters(2) = "All Vouchers" Then
                StrRpt = StrRpt & " "
                SqlNoRec = SqlNoRec & " "

            ElseIf ReportFilters(2) = "Purchase" Then
                StrRpt = StrRpt & " and vchtype=2 "
                SqlNoRec = SqlNoRec & " and vchtype=2 "
            ElseIf ReportFilters(2) = "Sale Return" Then
                StrRpt = StrRpt & " and vchtype=3 "
                SqlNoRec = SqlNoRec & " and vchtype=3 "
            ElseIf ReportFilters(2) = "Material Receipt Note" Then
                StrRpt = StrRpt & " and vchtype=4 "
                SqlNoRec = SqlNoRec & " and vchtype=4 "
            ElseIf ReportFilters(2) = "Sale" Then
                StrRpt = StrRpt & " and vchtype=9 "
                SqlNoRec = SqlNoRec & " and vchtype=9 "
            ElseIf ReportFilters(2) = "Purchase Return" Then
                StrRpt = StrRpt & " and vchtype=10 "
                SqlNoRec = SqlNoRec & " and vchtype=10 "
            ElseIf ReportFilters(2) = "Delivery Note" Then
                StrRpt = StrRpt & " and vchtype=11 "
                SqlNoRec = SqlNoRec & " and vchtype=11 "
            End If
            ' Only the list query is sorted: by voucher type and then date, so vouchers of the
            ' same type appear together.
            StrRpt = StrRpt & " order by vchtype,dated "



            RsTmp = New ADODB.Recordset
            RsTmp = QueryExecutor.RunSqlQueryReturn(SqlNoRec, 1)

            Lbl_Header2.Visible = True
            ' A COUNT query returns exactly one row, so v1 is read without an EOF check. With
            ' nothing held, the header reads Count : 0.
            Lbl_Header2.Text = "Count : " & RsTmp.Fields("v1").Value
            RecSel = QueryExecutor.RunSqlQueryReturn(StrRpt, 1)

            tmpInt1 = 1

            Dim i As Integer
            Do While RecSel.EOF = False
                If AppGlobals.reportAbort = True Then
                    Exit Do
                End If

                PrgressBar.Value = ((tmpInt1 / RecSel.RecordCount) * 100)
                ' The bar is made visible on each record processed.
                PrgressBar.Visible = True
                tmpInt1 = tmpInt1 + 1

                ' i steps through cells 0 to 3 in column order.
                i = 0
                MastInfo(0) = ""
                MastInfo(1) = ""
                MastInfo(2) = ""
                MastInfo(3) = ""
                ' This date uses dd-MMM-yyyy whatever the company date setting is.
                MastInfo(i) = Format(RecSel.Fields("dated").Value, "dd-MMM-yyyy")
                i = i + 1
                MastInfo(i) = RecSel.Fields("vchno").Value
                i = i + 1
                MastInfo(i) = CodeLookup.Vchtype2ShortName(CLng(RecSel.Fields("vchtype").Value))
                i = i + 1
                ' A NULL V1, meaning no master1 match, leaves the party cell empty.
                If Not IsDBNull(RecSel.Fields("V1").Value) Then
                    MastInfo(i) = RecSel.Fields("V1").Value
                End If
                If IsDBNull(RecSel.Fields("V1").Value) Then
                    MastInfo(i) = ""
                End If


                ListItm = New ListViewItem(MastInfo)
                ' The tag packs vchcode, seriescode and vchtype separated by semicolons, for
                ' example "120;3;9". Splitting it on ';' gives back the three keys of the selected
                ' row.
                ListItm.Tag = RecSel.Fields("vchcode").Value & ";" & RecSel.Fields("seriescode").Value & ";" & RecSel.Fields("vchtype").Value
                MastList.Items.Add(ListItm)
                RecSel.MoveNext()
            Loop


        End If
        ' These view settings sit after the If, so they run on the cancel branch as well as after
        ' a load.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' As in the other routines, the abort flag is left True on exit.
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
End Class
