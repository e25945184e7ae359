' Builds two approval reports into a caller's ListView: master records by approval state, and
' vouchers awaiting verification in a date range. Each method follows the same path: skip if a
' reload is already marked, reset the labels and columns, assemble SQL from the ReportFilters
' entries, then walk the ADODB recordset to add one row per record while advancing the progress
' bar. The shared globals AppGlobals.reportAbort and AppGlobals.tmpentercnt tie the methods to the
' rest of the program. The loop stops whenever reportAbort is True, and both exits set it back to
' True, so something must clear it before the next load can list rows. Each row's Tag holds
' semicolon-joined keys so a later status change can find the record.
Imports System.Data.SQLite
Imports ADODB
Imports System.Management


Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' ReportFilters(0) picks the kind of master and ReportFilters(1) the status text; ReportReload
    ''' is ByRef so the caller sees it become True once the report is built.
    ''' </summary>
    Public Sub loadMasterApproval5(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rowcnt As Long

        ' When Refresh is ticked and the report is already marked loaded, the current list is left
        ' untouched; the jump still runs the shared cleanup at ReportEnd.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If

        ' Marks the report as loaded, so a later call with RefreshReport checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "Master Status Report"


        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadMastlistHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Particulars", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Group", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Status", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Date", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("System", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Remarks", 200, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Lbl_Header2.Text = "Master : " & ReportFilters(0)
        Lbl_Header3.Text = "Type : " & ReportFilters(1)

        ' Only indices 0 to 6 are filled, one per column added above; they are reset for each row
        ' because the array is reused.
        Dim masterStr(15) As String
        LoadMastlistHeader("MasterApproval5", MastList)
        Dim lvitem As ListViewItem
        Dim masterTypeStr As String = ""
        Dim masterTypeRs As New ADODB.Recordset
        ' Gathers each distinct v3 where v1 = 1 into a list such as "2 , 6 ,  -1010"; the constant
        ' at the end closes the list so the IN clause stays valid even with no rows, as "in (
        ' -1010)".
        masterTypeRs = QueryExecutor.RunSqlQueryReturn("select distinct v3 from userapproval  where v1= 1  ", 0)
        If masterTypeRs.RecordCount > 0 Then
            Do While masterTypeRs.EOF = False
                masterTypeStr = masterTypeStr & masterTypeRs(0).Value & " , "
                masterTypeRs.MoveNext()
            Loop
        End If
        masterTypeStr = masterTypeStr & " -1010"

        ' Each correlated subquery takes the newest MasterVchApproval row for the master at its
        ' current status (v3 = g1), ordered by t2 descending; the Acc_Model branch uses CStr and
        ' orders on t2 directly, the other converts t2 to varchar(30) for the ordering.
        Dim sqlstatement As String = "Select code,mastertype,name,parentgrp,g1, "
        If Comp_VDRType = "Acc_Model" Then
            sqlstatement = sqlstatement & "(select top 1 CStr(s.t1) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as username, "
        Else
            sqlstatement = sqlstatement & "(select top 1 s.t1 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as username, "
        End If
        If Comp_VDRType = "Acc_Model" Then
            sqlstatement = sqlstatement & "(select top 1 CStr(s.t2) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as dated,"
        Else
            sqlstatement = sqlstatement & "(select top 1 s.t2 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as dated,"
        End If
        If Comp_VDRType = "Acc_Model" Then
            sqlstatement = sqlstatement & " (select top 1 CStr(s.t3) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as systemName, "
        Else
            sqlstatement = sqlstatement & "(select top 1 s.t3 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as systemName, "
        End If
        If Comp_VDRType = "Acc_Model" Then
            ' Unlike the three subqueries above, the remark is matched on v2 = 1 rather than on
            ' the master's current g1.
            sqlstatement = sqlstatement & " (select  top 1 cstr(t4) from MastervchApproval where code=master1.code and v2 = 1 order by t2 desc ) as remark   "
        Else
            sqlstatement = sqlstatement & " (select  top 1 t4 from MastervchApproval where code=master1.code and v2 = 1 order by convert( varchar(30) , t2) desc ) as remark   "
        End If

        ' The WHERE clause is built in two parts: every status branch below ends in "and", so a
        ' master-kind clause must always follow it.
        sqlstatement = sqlstatement & " ,(select name from master1 as s where s.code=master1.parentgrp) as groupname from master1 where "

        ' Maps the status text to its g1 code, the reverse of the mapping inside the loop; any
        ' other text lists codes 1 to 6, which leaves out 0 ("Not Required").
        If ReportFilters(1) = "Unverified" Then
            sqlstatement = sqlstatement & "  g1 = 1 and "
        ElseIf ReportFilters(1) = "Rejected Verification" Then
            sqlstatement = sqlstatement & "  g1 = 2 and "
        ElseIf ReportFilters(1) = "Verified" Then
            sqlstatement = sqlstatement & "  g1 = 3 and "
        ElseIf ReportFilters(1) = "Unapproved" Then
            sqlstatement = sqlstatement & "  g1 = 4 and "
        ElseIf ReportFilters(1) = "Rejected Approval" Then
            sqlstatement = sqlstatement & "  g1 = 5 and "
        ElseIf ReportFilters(1) = "Approved" Then
            sqlstatement = sqlstatement & "  g1 = 6 and "
        ElseIf ReportFilters(1) = "Not Required" Then
            sqlstatement = sqlstatement & "  g1 = 0 and "
        Else
            sqlstatement = sqlstatement & " g1 in (1,2,3,4,5,6) and "
        End If

        ' "All Masters" uses the list built from userapproval; the other choices map to fixed
        ' mastertype codes.
        If ReportFilters(0) = "All Masters" Then
            sqlstatement = sqlstatement & "mastertype in (" & masterTypeStr & ") "
        ElseIf ReportFilters(0) = "Account Masters" Then
            sqlstatement = sqlstatement & " mastertype=2 "
        ElseIf ReportFilters(0) = "Item Masters" Then
            sqlstatement = sqlstatement & " mastertype=6 "
        ElseIf ReportFilters(0) = "Bill of Material" Then
            sqlstatement = sqlstatement & "mastertype=15 "
        ElseIf ReportFilters(0) = "Process BOM" Then
            sqlstatement = sqlstatement & "mastertype=208 "
        End If

        sqlstatement = sqlstatement & " order by name "


        Dim mastrs As New ADODB.Recordset
        mastrs = QueryExecutor.RunSqlQueryReturn(sqlstatement, 1)
        rowcnt = 1
        Do While mastrs.EOF = False

            If AppGlobals.reportAbort = True Then
                GoTo ReportEnd
            End If

            ' Percentage of rows done: with 4 records rowcnt runs 1 to 4, giving 25, 50, 75, 100.
            PrgressBar.Value = (rowcnt / mastrs.RecordCount) * 100
            rowcnt = rowcnt + 1

            masterStr(0) = ""
            masterStr(1) = ""
            masterStr(2) = ""
            masterStr(3) = ""
            masterStr(4) = ""
            masterStr(5) = ""
            masterStr(6) = ""

            masterStr(0) = mastrs("Name").Value

            ' groupname is NULL when parentgrp matches no master code, and the column then stays
            ' blank.
            If IsDBNull(mastrs("groupname").Value) = False Then
                masterStr(1) = mastrs("groupname").Value
            End If

            ' A g1 of 0 is shown as "Not Required".
            If mastrs("g1").Value = 1 Then
                masterStr(2) = "Unverified"
            ElseIf mastrs("g1").Value = 2 Then
                masterStr(2) = "Rejected Verification"
            ElseIf mastrs("g1").Value = 3 Then
                masterStr(2) = "Verified"
            ElseIf mastrs("g1").Value = 4 Then
                masterStr(2) = "Unapproved"
            ElseIf mastrs("g1").Value = 5 Then
                masterStr(2) = "Rejected Approval"
            ElseIf mastrs("g1").Value = 6 Then
                masterStr(2) = "Approved"
            ElseIf mastrs("g1").Value = 0 Then
                masterStr(2) = "Not Required"
            End If

            If IsDBNull(mastrs("username").Value) = False Then
                masterStr(3) = mastrs("username").Value
            End If
            If IsDBNull(mastrs("Dated").Value) = False Then
                ' Company date type DateTypeac goes through AssignDatein; otherwise the value is
                ' shown as dd-MM-yyyy.
                If AppGlobals.Comp_CompanyDateType = DateTypeac Then
                    masterStr(4) = AssignDatein(mastrs("Dated").Value)
                Else
                    masterStr(4) = Format(CDate(mastrs("Dated").Value), "dd-MM-yyyy")
                End If
            End If
            If IsDBNull(mastrs("systemName").Value) = False Then
                masterStr(5) = mastrs("systemName").Value
            End If
            If IsDBNull(mastrs("remark").Value) = False Then
                masterStr(6) = mastrs("remark").Value
            End If
            lvitem = New ListViewItem(masterStr)
            ' Tag layout is "code;mastertype;g1;parentgrp;" with a trailing semicolon, e.g.
            ' "105;2;4;12;".
            lvitem.Tag = mastrs("code").Value & ";" & mastrs("mastertype").Value & ";" & mastrs("g1").Value & ";" & mastrs("parentgrp").Value & ";"
            MastList.Items.Add(lvitem)
            mastrs.MoveNext()
        Loop

        ' Reached only when the loop finishes; an abort jumps past this, so the F4 prompt is not
        ' shown.
        Lbl_Footer3.Text = " Press F4 To Change Master Approval Status"
        Lbl_Footer3.ForeColor = Color.Red

' Every path ends here: hides the progress bar, sets both globals True and lets the UI repaint.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub



    ''' <summary>
    ''' ReportFilters holds, in order, from date, to date, voucher type name, "ALL" or "ONE", user
    ''' name, and "Y" to include rejected verifications.
    ''' </summary>
    Public Sub loadMasterApproval3(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim rowcnt As Long

        ' Same early exit as the master report: a ticked Refresh with a loaded report keeps the
        ' current rows.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            GoTo ReportEnd
        End If

        ReportReload = True
        LableHading.Text = "Pending Verifications"


        ' Rows in this report carry check boxes.
        MastList.CheckBoxes = True
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        LoadMastlistHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Date", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch No.", 80, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch Type", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Party Name", 180, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 100, HorizontalAlignment.Right)
        MastList.Columns.Add("Status", 110, HorizontalAlignment.Left)
        MastList.Columns.Add("Added By User", 120, HorizontalAlignment.Left)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Lbl_Header2.Text = " Voucher Type : " & ReportFilters(2)
        ' Header dates follow the company date type, the same rule used for each row's date.
        If AppGlobals.Comp_CompanyDateType = DateTypeac Then
            Lbl_Header3.Text = "From : " & AssignDatein(ReportFilters(0)) & " To : " & AssignDatein(ReportFilters(1))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(0)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy")
        End If

        Dim masterStr(12) As String
        Dim lvitem As ListViewItem
        Dim sqlstatement As String = "            select dated, vchno,vchtype,vchcode,seriescode, approvalstatus , amount , [Approved By] as addby "
        sqlstatement = sqlstatement & " , (select name from master1 where code = tran1.v1 ) as partyname  "
        ' Status 1 alone, or "in( 1  , 2  )" when ReportFilters(5) is "Y" so rejected
        ' verifications appear too.
        sqlstatement = sqlstatement & "   from tran1 where approvalstatus in( 1 "
        If ReportFilters(5) = "Y" Then sqlstatement = sqlstatement & " , 2 "
        ' Both dates pass through CDateSave before being placed in the SQL; the range includes
        ' both ends.
        sqlstatement = sqlstatement & "  ) And dated >= " & CDateSave(CDate(ReportFilters(0)), 0, False) & " And dated <= " & CDateSave(CDate(ReportFilters(1)), 0, False)
        ' "ALL" adds no user filter; "ONE" limits rows to the name in ReportFilters(4).
        If ReportFilters(3) = "ALL" Then
        ElseIf ReportFilters(3) = "ONE" Then
            ' Single quotes are doubled so a name containing an apostrophe stays inside the SQL
            ' string literal.
            sqlstatement = sqlstatement & " and [Approved By] = '" & Replace(ReportFilters(4) & "", "'", "''") & "'"
        End If
        ' Each voucher name maps to a fixed vchtype code; "All Vouchers" or any unmatched name
        ' adds no type filter.
        If ReportFilters(2) = "All Vouchers" Then
            sqlstatement = sqlstatement & ""
        ElseIf ReportFilters(2) = "Sale Quotation" Then
            sqlstatement = sqlstatement & " and vchtype= " & 26
        ElseIf ReportFilters(2) = "Sale Order" Then
            sqlstatement = sqlstatement & " and vchtype= " & 12
        ElseIf ReportFilters(2) = "Sales" Then
            sqlstatement = sqlstatement & " and vchtype= " & 9
        ElseIf ReportFilters(2) = "Sales Return" Then
            sqlstatement = sqlstatement & " and vchtype= " & 3
        ElseIf ReportFilters(2) = "Purchase Quotation" Then
            sqlstatement = sqlstatement & " and vchtype= " & 27
        ElseIf ReportFilters(2) = "Purchase Order" Then
            sqlstatement = sqlstatement & " and vchtype= " & 13
        ElseIf ReportFilters(2) = "Purchase" Then
            sqlstatement = sqlstatement & " and vchtype= " & 2
        ElseIf ReportFilters(2) = "Purchase Return" Then
            sqlstatement = sqlstatement & " and vchtype= " & 10
        ElseIf ReportFilters(2) = "Delivery Note" Then
            sqlstatement = sqlstatement & " and vchtype= " & 11
        ElseIf ReportFilters(2) = "Material Receipt Note" Then
            sqlstatement = sqlstatement & " and vchtype =" & 4
        ElseIf ReportFilters(2) = "Stock Transfer" Then
            sqlstatement = sqlstatement & " and vchtype= " & 5
        ElseIf ReportFilters(2) = "Stock Journal" Then
            sqlstatement = sqlstatement & " and vchtype= " & 8
        ElseIf ReportFilters(2) = "Production" Then
            sqlstatement = sqlstatement & " and vchtype= " & 6
        ElseIf ReportFilters(2) = "Indent" Then
            sqlstatement = sqlstatement & " and vchtype= " & 31
        ElseIf ReportFilters(2) = "Work Order" Then
            sqlstatement = sqlstatement & " and vchtype= " & 30
        ElseIf ReportFilters(2) = "Payment" Then
            sqlstatement = sqlstatement & " and vchtype= " & 19
        ElseIf ReportFilters(2) = "Receipt" Then
            sqlstatement = sqlstatement & " and vchtype= " & 14
        ElseIf ReportFilters(2) = "Gate Pass In" Then
            sqlstatement = sqlstatement & " and vchtype= " & 28
        ElseIf ReportFilters(2) = "Gate Pass Out" Then
            sqlstatement = sqlstatement & " and vchtype= " & 29
        ElseIf ReportFilters(2) = "Internal Challan Issue" Then
            sqlstatement = sqlstatement & " and vchtype= " & 40
        ElseIf ReportFilters(2) = "Internal Challan Receipt" Then
            sqlstatement = sqlstatement & " and vchtype= " & 41
        End If
        sqlstatement = sqlstatement & " order by dated , vchno "

        Dim stockrs As New ADODB.Recordset

        stockrs = QueryExecutor.RunSqlQueryReturn(sqlstatement, 1)
        rowcnt = 1
        Do While stockrs.EOF = False

            If AppGlobals.reportAbort = True Then
                GoTo ReportEnd
            End If
            ' Same progress formula as the master report, based on the recordset's RecordCount.
            PrgressBar.Value = (rowcnt / stockrs.RecordCount) * 100
            rowcnt = rowcnt + 1
            masterStr(0) = ""
            masterStr(1) = ""
            masterStr(2) = ""
            masterStr(3) = ""
            masterStr(4) = ""
            masterStr(5) = ""
            masterStr(6) = ""

            ' Unlike the master report, the date is formatted without CDate and with no NULL
            ' check.
            If AppGlobals.Comp_CompanyDateType = DateTypeac Then
                masterStr(0) = AssignDatein(stockrs("Dated").Value)
            Else
                masterStr(0) = Format(stockrs("Dated").Value, "dd-MM-yyyy")
            End If
            masterStr(1) = Trim(stockrs("vchno").Value)
            ' The type column shows the short name for the numeric vchtype.
            masterStr(2) = VoucherUtility.Vchtype2ShortName(stockrs("vchtype").Value)

            If IsDBNull(stockrs("partyname").Value) = False Then
                masterStr(3) = stockrs("partyname").Value
            End If

            If IsDBNull(stockrs("amount").Value) = False Then
                ' The running total lives in Throw_Total_Footer(4) as formatted text: a blank
                ' value becomes 0, then e.g. "1,200.00" plus "300.50" is stored as "1,500.50",
                ' which depends on CDbl reading the comma-grouped text back.
                masterStr(4) = CommaSeperation(stockrs("amount").Value, 2)
                ' The total builds on whatever Throw_Total_Footer(4) holds after
                ' LoadMastlistHeader was called with the array.
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                Throw_Total_Footer(4) = CommaSeperation(CDbl(Throw_Total_Footer(4)) + CDbl(masterStr(4)), 2)
            End If

            ' The query admits only statuses 1 and 2, so these two branches cover every row
            ' returned.
            If stockrs("approvalstatus").Value = 1 Then
                masterStr(5) = "Unverified"
            ElseIf stockrs("approvalstatus").Value = 2 Then
                masterStr(5) = "Rejected Verification"
            End If


            If IsDBNull(stockrs("addby").Value) = False Then
                masterStr(6) = stockrs("addby").Value
            End If

            lvitem = New ListViewItem(masterStr)
            ' Tag layout is "vchcode;vchtype;seriescode;approvalstatus;", keeping the keys needed
            ' to find the voucher again.
            lvitem.Tag = stockrs("vchcode").Value & ";" & stockrs("vchtype").Value & ";" & stockrs("seriescode").Value & ";" & stockrs("approvalstatus").Value & ";"
            MastList.Items.Add(lvitem)
            stockrs.MoveNext()
        Loop

        ' Set only after a full pass, as in the master report; an abort skips it.
        Lbl_Footer3.Text = " Press F4 To Change Voucher Approval Status"
        Lbl_Footer3.ForeColor = Color.Red

' Shared cleanup for all exits: same global settings and progress-bar reset as the master report.
ReportEnd:
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
