' Two report loaders fill a ListView with master records that are waiting on approval:
' loadMasterApproval1 lists rows of master1 with g1 = 1 as unverified, and loadMasterApproval2
' lists rows with g1 of 3 or 4 together with their latest remark. Both follow the same path: a
' reload guard, a reset of the list and labels, then collecting master types from userapproval.
' They then build one query over master1 with correlated subqueries into MasterVchApproval and
' walk the recordset to fill the columns and a semicolon-joined Tag. They share the module flags
' reportAbort and tmpentercnt, and both set each of them to True on every exit. The SQL text
' branches on gproAppName.
Imports System.Math
Imports ADODB
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports GALRAZO.GlobarVar
Partial Public Class AuditApproveRepModule

    ''' <summary>
    ''' Lists unverified masters (g1 = 1) for the family named in ReportFilters(0). ReportReload is
    ''' ByRef, so the caller's flag records that a load has happened. reportAbort must be False on
    ''' entry, because the row loop leaves at the first row when it is True.
    ''' </summary>
    Public Sub loadMasterApproval1(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmplngcnt As Long
        ' With the refresh box checked and a load already done, nothing is queried. The method
        ' only raises the stop flags and hides the progress bar, which halts a loop that is still
        ' running.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any work, so the next call with the refresh box checked takes the stop
            ' branch above.
            ReportReload = True

            LableHading.Text = "Pending Verifications"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            ' The header and footer labels go to GetHeadingTotalFooter before Lbl_Header2 and
            ' Lbl_Header3 are set below, so the texts written here replace whatever it put in
            ' those two.
            Call GetHeadingTotalFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Group", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Added By", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("System", 200, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header2.Text = "Master : " & ReportFilters(0)
            Lbl_Header3.Text = "Type : Unverified"
            ' There are 16 slots (0 to 15), but each row resets and fills only slots 0 to 5, one
            ' for each column added above.
            Dim arr(15) As String
            Call CreateGridColumns("MasterApproval1", MastList)
            Dim item As ListViewItem
            Dim Rs As New Recordset
            Dim MasterTypes As String = ""
            Dim sSQL As String
            Dim rsEmp As Recordset
            Dim rsSql As String
            rsSql = "select distinct v3 from userapproval  where v1= 1  "
            Rs = goDatabase.RunSqlQueryReturn(rsSql, 0)
            If Rs.RecordCount > 0 Then
                Do While Not Rs.EOF
                    MasterTypes = MasterTypes & Rs(0).Value & " , "
                    Rs.MoveNext()
                Loop
            End If
            ' The appended -1010 closes the trailing ", " left by the loop. With no userapproval
            ' rows it keeps the IN list from being empty.
            MasterTypes = MasterTypes & " -1010"
            sSQL = "Select code,mastertype,name,parentgrp,g1, "
            ' Each of the three subqueries takes the newest MasterVchApproval row for this code
            ' whose v3 equals the master's g1, sorted by t2 descending. The Acc_Model form wraps
            ' the value in CStr and sorts on t2 directly. The other form sorts on t2 converted to
            ' varchar(30), which compares t2 as text.
            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & "(select top 1 CStr(s.t1) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as username, "
            Else
                sSQL = sSQL & "(select top 1 s.t1 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as username, "
            End If

            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & "(select top 1 CStr(s.t2) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as dated,"
            Else
                sSQL = sSQL & "(select top 1 s.t2 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as dated,"
            End If

            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & " (select top 1 CStr(s.t3) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as systemName, "
            Else
                sSQL = sSQL & "(select top 1 s.t3 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as systemName, "
            End If
            sSQL = sSQL & "(select name from master1 as s where s.code=master1.parentgrp) as groupname "
            sSQL = sSQL & "from master1 where g1=1 and "
            ' "All Masters" uses the collected type list. The other four labels map to the fixed
            ' mastertype codes 2, 6, 15 and 208.
            If ReportFilters(0) = "All Masters" Then
                sSQL = sSQL & " mastertype in (" & MasterTypes & ") "
            ElseIf ReportFilters(0) = "Account Masters" Then
                sSQL = sSQL & " mastertype = 2 "
            ElseIf ReportFilters(0) = "Item Masters" Then
                sSQL = sSQL & " mastertype = 6 "
            ElseIf ReportFilters(0) = "Bill of Material" Then
                sSQL = sSQL & "mastertype=15 "
            ElseIf ReportFilters(0) = "Process BOM" Then
                sSQL = sSQL & "mastertype=208 "
            End If
            sSQL = sSQL & " order by name "
            rsEmp = New Recordset
            rsEmp = goDatabase.RunSqlQueryReturn(sSQL, 1)


            tmplngcnt = 1
            Do While Not rsEmp.EOF

                ' The abort check runs before every row. Jumping to abc skips the F4 footer hint,
                ' so that hint appears only after a full load.
                If reportAbort = True Then GoTo abc
                ' The row position is scaled to a percentage of RecordCount. For example, the 3rd
                ' of 12 rows gives 3 / 12 * 100 = 25.
                PrgressBar.Value = ((tmplngcnt / rsEmp.RecordCount) * 100)
                tmplngcnt = tmplngcnt + 1

                ' Clearing the slots keeps values from the previous row out of columns whose
                ' fields are null in this row.
                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                ' Name is copied without a null check, unlike the other fields.
                arr(0) = rsEmp.Fields("Name").Value

                If IsDBNull(rsEmp.Fields("groupname").Value) = False Then arr(1) = rsEmp.Fields("groupname").Value
                arr(2) = "Unverified"
                If IsDBNull(rsEmp.Fields("username").Value) = False Then arr(3) = rsEmp.Fields("username").Value
                ' When the company date type is cgeTRANDATETYPE, the date goes through AD.
                ' Otherwise it is shown as day-month-year with two-digit day and month.
                If IsDBNull(rsEmp.Fields("Dated").Value) = False Then
                    If Comp_CompanyDateType = cgeTRANDATETYPE Then
                        arr(4) = AD(CDate(rsEmp.Fields("Dated").Value))
                    Else
                        arr(4) = Format((CDate(rsEmp.Fields("Dated").Value)), "dd-MM-yyyy")
                    End If
                End If
                If IsDBNull(rsEmp.Fields("systemName").Value) = False Then arr(5) = rsEmp.Fields("systemName").Value

                item = New ListViewItem(arr)
                ' Each Tag holds "code;mastertype;g1;parentgrp;" with a trailing semicolon. For
                ' example, code 101 of type 2 at g1 1 under group 7 gives "101;2;1;7;".
                item.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("mastertype").Value & ";" & rsEmp.Fields("g1").Value & ";" & rsEmp.Fields("parentgrp").Value & ";"
                MastList.Items.Add(item)
                rsEmp.MoveNext()

            Loop
            Lbl_Footer3.Text = " Press F4 To Change Master Approval Status"
            Lbl_Footer3.ForeColor = Color.Red
        End If
' Both a finished load and an abort land here. Leaving reportAbort True means the caller must
' clear it before the next load. DoEvents lets the hidden progress bar repaint.
abc:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub


    End Sub

    ''' <summary>
    ''' Lists masters with g1 of 3 or 4. It works like loadMasterApproval1 but has a seventh Remarks
    ''' column and maps the status from g1. The same reportAbort precondition and ReportReload
    ''' handling apply.
    ''' </summary>
    Public Sub loadMasterApproval2(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmplngcnt As Long
        ' Same stop-only branch as in loadMasterApproval1: a checked refresh box after a completed
        ' load only halts the current run.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ReportReload = True

            LableHading.Text = "Pending Approvals"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            Call GetHeadingTotalFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MastList.Columns.Add("Particulars", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Group", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Status", 150, HorizontalAlignment.Left)
            MastList.Columns.Add("Added By", 100, HorizontalAlignment.Left)
            MastList.Columns.Add("Date", 120, HorizontalAlignment.Left)
            MastList.Columns.Add("System", 200, HorizontalAlignment.Left)
            MastList.Columns.Add("Remarks", 200, HorizontalAlignment.Left)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Lbl_Header2.Text = "Master : " & ReportFilters(0)
            Lbl_Header3.Text = "Type : Unapproved"
            ' Slots 0 to 6 are reset and filled for each row, matching the seven columns added
            ' above.
            Dim arr(15) As String
            Call CreateGridColumns("MasterApproval2", MastList)
            Dim item As ListViewItem
            Dim Rs As New Recordset
            Dim MasterTypes As String = ""
            Dim sSQL As String
            Dim rsEmp As Recordset
            Dim rsSql As String
            rsSql = "select distinct v3 from userapproval  where v1= 1  "
            Rs = goDatabase.RunSqlQueryReturn(rsSql, 0)
            If Rs.RecordCount > 0 Then
                Do While Not Rs.EOF
                    MasterTypes = MasterTypes & Rs(0).Value & " , "
                    Rs.MoveNext()
                Loop
            End If
            ' The appended -1010 closes the trailing separator and keeps the IN list valid when
            ' userapproval returns no rows.
            MasterTypes = MasterTypes & " -1010"
            sSQL = "Select code,mastertype,name,parentgrp,g1, "
            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & "(select top 1 CStr(s.t1) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as username, "
            Else
                sSQL = sSQL & "(select top 1 s.t1 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as username, "
            End If

            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & "(select top 1 CStr(s.t2) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as dated,"
            Else
                sSQL = sSQL & "(select top 1 s.t2 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as dated,"
            End If

            If gproAppName = "Acc_Model" Then
                sSQL = sSQL & " (select top 1 CStr(s.t3) from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by t2 desc) as systemName, "
            Else
                sSQL = sSQL & "(select top 1 s.t3 from MasterVchApproval as s where s.code=master1.code and v3=master1.g1 order by convert( varchar(30) , t2) desc) as systemName, "
            End If
            sSQL = sSQL & "(select name from master1 as s where s.code=master1.parentgrp) as groupname "

            If gproAppName = "Acc_Model" Then
                ' The remark comes from the newest MasterVchApproval row for the code with v2 = 1.
                ' Unlike the three subqueries above, it is not restricted to v3 matching g1.
                sSQL = sSQL & " , (select  top 1 cstr(t4) from MastervchApproval where code=master1.code and v2 = 1 order by t2 desc ) as remark   "
            Else
                sSQL = sSQL & " , (select  top 1 t4 from MastervchApproval where code=master1.code and v2 = 1 order by convert( varchar(30) , t2) desc ) as remark   "
            End If

            sSQL = sSQL & "from master1 where g1 in (3,4) and "
            If ReportFilters(0) = "All Masters" Then
                sSQL = sSQL & "mastertype in (" & MasterTypes & ") "
            ElseIf ReportFilters(0) = "Account Masters" Then
                sSQL = sSQL & "mastertype=2 "
            ElseIf ReportFilters(0) = "Item Masters" Then
                sSQL = sSQL & "mastertype=6 "
            ElseIf ReportFilters(0) = "Bill of Material" Then
                sSQL = sSQL & "mastertype=15 "
            ElseIf ReportFilters(0) = "Process BOM" Then
                sSQL = sSQL & "mastertype=208 "
            End If
            sSQL = sSQL & "order by name"
            rsEmp = New Recordset
            rsEmp = goDatabase.RunSqlQueryReturn(sSQL, 1)
            tmplngcnt = 1
            Do While Not rsEmp.EOF

                If reportAbort = True Then GoTo abc
                ' The percentage has the same form as in loadMasterApproval1. For example, row 5
                ' of 20 gives 25.
                PrgressBar.Value = ((tmplngcnt / rsEmp.RecordCount) * 100)
                tmplngcnt = tmplngcnt + 1


                arr(0) = ""
                arr(1) = ""
                arr(2) = ""
                arr(3) = ""
                arr(4) = ""
                arr(5) = ""
                arr(6) = ""
                arr(0) = rsEmp.Fields("Name").Value

                If IsDBNull(rsEmp.Fields("groupname").Value) = False Then arr(1) = rsEmp.Fields("groupname").Value
                ' g1 = 3 shows "Verified" and g1 = 4 shows "Unapproved". Because of the query
                ' filter, no other g1 value reaches this line.
                If rsEmp.Fields("g1").Value = 3 Then arr(2) = "Verified" Else If rsEmp.Fields("g1").Value = 4 Then arr(2) = "Unapproved"
                If IsDBNull(rsEmp.Fields("username").Value) = False Then arr(3) = rsEmp.Fields("username").Value
                If IsDBNull(rsEmp.Fields("Dated").Value) = False Then
                    If Comp_CompanyDateType = cgeTRANDATETYPE Then
                        arr(4) = AD(CDate(rsEmp.Fields("Dated").Value))
                    Else
                        arr(4) = Format((CDate(rsEmp.Fields("Dated").Value)), "dd-MM-yyyy")
                    End If
                End If
                If IsDBNull(rsEmp.Fields("systemName").Value) = False Then arr(5) = rsEmp.Fields("systemName").Value
                If IsDBNull(rsEmp.Fields("remark").Value) = False Then arr(6) = rsEmp.Fields("remark").Value

                item = New ListViewItem(arr)

                MastList.Items.Add(item)
                ' The Tag is set after Add, which still works because the list holds this same
                ' item object. Its format matches loadMasterApproval1, for example "101;6;4;7;".
                item.Tag = rsEmp.Fields("code").Value & ";" & rsEmp.Fields("mastertype").Value & ";" & rsEmp.Fields("g1").Value & ";" & rsEmp.Fields("parentgrp").Value & ";"
                rsEmp.MoveNext()

            Loop
            ' The F4 hint is reached only when the loop ends without an abort.
            Lbl_Footer3.Text = " Press F4 To Change Master Approval Status"
            Lbl_Footer3.ForeColor = Color.Red
        End If
' A finished load and an abort both end here. reportAbort is left True, and the progress bar is
' hidden before returning.
abc:
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub
    End Sub


End Class
