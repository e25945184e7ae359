' Builds two credit limit variance reports into a ListView, one row per account or one row per
' account group, each comparing a credit limit with a balance as of a report date. Both methods
' follow the same sequence: an early exit on refresh, then column and header setup, then a
' filtered query on master1, then a row loop that fills the list, the progress bar and running
' footer totals in Throw_Total_Footer. Both methods rely on shared flags in AppGlobals. The loops
' poll reportAbort on every row, and both methods set it and tmpentercnt to True when they finish.
Imports System.Data.OleDb
Imports ADODB
Partial Public Class MixReport
    Sub loadAccountWisecreditlimitvarience(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), _
                                      ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                     ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpholdername As Long
        ' When refresh is ticked and the report has already loaded once, the list is left as it
        ' is. The flags are set and the progress bar is hidden exactly as at the normal end, so
        ' the caller sees a completed run.
        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Marks the report as loaded, so the next call with RefreshReport checked takes the early
        ' exit above.
        ReportReload = True
        LableHading.Text = "Account Wise Credit Limit Varience"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ViewData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Party Name", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Credit Limit Amt.", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Limit Amt.", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Cross Limit Amt.", 160, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' ReportFilters layout for this report: index 0 is the selection mode, 1 is the group
        ' name, 2 is the account or category name, 3 is the as-on date, and 4 is the "N" flag.
        If ReportFilters(0) = "ONE" Then
            Lbl_Header2.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account Name : All Accounts"
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header2.Text = "Account Name : Selected Accounts"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header2.Text = "Account Category : " & ReportFilters(2)
        End If
        ' Month-type companies show the date through ChangeRepDateToMonth, and all others show it
        ' as dd-MM-yyyy.
        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeMonth Then
            Lbl_Header3.Text = "Report Date As On : " & ChangeRepDateToMonth(ReportFilters(3))
        Else
            Lbl_Header3.Text = "Report Date As On : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If

        ' Only indexes 0 to 4 are filled, so each item carries extra empty entries beyond the five
        ' columns.
        Dim SingleRow(9) As String 'when u declare like this the array will reamin of index from 0 to 9
        ShowHeader("AccountWisecreditlimitvarience", MastList)
        Dim MastItem As ListViewItem
        Dim sqlstr As String
        Dim Accountsrs As ADODB.Recordset
        ' Each account row carries its opening balance (v12), its credit limit (v24) and the sum
        ' of tran2.v3 up to the report date. That sum is NULL when the account has no transactions
        ' in range.
        sqlstr = "select code,name,v12 as opbal,v24 as creditbal  " & _
                " ,(select sum(v3) from tran2 where mastercode1=master1.code and dated <= " & convertDateTypeToDb(CDate(ReportFilters(3)), 0, False) & " ) as bal  "

        sqlstr = sqlstr & " from master1 where mastertype=2 "
        ' With "N", accounts whose credit limit is zero or negative are excluded.
        If ReportFilters(4) = "N" Then
            sqlstr = sqlstr & " and v24>0  "
        End If

        If ReportFilters(0) = "ONE" Then
            sqlstr = sqlstr & " and code= " & MasterData.MasterName2Code(CStr(ReportFilters(2)), 2, 0) & "  "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The literal -1 is concatenated directly after Getgroupunder's output inside the IN
            ' list of parent groups.
            sqlstr = sqlstr & " and code in (select m.code from master1 as m where m.parentgrp in (" & Getgroupunder(CStr(ReportFilters(1)), False) & "-1))"
        ElseIf ReportFilters(0) = "ALL" Then
            sqlstr = sqlstr & " "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is pasted in as-is, so it must already be a comma-separated list
            ' of codes.
            sqlstr = sqlstr & " and code in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            sqlstr = sqlstr & " and code in (select mastercode from mastercategory where catecode=" & MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") "
        End If
        sqlstr = sqlstr & " order by name "
        sqlstr = sqlstr & ""
        sqlstr = sqlstr & ""
        Accountsrs = New Recordset
        Accountsrs = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
        tmpholdername = 1
        ' Records are read in name order, since the query ends with "order by name".
        While Not Accountsrs.EOF

            ' The abort flag is checked before each record. If reportAbort is still True from an
            ' earlier run, the loop stops before adding any rows, so it must be cleared before a
            ' new run.
            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            ' Example: with 200 records, the 50th record sets the bar to 25.
            PrgressBar.Value = (tmpholdername / Accountsrs.RecordCount) * 100
            tmpholdername = tmpholdername + 1
            SingleRow(0) = ""
            SingleRow(1) = ""
            SingleRow(2) = ""
            SingleRow(3) = ""
            SingleRow(4) = ""

            SingleRow(0) = Accountsrs.Fields("name").Value

            SingleRow(1) = ConvDec(Accountsrs.Fields("creditbal").Value, 2)
            ' A blank footer slot is seeded with 0 before the first addition. After that, the
            ' total string is updated from its own previous value on every row.
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                Throw_Total_Footer(1) = 0
            End If
            Throw_Total_Footer(1) = ConvDec(Throw_Total_Footer(1) + CDbl(Accountsrs.Fields("creditbal").Value), 2)

            Dim tempbal As Double = 0
            ' A NULL transaction sum means only the opening balance counts toward the balance.
            If IsDBNull(Accountsrs.Fields("bal").Value) = False Then
                tempbal = Accountsrs.Fields("opbal").Value + Accountsrs.Fields("bal").Value
            Else
                tempbal = Accountsrs.Fields("opbal").Value
            End If
            Dim BalLimitAmt As Double = 0
            ' The balance is added to the limit. Example: limit 10000, opening -2000 and
            ' transactions -3000 give a balance of -5000 and a remaining amount of 5000.
            BalLimitAmt = Accountsrs.Fields("creditbal").Value + tempbal
            SingleRow(2) = ConvDec(tempbal, 2)

            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = ConvDec(Throw_Total_Footer(2) + tempbal, 2)

            ' A positive remainder goes to the Pending column. Zero or a negative remainder is
            ' negated into the Cross column, so exactly one of the two is filled for each row.
            ' Example: a balance of -12000 on a 10000 limit gives -2000, which shows as Cross
            ' 2000.
            If BalLimitAmt > 0 Then
                SingleRow(3) = ConvDec(BalLimitAmt, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = ConvDec(Throw_Total_Footer(3) + BalLimitAmt, 2)

            Else
                SingleRow(4) = ConvDec((BalLimitAmt) * -1, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = ConvDec(Throw_Total_Footer(4) + ((BalLimitAmt) * -1), 2)


            End If
            MastItem = New ListViewItem(SingleRow)
            ' The tag holds the account code followed by ";".
            MastItem.Tag = Accountsrs.Fields("code").Value & ";"

            MastList.Items.Add(MastItem)
            Accountsrs.MoveNext()

        End While

        ' Both flags are left True on exit, whether the loop ran to the end or was aborted.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    Sub loadGroupWisecreditlimitvarience(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), _
                                      ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, _
                                     ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim tmpholdername As Long

        If RefreshReport.Checked And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Group Wise Credit Limit Varience"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ViewData(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Group Name", 430, HorizontalAlignment.Left)
        MastList.Columns.Add("Credit Limit Amt.", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Limit Amt.", 170, HorizontalAlignment.Right)
        MastList.Columns.Add("Cross Limit Amt.", 160, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' ReportFilters layout for this report: index 0 is the mode (GROUP or ALL), 1 is the group
        ' name, 2 is the as-on date, and 3 is the "N" flag.
        If ReportFilters(0) = "GROUP" Then
            Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header2.Text = "Account Name : All Groups"
        End If

        If AppGlobals.Comp_CompanyDateType = CompanyDateTypeMonth Then
            Lbl_Header3.Text = "Report Date As On : " & ChangeRepDateToMonth(ReportFilters(2))
        Else
            Lbl_Header3.Text = "Report Date As On : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        Dim SingleRow(9) As String 'when u declare like this the array will reamin of index from 0 to 9
        ShowHeader("GroupWisecreditlimitvarience", MastList)
        Dim MastItem As ListViewItem
        Dim sqlstr As String
        Dim mastrs As ADODB.Recordset
        ' Groups are master1 rows with mastertype 1, and the group's own credit limit is read from
        ' v1, not v24.
        sqlstr = "select name,code,v1 as creditbal from master1 where mastertype=1"
        ' With "N", only groups with a positive v1 limit are listed.
        If ReportFilters(3) = "N" Then
            sqlstr = sqlstr & " and v1>0 "
        End If
        If ReportFilters(0) = "GROUP" Then
            ' Here the group codes themselves are filtered, rather than the accounts under them.
            sqlstr = sqlstr & " and code in ( " & Getgroupunder(CStr(ReportFilters(1)), False) & "-1) "
        End If
        sqlstr = sqlstr & " order by name "

        mastrs = New Recordset
        mastrs = QueryExecutor.RunSqlQueryReturn(sqlstr, 1)
        tmpholdername = 1
        While Not mastrs.EOF

            If AppGlobals.reportAbort = True Then
                Exit While
            End If
            PrgressBar.Value = (tmpholdername / mastrs.RecordCount) * 100
            tmpholdername = tmpholdername + 1
            SingleRow(0) = ""
            SingleRow(1) = ""
            SingleRow(2) = ""
            SingleRow(3) = ""
            SingleRow(4) = ""
            Dim GroupBal As Double = 0
            Dim sqlstr1 As String
            ' A second query runs once per group. It loads the accounts whose parentgrp is exactly
            ' this group's code, with each account's opening balance and transaction sum up to the
            ' report date.
            sqlstr1 = "select code,name,v12 as opbal,v24 as creditbal  " & _
                " ,(select sum(v3) from tran2 where mastercode1=master1.code and dated <= " & convertDateTypeToDb(CDate(ReportFilters(2)), 0, False) & " ) as bal  "
            sqlstr1 = sqlstr1 & " from master1 where mastertype=2 "
            sqlstr1 = sqlstr1 & " and code in (select m.code from master1 as m where m.parentgrp=" & mastrs.Fields("code").Value & ")"
            sqlstr = sqlstr & " order by name "
            sqlstr = sqlstr & ""
            sqlstr = sqlstr & ""
            Dim Accountsrs As ADODB.Recordset

            Accountsrs = New Recordset
            ' Only sqlstr1 is executed here, so the appends made to sqlstr just above have no
            ' effect on this inner query.
            Accountsrs = QueryExecutor.RunSqlQueryReturn(sqlstr1, 1)

            ' The group balance is the sum of each account's opening balance plus its
            ' transactions. Accounts with no transactions in range add only their opening balance.
            ' A group with no direct accounts gets a balance of 0.
            While Not Accountsrs.EOF


                Dim tempbal As Double = 0
                If IsDBNull(Accountsrs.Fields("bal").Value) = False Then
                    tempbal = Accountsrs.Fields("opbal").Value + Accountsrs.Fields("bal").Value
                Else
                    tempbal = Accountsrs.Fields("opbal").Value
                End If
                GroupBal = GroupBal + tempbal
                Accountsrs.MoveNext()
            End While
            ' The group's own limit from v1 is added to the footer. The accounts' v24 limits are
            ' not used in this report.
            SingleRow(0) = mastrs.Fields("name").Value

            SingleRow(1) = ConvDec(mastrs.Fields("creditbal").Value, 2)
            If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                Throw_Total_Footer(1) = 0
            End If
            Throw_Total_Footer(1) = ConvDec(Throw_Total_Footer(1) + CDbl(mastrs.Fields("creditbal").Value), 2)

            SingleRow(2) = ConvDec(GroupBal, 2)
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                Throw_Total_Footer(2) = 0
            End If
            Throw_Total_Footer(2) = ConvDec(Throw_Total_Footer(2) + GroupBal, 2)
            Dim BalLimitAmt As Double = 0
            ' The same split as the account report applies. Example: limit 50000 and a group
            ' balance of -60000 give -10000, which shows as Cross 10000. A result of exactly zero
            ' also lands in the Cross column, shown as 0.
            BalLimitAmt = mastrs.Fields("creditbal").Value + GroupBal

            If BalLimitAmt > 0 Then
                SingleRow(3) = ConvDec(BalLimitAmt, 2)
                If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                    Throw_Total_Footer(3) = 0
                End If
                Throw_Total_Footer(3) = ConvDec(Throw_Total_Footer(3) + BalLimitAmt, 2)

            Else
                SingleRow(4) = ConvDec((BalLimitAmt) * -1, 2)
                If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                    Throw_Total_Footer(4) = 0
                End If
                Throw_Total_Footer(4) = ConvDec(Throw_Total_Footer(4) + ((BalLimitAmt) * -1), 2)


            End If
            MastItem = New ListViewItem(SingleRow)
            ' The tag holds the group code followed by ";".
            MastItem.Tag = mastrs.Fields("code").Value & ";"

            MastList.Items.Add(MastItem)
            mastrs.MoveNext()

        End While

        ' The same completion state is set as in the account report, and reportAbort ends up True.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
