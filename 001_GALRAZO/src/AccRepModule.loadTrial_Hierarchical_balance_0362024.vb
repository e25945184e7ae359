' Builds a hierarchical trial balance into a WinForms ListView from ADO recordsets returned by
' AppGlobals.QueryExecutor. The one method walks the top-level groups in master1. For each group
' it sums account balances from tran2 and from ClosingStockValuenew using four-branch UNION ALL
' queries, then writes a blue group row, indented account rows, and rows for the groups listed by
' removeGrpc_SundryDb together with their accounts. ReportFilters is read by position and drives
' every query and layout choice. ReportState flags and the ByRef Throw_Total_Footer array carry
' state in and out of the call, and running totals build up in the footer as formatted text.
Partial Public Class AccRepModule

    ''' <summary>
    ''' Fills MastList with a trial balance and runs several queries per top-level group plus two or
    ''' three per related group. ReportFilters is positional: 0 is 'ALL' or a single group, 1 the
    ''' group name, 2 the report date, 3 an SQL expression used as the display name, 4 and 5 show
    ''' zero-balance accounts and groups, 6 and 7 choose codes 116 and 117, 8 the two-column layout,
    ''' 9 and 10 keep parents 117 and 116, and 11 selects opening or closing balance. Everything the
    ''' caller sees comes back through ByRef arguments, the list, the labels and ReportState.
    ''' </summary>
    Public Sub loadTrial_Hierarchical_balance_0362024(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim ListSQL As String
        Dim ListItem1 As ListViewItem
        ' Top-level groups returned by ListSQL; the outer loop walks it with EOF and MoveNext.
        Dim Record1 As ADODB.Recordset
        Dim CrGroupName As String
        ' Balance of the current top-level group. It is reset at the start of each outer pass and
        ' fed by the group's own total query and by every related-group query before the group row
        ' is written.
        Dim totalop As Double

        ' RecordGroups lists the related groups used for the group total, RecordCr holds the
        ' group's own total query, RecordCr2 each related group's total, and RecordCr1 the group's
        ' account rows.
        Dim RecordGroups, RecordCr, RecordCr1, RecordCr2 As ADODB.Recordset
        Dim GroupSQL, AccountSQL, CrSQL As String
        ' Each pair holds the bal column (0 when NULL) in the first variable and v12 plus that
        ' amount in the second, which is the figure summed or displayed.
        Dim CrOpBal, CrOpBal1, GrpOpBal, GrpOpBal1, AccOpBal, AccOpBal1 As Double

        ' RecordCr3 holds the account rows of one related group in the second pass.
        Dim RecordCr3 As ADODB.Recordset
        Dim SubAccOpBal, SubAccOpBal1 As Double

        ' Record_Sundry_List is the second pass over the related groups, and RecordSundryCr is
        ' that pass's total query for one of them.
        Dim Record_Sundry_List As ADODB.Recordset
        Dim SundryparentSql, GroupparentSql As String
        Dim RecordSundryCr As ADODB.Recordset
        ' SundryTotal is one related group's balance; its sign and the group's code decide which
        ' amount columns and footer slots that row fills.
        Dim SundryCrOpBal, SundryCrOpBal1, SundryTotal As Double

        ' A second call while the refresh box is checked does not rebuild. ReportReload is set
        ' True on every build and returned ByRef, so the next call with the box checked lands
        ' here, and with the box cleared it rebuilds. Rows already in the list stay as they are.
        If (RefreshReport.Checked = True) And (ReportReload = True) Then
            ' These are the same two flags a finished build sets, so this branch leaves
            ' ReportState as a completed run would.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before any query runs, so even an aborted build counts as loaded for the refresh
            ' check above.
            ReportReload = True
            LableHading.Text = "Trial Balance"
            ' Both rows and columns are cleared because the column set depends on ReportFilters(8)
            ' and can differ from the previous run.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' FilterHead is called again further down with the same arguments, and the header
            ' labels this method sets are assigned after that second call.
            FilterHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Column 0 holds the row label with its indentation prefix. Amounts go into the
            ' columns added next, and CRHide_str_head indexes map onto them in order.
            MastList.Columns.Add("Account/Group Detail", 410, HorizontalAlignment.Left)

            ' 'Y' gives the two-column layout: slot 1 is Dr and slot 2 is Cr. Group rows then
            ' carry no amounts, and account and related-group amounts, together with
            ' Throw_Total_Footer slots 1 and 2, land in these two columns.
            If ReportFilters.Item(8) = "Y" Then
                MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
            Else
                ' Four-column layout: slot 1 group Dr, 2 account Dr, 3 group Cr, 4 account Cr.
                ' Group totals use slots 1 and 3, while account figures and the footer use slots 2
                ' and 4.
                MastList.Columns.Add("Group Balance (Dr.)", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Dr.)", 180, HorizontalAlignment.Right)
                MastList.Columns.Add("Group Balance (Cr.)", 170, HorizontalAlignment.Right)
                MastList.Columns.Add("AccountBalance (Cr.)", 180, HorizontalAlignment.Right)
            End If
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' Called once every column exists, so the layout it receives matches the filter-driven
            ' column set.
            LBreportlayout("ClosingTrialHierarchicalBalanceOnly", MastList)

            ' Row buffer reused for every ListView row. Eleven slots are allocated, but only slots
            ' 0 to 4 ever receive data. Each loop clears the slots before filling them, so amounts
            ' from the previous row do not carry over.
            Dim CRHide_str_head(10) As String

            ' The Header2, Header4 and Header5 assignments below run after this call returns, so
            ' they replace any text it leaves on those labels.
            FilterHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' 'ALL' selects every top-level group. Any other value means ReportFilters(1) names
            ' the group reported, the same choice ListSQL makes below.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header2.Text = "All Groups"
            Else
                Lbl_Header2.Text = "Group Name : " & ReportFilters(1)
            End If

            ' The same 'Opening Balance' test later picks '<' over '<=' against the report date in
            ' every balance query. Opening figures therefore exclude that day's tran2 rows and
            ' closing figures include them.
            If ReportFilters(11) = "Opening Balance" Then
                Lbl_Header4.Text = "Balance To Be Shown  :  Opening Bal."
            Else
                Lbl_Header4.Text = "Balance To Be Shown  :  Closing Bal."
            End If

            ' When the company date type equals DateFormatTag, the text comes from
            ' CalDateLabeling. Otherwise ReportFilters(2) goes through CDate, which throws on text
            ' it cannot parse as a date.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "Report as on : " & CalDateLabeling(ReportFilters(2))
            Else
                Lbl_Header5.Text = "Report as on : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
            End If

            Dim StrSQLRes_20A, StrSQLRes_16A, StrSQLRes_4A, StrSQLRes_20B, StrSQLRes_3B, StrSQLRes_6, StrSQLRes_Total As String
            ' Wrapping each mastercode1 result in empty strings only forces string concatenation.
            ' The pieces are later pasted one after another into in (...) lists of parent codes.
            StrSQLRes_20A = "" & mastercode1(122) & ""
            StrSQLRes_16A = "" & mastercode1(123) & ""
            StrSQLRes_4A = "" & mastercode1(124) & ""
            StrSQLRes_20B = "" & mastercode1(126) & ""
            StrSQLRes_3B = "" & mastercode1(125) & ""
            StrSQLRes_6 = "" & mastercode1(127) & ""
            StrSQLRes_Total = "" & mastercode1(115) & ""

            Dim SqlResidual As String
            ' SqlResidual is used both inside StrSQLRes_AllGroups and on its own as the parent
            ' list of the third branch in every balance query.
            SqlResidual = "" & mastercode1(108) & ""

            Dim StrSQLRes_AllGroups, StrSQLRes_SubGroups As String
            StrSQLRes_AllGroups = ""
            ' Parent-code list used by the first branch of every balance query to exclude
            ' accounts, so those accounts are counted only by the later branches that name these
            ' lists. The trailing -1 is the final element of the in (...) list.
            StrSQLRes_AllGroups = StrSQLRes_AllGroups & "" & StrSQLRes_20A & "" & StrSQLRes_16A & "" & StrSQLRes_4A & "" & StrSQLRes_20B & "" & StrSQLRes_3B & "" & StrSQLRes_6 & "" & StrSQLRes_Total & "" & SqlResidual & "-1"
            StrSQLRes_SubGroups = ""
            ' Narrower list for the second branch. Example: if the current group's code appears
            ' here, the first branch returns nothing for it and the second returns its accounts,
            ' with balances counted only from the books-start date.
            StrSQLRes_SubGroups = StrSQLRes_SubGroups & "" & StrSQLRes_20A & "" & StrSQLRes_16A & "" & StrSQLRes_4A & "" & StrSQLRes_20B & "" & StrSQLRes_3B & "" & StrSQLRes_6 & "-1"

            ' Returns only code and name; every balance is computed later with a separate query
            ' per group.
            ListSQL = " select code, name from master1 "
            If ReportFilters(0) = "ALL" Then
                ListSQL += " where mastertype=1"
                ' Exclusions for parents 117 and 116 apply only when the matching account setting
                ' is on and the matching filter is not 'Y'. In this branch parentgrp=0 is also
                ' required, so they remove no rows here. In the named-group branch they drop the
                ' chosen group if its parent is 117 or 116.
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        ListSQL += " "
                    Else
                        ListSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        ListSQL += " "
                    Else
                        ListSQL += " and parentgrp not in(116)"
                    End If
                End If
                ' Only groups whose parent is 0 are listed, sorted by name, and each becomes one
                ' outer pass.
                ListSQL += " and parentgrp=0 order by name "
            Else
                ' Single quotes in the name are doubled so it stays inside the SQL literal. This
                ' branch has no parentgrp=0 condition and no ordering, so a group at any level can
                ' be reported, and every group carrying that exact name is returned.
                ListSQL = ListSQL & " where code in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters(1)), "'", "''") & "') ) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        ListSQL += " "
                    Else
                        ListSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        ListSQL += " "
                    Else
                        ListSQL += " and parentgrp not in(116)"
                    End If
                End If
            End If

            Record1 = New ADODB.Recordset
            ' The recordset is read forward through EOF and MoveNext, and its RecordCount drives
            ' the progress bar.
            Record1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(ListSQL, 1)
            totalop = 0
            ' ProgressCounter is not declared in this method, so its value lives outside it. It is
            ' reset here so the bar restarts with each build.
            ProgressCounter = 1
            While Record1.EOF = False
                ' Checked once per top-level group, so an abort only takes effect between groups.
                ' Exit Sub keeps the rows added so far, leaves the progress bar visible and skips
                ' the end-of-run flag updates. The method never sets reportAbort back to False, so
                ' a build adds no rows unless the caller has cleared it.
                If ReportState.reportAbort = True Then
                    Exit Sub
                End If
                ' Percentage of groups started. Example with three groups: CInt(1/3*100) = 33,
                ' then 67, then 100. An empty result never reaches this division because the loop
                ' body does not run.
                PrgressBar.Value = CInt(ProgressCounter / Record1.RecordCount * 100)
                ProgressCounter += 1

                ' Clears the buffer for the group row. Slots 1 and 3 are filled later only for a
                ' non-zero total in the four-column layout.
                CRHide_str_head(0) = ""
                CRHide_str_head(1) = ""
                CRHide_str_head(2) = ""
                CRHide_str_head(3) = ""
                CRHide_str_head(4) = ""
                CRHide_str_head(5) = ""
                CRHide_str_head(6) = ""

                ' Reset per group so each group row shows only its own total.
                totalop = 0

                ' The same call is repeated before each query that uses it. Its returned text is
                ' placed directly in front of -1 inside an in (...) list of parent codes.
                GroupparentSql = removeGrpc_SundryDb(Record1.Fields("name").Value, False)

                ' Four-branch UNION ALL giving one row per account with columns code, nam, v12 and
                ' bal. ReportFilters(3) is inserted as SQL text for nam. This first branch takes
                ' accounts directly under the current group whose parent is not in
                ' StrSQLRes_AllGroups, and sums all of their tran2.v8 up to the report date with
                ' no lower bound.
                CrGroupName = " select * from (select code, " & ReportFilters(3) & " as nam,v12 "
                CrGroupName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    CrGroupName = CrGroupName & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    CrGroupName = CrGroupName & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                ' group by mastercode1 makes the correlated subquery yield one sum, or NULL when
                ' the account has no rows in range; the reading loop turns NULL into 0.
                CrGroupName += " group by mastercode1 ) as bal "
                ' The group code is concatenated unquoted, so the database compares it as a
                ' number.
                CrGroupName = CrGroupName & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record1.Fields("code").Value & ")"
                ' With CreditBalUnderCrGrp on and ReportFilters(9) not 'Y', accounts whose parent
                ' is 117 drop out. The parent is already fixed to this group, so this only removes
                ' rows when the group's own code is 117. The 116 rule below works the same way
                ' with DebitBalUnderDrGrp and ReportFilters(10).
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(116)"
                    End If
                End If

                ' Second branch: same columns, but it counts only transactions from the
                ' books-start date onward, for accounts whose parent is this group and is also in
                ' StrSQLRes_SubGroups.
                CrGroupName = CrGroupName & " union all select code, " & ReportFilters(3) & " as nam,v12 "
                CrGroupName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    ' Using a bound of one day before the start keeps rows dated on the start day
                    ' itself. Example: with start day D the bound is > D-1, so a row dated D
                    ' counts. The upper bound follows the opening or closing rule above.
                    CrGroupName = CrGroupName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    CrGroupName = CrGroupName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                CrGroupName += " group by mastercode1 ) as bal "
                ' Both parentgrp conditions must hold, so this branch returns rows only when the
                ' current group's code itself appears in StrSQLRes_SubGroups.
                CrGroupName = CrGroupName & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record1.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(116)"
                    End If
                End If

                ' Third branch: the same books-start window, for accounts under any parent listed
                ' in SqlResidual.
                CrGroupName = CrGroupName & " union all select code, " & ReportFilters(3) & " as nam,v12 "
                CrGroupName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    CrGroupName = CrGroupName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    CrGroupName = CrGroupName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                CrGroupName += " group by mastercode1 ) as bal "
                ' Unlike the first two branches, this one has no condition on the current group's
                ' code, so these accounts are added into the total of every group this query runs
                ' for.
                CrGroupName = CrGroupName & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(116)"
                    End If
                End If
                ' Fourth branch: accounts under parents in StrSQLRes_Total take bal from the stock
                ' value table instead of tran2.
                CrGroupName = CrGroupName & " union all select code, " & ReportFilters(3) & " as nam,"
                ' v12 is included only when TodayDateText() gives the same text as the books-start
                ' date in dd-MM-yyyy form; on any other day this branch contributes 0 for v12.
                If TodayDateText() = Format(ReportState.Comp_BooksFrom, "dd-MM-yyyy") Then
                    CrGroupName += " v12,"
                Else
                    CrGroupName += " 0 as v12, "
                End If
                ' Takes the amount of the latest ClosingStockValuenew row for the account dated
                ' strictly before the books start. With no such row bal is NULL and counts as 0.
                CrGroupName += " (select top 1 amount from ClosingStockValuenew  where "
                CrGroupName = CrGroupName & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom, 0, False) & "   "
                CrGroupName += " and mastercode=master1.code  order by dated desc) as bal "
                ' Like the third branch, this one is not limited to the current group's code.
                CrGroupName = CrGroupName & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & "-1) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        CrGroupName += " "
                    Else
                        CrGroupName += " and parentgrp not in(116)"
                    End If
                End If
                ' The derived table is aliased v and sorted by nam. For a total the order has no
                ' effect; only the sum is used.
                CrGroupName += ") as v order by nam"

                RecordCr = New ADODB.Recordset
                RecordCr = AppGlobals.QueryExecutor.RunSqlQueryReturn(CrGroupName, 1)

                ' Sums v12 plus bal over every returned account. Example: v12 = 100 and bal = -400
                ' give -300, which moves totalop down by 300.
                While RecordCr.EOF = False
                    ' NULL bal comes from accounts with no tran2 or stock rows in range. v12 is
                    ' added without a NULL check, so it must hold a number.
                    If Not IsDBNull(RecordCr.Fields("bal").Value) Then
                        CrOpBal = RecordCr.Fields("bal").Value
                    Else
                        CrOpBal = 0
                    End If
                    ' Amounts can cancel: v12 = 500 with bal = -500 adds 0, and a group whose
                    ' accounts all net out this way has a total of 0.
                    CrOpBal1 = RecordCr.Fields("v12").Value + CrOpBal
                    totalop += CrOpBal1
                    RecordCr.MoveNext()
                End While

                ' Recomputed with the same argument as before. It lists the groups whose parent is
                ' in the returned text, and their accounts make up the rest of this group's total.
                GroupparentSql = removeGrpc_SundryDb(Record1.Fields("name").Value, False)
                ' The returned text sits directly before -1, which closes the in (...) list even
                ' when the call contributes nothing but what it returns.
                GroupSQL = " select code, name from master1 where mastertype=1 and parentgrp in (" & GroupparentSql & "-1)"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        GroupSQL += " "
                    Else
                        GroupSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        GroupSQL += " "
                    Else
                        GroupSQL += " and parentgrp not in(116)"
                    End If
                End If
                GroupSQL += "  order by name"
                RecordGroups = New ADODB.Recordset
                RecordGroups = AppGlobals.QueryExecutor.RunSqlQueryReturn(GroupSQL, 1)

                ' One more balance query runs per related group, and its rows go into the same
                ' totalop. The top-level row therefore shows its direct accounts plus the accounts
                ' directly under these groups.
                While RecordGroups.EOF = False
                    ' Same four-branch shape as CrGroupName, with the related group's code in
                    ' place of the top-level code in the first two branches.
                    CrSQL = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                    CrSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        CrSQL = CrSQL & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        CrSQL = CrSQL & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    CrSQL += " group by mastercode1 ) as bal  "
                    ' Accounts directly under this related group whose parent is not in
                    ' StrSQLRes_AllGroups, with all tran2 history up to the report date.
                    CrSQL = CrSQL & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & RecordGroups.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(116)"
                        End If
                    End If

                    ' The books-start window again, limited to accounts whose parent is this
                    ' related group and is also in StrSQLRes_SubGroups.
                    CrSQL = CrSQL & " union all select code," & ReportFilters(3) & " as nam,v12 "
                    CrSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        CrSQL = CrSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        CrSQL = CrSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    CrSQL += " group by mastercode1 ) as bal  "
                    CrSQL = CrSQL & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & RecordGroups.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(116)"
                        End If
                    End If

                    ' The residual and stock branches match those in CrGroupName, so totalop
                    ' receives their rows once from the group's own query and once more for each
                    ' related group.
                    CrSQL = CrSQL & " union all select code," & ReportFilters(3) & " as nam,v12 "
                    CrSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        CrSQL = CrSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        CrSQL = CrSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    CrSQL += " group by mastercode1 ) as bal  "
                    CrSQL = CrSQL & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(116)"
                        End If
                    End If
                    ' v12 for stock rows uses the same today-equals-start-date test as the group
                    ' query.
                    CrSQL = CrSQL & " union all select code," & ReportFilters(3) & " as nam, "
                    If TodayDateText() = Format(ReportState.Comp_BooksFrom, "dd-MM-yyyy") Then
                        CrSQL += " v12,"
                    Else
                        CrSQL += " 0 as v12, "
                    End If
                    CrSQL += " (select top 1 amount from ClosingStockValuenew where "
                    CrSQL = CrSQL & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom, 0, False) & "   "
                    CrSQL += " and mastercode=master1.code  order by dated desc) as bal "
                    CrSQL = CrSQL & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            CrSQL += " "
                        Else
                            CrSQL += " and parentgrp not in(116)"
                        End If
                    End If
                    CrSQL += " ) as v order by nam"

                    RecordCr2 = New ADODB.Recordset
                    ' One query per related group, so a group with many of them issues that many
                    ' extra round trips.
                    RecordCr2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(CrSQL, 1)
                    ' Accumulates the same way as the RecordCr loop: NULL bal counts as 0, and v12
                    ' is added.
                    While RecordCr2.EOF = False
                        If Not IsDBNull(RecordCr2.Fields("bal").Value) Then
                            GrpOpBal = RecordCr2.Fields("bal").Value
                        Else
                            GrpOpBal = 0
                        End If
                        ' GrpOpBal1 feeds totalop only; this loop writes no rows for the related
                        ' groups.
                        GrpOpBal1 = RecordCr2.Fields("v12").Value + GrpOpBal
                        totalop += GrpOpBal1
                        RecordCr2.MoveNext()
                    End While

                    RecordGroups.MoveNext()
                End While

                ' ReportFilters(5) = 'Y' writes the group row even when its total is 0. Otherwise
                ' a zero total suppresses only the row; the group's accounts and related groups
                ' below are still processed.
                If ReportFilters(5) = "Y" Then
                    CRHide_str_head(0) = Record1.Fields("name").Value
                    ' Only the four-column layout shows group totals. In the two-column layout the
                    ' row carries just the name.
                    If ReportFilters(8) = "N" Then
                        ' Negative totals go to the group Dr column as a positive amount, and
                        ' positive totals to the group Cr column. Example: totalop = -1500 puts
                        ' FormatAmount2(1500, ...) in slot 1 and leaves slot 3 empty. Group totals
                        ' never touch Throw_Total_Footer.
                        If totalop < 0 Then
                            CRHide_str_head(1) = NumberToWords.FormatAmount2(totalop * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf totalop > 0 Then
                            CRHide_str_head(3) = NumberToWords.FormatAmount2(totalop, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            CRHide_str_head(1) = ""
                            CRHide_str_head(3) = ""
                        End If
                    End If

                    ' The ListViewItem constructor builds its subitems from the array's strings,
                    ' so the same array can be cleared and reused for the next row.
                    ListItem1 = New ListViewItem(CRHide_str_head)
                    ' Blue marks top-level group rows. Account rows use Chocolate, and
                    ' related-group rows keep the default colour.
                    ListItem1.ForeColor = Color.Blue
                    MastList.Items.Add(ListItem1)

                Else

                    ' Same layout and sign mapping as the branch above, applied only when the
                    ' total is non-zero.
                    If totalop <> 0 Then
                        CRHide_str_head(0) = Record1.Fields("name").Value
                        If ReportFilters(8) = "N" Then
                            If totalop < 0 Then
                                CRHide_str_head(1) = NumberToWords.FormatAmount2(totalop * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ElseIf totalop > 0 Then
                                CRHide_str_head(3) = NumberToWords.FormatAmount2(totalop, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Else
                                CRHide_str_head(1) = ""
                                CRHide_str_head(3) = ""
                            End If
                        End If
                        ListItem1 = New ListViewItem(CRHide_str_head)
                        ListItem1.ForeColor = Color.Blue
                        MastList.Items.Add(ListItem1)
                    End If

                End If

                ' Lists the group's own accounts as individual rows. It uses the same four-branch
                ' shape, but takes the books start from Comp_BooksFrom_Roman instead of
                ' Comp_BooksFrom. The rows and the group total above therefore agree only when
                ' those two members hold the same day.
                AccountSQL = " select * from (select code, " & ReportFilters(3) & " as nam,v12 "
                AccountSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    AccountSQL = AccountSQL & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    AccountSQL = AccountSQL & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                AccountSQL += " group by mastercode1 ) as bal "
                AccountSQL = AccountSQL & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ")  and parentgrp in (" & Record1.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(116)"
                    End If
                End If

                AccountSQL = AccountSQL & " union all select code, " & ReportFilters(3) & " as nam,v12 "
                AccountSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    ' The lower bound here is one day before Comp_BooksFrom_Roman, so transactions
                    ' on that start day are included.
                    AccountSQL = AccountSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    AccountSQL = AccountSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                AccountSQL += " group by mastercode1 ) as bal "
                AccountSQL = AccountSQL & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record1.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(116)"
                    End If
                End If

                AccountSQL = AccountSQL & " union all select code, " & ReportFilters(3) & " as nam,v12 "
                AccountSQL += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                If ReportFilters(11) = "Opening Balance" Then
                    AccountSQL = AccountSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                Else
                    AccountSQL = AccountSQL & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                End If
                AccountSQL += " group by mastercode1 ) as bal "
                ' Residual accounts are again not tied to the current group, so they appear as
                ' rows under every top-level group.
                AccountSQL = AccountSQL & " from master1 where mastertype=2 and  parentgrp in (" & SqlResidual & "-1) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(116)"
                    End If
                End If
                ' v12 for stock rows depends on today's text matching Comp_BooksFrom_Roman, and
                ' the stock amount is the latest value dated before that day.
                AccountSQL = AccountSQL & " union all select code, " & ReportFilters(3) & " as nam,"
                If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    AccountSQL += " v12,"
                Else
                    AccountSQL += " 0 as v12, "
                End If
                AccountSQL += " (select top 1 amount from ClosingStockValuenew  where "
                AccountSQL = AccountSQL & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                AccountSQL += " and mastercode=master1.code  order by dated desc) as bal "
                AccountSQL = AccountSQL & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        AccountSQL += " "
                    Else
                        AccountSQL += " and parentgrp not in(116)"
                    End If
                End If
                AccountSQL += " ) as v order by nam"

                RecordCr1 = New ADODB.Recordset
                RecordCr1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(AccountSQL, 1)

                ' One report row per returned account, ordered by nam, subject to the zero-balance
                ' filter.
                While RecordCr1.EOF = False
                    ' Cleared per account so the previous account's amounts do not appear on this
                    ' row.
                    CRHide_str_head(0) = ""
                    CRHide_str_head(1) = ""
                    CRHide_str_head(2) = ""
                    CRHide_str_head(3) = ""
                    CRHide_str_head(4) = ""
                    CRHide_str_head(5) = ""
                    CRHide_str_head(6) = ""

                    ' Unlike the group totals, bal passes through FormatAmount2 with the currency
                    ' decimal setting and the result is converted back into the Double. The value
                    ' added to v12 is that formatted figure.
                    If Not IsDBNull(RecordCr1.Fields("bal").Value) Then
                        AccOpBal = NumberToWords.FormatAmount2(RecordCr1.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        AccOpBal = 0
                    End If
                    ' Example: v12 = 50 and bal = -300 give -250. That is negative, so the amount
                    ' 250 goes to the Dr side.
                    AccOpBal1 = RecordCr1.Fields("v12").Value + AccOpBal

                    ' ReportFilters(4) = 'Y' lists every account. A zero balance then gives a row
                    ' with only the name, since neither sign test matches and no footer slot
                    ' changes.
                    If ReportFilters(4) = "Y" Then
                        ' The '|->' prefix indents accounts under their group; accounts of related
                        ' groups later get a longer run of spaces.
                        CRHide_str_head(0) = "|->      " & RecordCr1.Fields("nam").Value
                        ' Four-column layout: negative balances go to account Dr (slot 2) and
                        ' footer 2, positive ones to account Cr (slot 4) and footer 4. Both are
                        ' written as positive numbers.
                        If ReportFilters(8) = "N" Then
                            If AccOpBal1 < 0 Then
                                CRHide_str_head(2) = NumberToWords.FormatAmount2(AccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ' A blank footer slot is seeded with 0 so the addition below is
                                ' numeric. Example: slot 2 blank and balance -250 make the slot 0,
                                ' then FormatAmount2(0 + 250, 2).
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                ' The footer slot is text. VB converts it to a number for the
                                ' addition, and FormatAmount2 returns it to text using 2 as its
                                ' decimal argument, while the cell uses the currency decimal
                                ' setting.
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + AccOpBal1 * -1, 2)
                            ElseIf AccOpBal1 > 0 Then
                                CRHide_str_head(4) = NumberToWords.FormatAmount2(AccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                ' Positive balances build up in footer 4, the account Cr total of
                                ' the four-column layout.
                                Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + AccOpBal1, 2)
                            End If
                        Else
                            ' The two-column layout maps the same signs onto slots 1 (Dr) and 2
                            ' (Cr), and the footer uses the same indexes. Footer slot 2 therefore
                            ' means Cr here but account Dr in the four-column layout.
                            If AccOpBal1 < 0 Then
                                CRHide_str_head(1) = NumberToWords.FormatAmount2(AccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                ' In the two-column layout footer 1 is the Dr total.
                                Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + AccOpBal1 * -1, 2)
                            ElseIf AccOpBal1 > 0 Then
                                CRHide_str_head(2) = NumberToWords.FormatAmount2(AccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                ' Footer 2 here is the Cr total of the two-column layout.
                                Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + AccOpBal1, 2)
                            End If
                        End If
                        ListItem1 = New ListViewItem(CRHide_str_head)
                        ListItem1.ForeColor = Color.Chocolate
                        ' Tag is a semicolon-separated string in this order: 'Rep5026', the
                        ' account name from MasterCode2Name, Comp_BooksFrom_Roman, the report
                        ' date, ReportFilters(3), 'Single Account (Auto)', six 'N', 'All Entries',
                        ' then four 'N', each followed by ';'. Whatever reads it depends on this
                        ' order. Only account rows get a Tag.
                        ListItem1.Tag = "Rep5026" & ";" & AppGlobals.MasterData.MasterCode2Name(RecordCr1.Fields("code").Value) & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        MastList.Items.Add(ListItem1)
                    Else
                        ' Without ReportFilters(4), a zero-balance account is skipped entirely: no
                        ' row, no amounts and no footer additions.
                        If AccOpBal1 <> 0 Then
                            CRHide_str_head(0) = "|->      " & RecordCr1.Fields("nam").Value
                            If ReportFilters(8) = "N" Then
                                If AccOpBal1 < 0 Then
                                    CRHide_str_head(2) = NumberToWords.FormatAmount2(AccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    ' Same footer arithmetic as the show-all branch above.
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + AccOpBal1 * -1, 2)
                                ElseIf AccOpBal1 > 0 Then
                                    CRHide_str_head(4) = NumberToWords.FormatAmount2(AccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                    Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + AccOpBal1, 2)
                                End If
                            Else
                                If AccOpBal1 < 0 Then
                                    CRHide_str_head(1) = NumberToWords.FormatAmount2(AccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + AccOpBal1 * -1, 2)
                                ElseIf AccOpBal1 > 0 Then
                                    CRHide_str_head(2) = NumberToWords.FormatAmount2(AccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + AccOpBal1, 2)
                                End If
                            End If
                            ListItem1 = New ListViewItem(CRHide_str_head)
                            ListItem1.ForeColor = Color.Chocolate
                            ' The Tag is built from this row's own code, so each account row
                            ' carries its own account name.
                            ListItem1.Tag = "Rep5026" & ";" & AppGlobals.MasterData.MasterCode2Name(RecordCr1.Fields("code").Value) & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                            MastList.Items.Add(ListItem1)
                        End If
                    End If

                    RecordCr1.MoveNext()
                End While

                ' Second pass over the same related groups as GroupSQL. This time it writes one
                ' row per related group, followed by that group's accounts.
                GroupparentSql = removeGrpc_SundryDb(Record1.Fields("name").Value, False)
                SundryTotal = 0
                ' Built the same way as GroupSQL, so these groups match the ones already summed
                ' into the top-level row.
                SundryparentSql = " select code, name from master1 where mastertype=1 and parentgrp in (" & GroupparentSql & "-1)"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters(9) = "Y" Then
                        SundryparentSql += " "
                    Else
                        SundryparentSql += " and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters(10) = "Y" Then
                        SundryparentSql += " "
                    Else
                        SundryparentSql += " and parentgrp not in(116)"
                    End If
                End If
                SundryparentSql += " order by name"
                Record_Sundry_List = New ADODB.Recordset
                Record_Sundry_List = AppGlobals.QueryExecutor.RunSqlQueryReturn(SundryparentSql, 1)

                ' For each related group: compute its total, write a row, then list its accounts
                ' unless ReportFilters 6 and 7 have already sent its total to the account columns.
                While Record_Sundry_List.EOF = False
                    ' Clears slot 7 as well as 0 to 6; only slots 0 to 4 are filled below.
                    CRHide_str_head(0) = ""
                    CRHide_str_head(1) = ""
                    CRHide_str_head(2) = ""
                    CRHide_str_head(3) = ""
                    CRHide_str_head(4) = ""
                    CRHide_str_head(5) = ""
                    CRHide_str_head(6) = ""
                    CRHide_str_head(7) = ""

                    ' Reset per related group so each row shows only that group's own total.
                    SundryTotal = 0

                    Dim SundryName As String
                    ' Same four-branch shape keyed on the related group's code, with start dates
                    ' from Comp_BooksFrom_Roman.
                    SundryName = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                    SundryName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        SundryName = SundryName & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        SundryName = SundryName & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    SundryName += " group by mastercode1 ) as bal  "
                    SundryName = SundryName & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(116)"
                        End If
                    End If
                    SundryName = SundryName & " union all select code," & ReportFilters(3) & " as nam,v12 "
                    SundryName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        SundryName = SundryName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        SundryName = SundryName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    SundryName += " group by mastercode1 ) as bal  "
                    ' The first branch excludes parents in StrSQLRes_AllGroups and this one
                    ' requires StrSQLRes_SubGroups. Whether the related group's code is in that
                    ' list decides which branch supplies its accounts and which date window
                    ' applies.
                    SundryName = SundryName & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ")and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(116)"
                        End If
                    End If
                    SundryName = SundryName & " union all select code," & ReportFilters(3) & " as nam,v12 "
                    SundryName += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    If ReportFilters(11) = "Opening Balance" Then
                        SundryName = SundryName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    Else
                        SundryName = SundryName & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                    End If
                    SundryName += " group by mastercode1 ) as bal  "
                    ' The residual and stock branches are again not tied to the related group, so
                    ' they add into every such group's total.
                    SundryName = SundryName & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(116)"
                        End If
                    End If
                    SundryName = SundryName & " union all select code," & ReportFilters(3) & " as nam,"
                    If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        SundryName += " v12,"
                    Else
                        SundryName += " 0 as v12, "
                    End If
                    SundryName += " (select top 1 amount from ClosingStockValuenew  where "
                    SundryName = SundryName & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                    SundryName += " and mastercode=master1.code  order by dated desc) as bal "
                    SundryName = SundryName & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters(9) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters(10) = "Y" Then
                            SundryName += " "
                        Else
                            SundryName += " and parentgrp not in(116)"
                        End If
                    End If
                    SundryName += " ) as v order by nam"

                    RecordSundryCr = New ADODB.Recordset
                    RecordSundryCr = AppGlobals.QueryExecutor.RunSqlQueryReturn(SundryName, 1)

                    ' Same accumulation as the earlier loops: NULL bal counts as 0, and v12 is
                    ' added unchecked.
                    While RecordSundryCr.EOF = False
                        If Not IsDBNull(RecordSundryCr.Fields("bal").Value) Then
                            SundryCrOpBal = RecordSundryCr.Fields("bal").Value
                        Else
                            SundryCrOpBal = 0
                        End If

                        SundryCrOpBal1 = RecordSundryCr.Fields("v12").Value + SundryCrOpBal
                        SundryTotal += SundryCrOpBal1
                        RecordSundryCr.MoveNext()
                    End While

                    ' ReportFilters(5) also governs these rows. 'Y' writes them even at zero;
                    ' otherwise a zero total skips the row, but the group's accounts below are
                    ' still listed.
                    If ReportFilters(5) = "Y" Then
                        ' The ' .  ' prefix sets related-group rows apart from account rows, which
                        ' use '|->'.
                        CRHide_str_head(0) = " .  " & Record_Sundry_List.Fields("name").Value
                        ' Four-column layout: any non-zero total shows in the group Dr or Cr
                        ' column. It is copied into the account column and the footer only for the
                        ' codes chosen by ReportFilters 6 and 7.
                        If ReportFilters(8) = "N" Then
                            If SundryTotal < 0 Then
                                ' The group columns here use a fixed 2 decimals, while the
                                ' account-column copies use the currency setting.
                                CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, 2)
                                ' ReportFilters(6) picks code 116 and ReportFilters(7) picks 117.
                                ' Y/N copies only 116, N/Y only 117, Y/Y either, and N/N neither.
                                ' Example: with Y/N, group 116 with a total of -800 fills slots 1
                                ' and 2 with 800 and adds 800 to footer 2; group 117 would fill
                                ' only slot 1.
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        ' Example: footer 2 holds 1000 and the total is -800, so
                                        ' the new text is FormatAmount2(1000 + 800, 2).
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    ' Either code qualifies when both filters are 'Y'.
                                    If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                    End If
                                End If
                            ElseIf SundryTotal > 0 Then
                                ' Positive totals mirror the negative case on the Cr side: slot 3
                                ' for any positive total, and slot 4 plus footer 4 only for the
                                ' chosen codes.
                                CRHide_str_head(3) = NumberToWords.FormatAmount2(SundryTotal, 2)
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Then
                                        CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                    End If
                                End If
                            Else
                                ' A zero total leaves only the label on the row.
                                CRHide_str_head(1) = ""
                                CRHide_str_head(2) = ""
                                CRHide_str_head(3) = ""
                                CRHide_str_head(4) = ""
                            End If
                        Else
                            ' The two-column layout has no group columns. A related group's total
                            ' appears only when its code is chosen by ReportFilters 6 and 7; other
                            ' rows show just the name.
                            If SundryTotal < 0 Then
                                ' Negative chosen totals fill slot 1 and footer 1, the Dr side.
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Then
                                        CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                    End If
                                End If
                            ElseIf SundryTotal > 0 Then
                                ' Positive chosen totals fill slot 2 and footer 2, the Cr side.
                                If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                    End If
                                ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                    End If
                                ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                    If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                    End If
                                End If
                            Else
                                CRHide_str_head(1) = ""
                                CRHide_str_head(2) = ""
                            End If
                        End If
                        ' Related-group rows get no colour and no Tag.
                        ListItem1 = New ListViewItem(CRHide_str_head)
                        MastList.Items.Add(ListItem1)
                    Else
                        ' Same mapping as the branch above, applied only when the total is
                        ' non-zero.
                        If SundryTotal <> 0 Then
                            CRHide_str_head(0) = " .  " & Record_Sundry_List.Fields("name").Value
                            If ReportFilters(8) = "N" Then
                                If SundryTotal < 0 Then
                                    CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, 2)
                                    If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal * -1, 2)
                                        End If
                                    End If
                                ElseIf SundryTotal > 0 Then
                                    CRHide_str_head(3) = NumberToWords.FormatAmount2(SundryTotal, 2)
                                    If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Then
                                            CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(4) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SundryTotal, 2)
                                        End If
                                    End If
                                Else
                                    CRHide_str_head(1) = ""
                                    CRHide_str_head(2) = ""
                                    CRHide_str_head(3) = ""
                                    CRHide_str_head(4) = ""
                                End If
                            Else
                                If SundryTotal < 0 Then
                                    If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Then
                                            CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                            Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                            Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(1) = NumberToWords.FormatAmount2(SundryTotal * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                            Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SundryTotal * -1, 2)
                                        End If
                                    End If
                                ElseIf SundryTotal > 0 Then
                                    If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                        End If
                                    ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                                        If Record_Sundry_List.Fields("code").Value = 116 Or Record_Sundry_List.Fields("code").Value = 117 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SundryTotal, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SundryTotal, 2)
                                        End If
                                    End If
                                Else
                                    CRHide_str_head(1) = ""
                                    CRHide_str_head(2) = ""
                                End If
                            End If
                            ListItem1 = New ListViewItem(CRHide_str_head)
                            MastList.Items.Add(ListItem1)
                        End If
                    End If

                    ' Declared inside the loop and reset to empty on each pass. It stays empty
                    ' when this group's own total already went to the account columns and footer.
                    ' Its accounts are then neither listed nor added to the footer a second time.
                    Dim StrSQLRes_20A_16A As String = ""
                    ' The four arms match the ReportFilters 6 and 7 combinations used for the row
                    ' above. Each builds the same query and differs only in which group code skips
                    ' it.
                    If ReportFilters(6) = "Y" And ReportFilters(7) = "N" Then
                        ' Y/N: every related group except 116 has its accounts listed.
                        If Record_Sundry_List.Fields("code").Value <> 116 Then

                            ' Account rows for this related group, using the same four branches
                            ' and Comp_BooksFrom_Roman window as SundryName.
                            StrSQLRes_20A_16A = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            ' Residual accounts again come in regardless of which related group is
                            ' being expanded.
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & " -1)"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,"
                            If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                                StrSQLRes_20A_16A += " v12,"
                            Else
                                StrSQLRes_20A_16A += " 0 as v12, "
                            End If
                            StrSQLRes_20A_16A += " (select top 1 amount from ClosingStockValuenew where "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                            StrSQLRes_20A_16A += " and mastercode=master1.code  order by dated desc) as bal "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A += " ) as v order by nam"

                        End If

                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "Y" Then

                        ' N/Y: every related group except 117 has its accounts listed.
                        If Record_Sundry_List.Fields("code").Value <> 117 Then

                            StrSQLRes_20A_16A = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += "  group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += "  group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += "  group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam, "
                            If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                                StrSQLRes_20A_16A += " v12,"
                            Else
                                StrSQLRes_20A_16A += " 0 as v12, "
                            End If
                            StrSQLRes_20A_16A += " (select top 1 amount from ClosingStockValuenew  where "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                            StrSQLRes_20A_16A += " and mastercode=master1.code  order by dated desc) as bal "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A += " ) as v order by nam"

                        End If

                    ElseIf ReportFilters(6) = "Y" And ReportFilters(7) = "Y" Then
                        ' Y/Y: groups 116 and 117 are both skipped, since both had their totals
                        ' copied to the account columns.
                        If Record_Sundry_List.Fields("code").Value <> 116 And Record_Sundry_List.Fields("code").Value <> 117 Then

                            StrSQLRes_20A_16A = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ")"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If

                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                            StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                            If ReportFilters(11) = "Opening Balance" Then
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            Else
                                StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                            End If
                            StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,"
                            If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                                StrSQLRes_20A_16A += " v12,"
                            Else
                                StrSQLRes_20A_16A += " 0 as v12, "
                            End If
                            StrSQLRes_20A_16A += " (select top 1 amount from ClosingStockValuenew  where "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                            StrSQLRes_20A_16A += " and mastercode=master1.code  order by dated desc) as bal "
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                            If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                                If ReportFilters(9) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                                End If
                            End If
                            If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                                If ReportFilters(10) = "Y" Then
                                    StrSQLRes_20A_16A += "  "
                                Else
                                    StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                                End If
                            End If
                            StrSQLRes_20A_16A += " ) as v order by nam"

                        End If

                    ElseIf ReportFilters(6) = "N" And ReportFilters(7) = "N" Then

                        ' N/N: no total was copied, so every related group's accounts are listed.
                        ' Any value other than 'Y' or 'N' in ReportFilters 6 or 7 matches no arm
                        ' and leaves the string empty.
                        StrSQLRes_20A_16A = " select * from (select code," & ReportFilters(3) & " as nam,v12 "
                        StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code"
                        If ReportFilters(11) = "Opening Balance" Then
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Else
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        End If
                        StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp not in (" & StrSQLRes_AllGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ") "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                            End If
                        End If

                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                        StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code"
                        If ReportFilters(11) = "Opening Balance" Then
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Else
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        End If
                        StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_SubGroups & ") and parentgrp in (" & Record_Sundry_List.Fields("code").Value & ") "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                            End If
                        End If

                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,v12 "
                        StrSQLRes_20A_16A += " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code"
                        If ReportFilters(11) = "Opening Balance" Then
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated < " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        Else
                            StrSQLRes_20A_16A = StrSQLRes_20A_16A & " and dated >  " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and dated <= " & SqlFormatter.FormatDate(CDate(ReportFilters(2)), 0, False) & " "
                        End If
                        StrSQLRes_20A_16A += " group by mastercode1 ) as bal  "
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & SqlResidual & "-1) "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                            End If
                        End If
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " union all select code," & ReportFilters(3) & " as nam,"
                        If TodayDateText() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                            StrSQLRes_20A_16A += " v12,"
                        Else
                            StrSQLRes_20A_16A += " 0 as v12, "
                        End If
                        StrSQLRes_20A_16A += " (select top 1 amount from ClosingStockValuenew  where "
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                        StrSQLRes_20A_16A += " and mastercode=master1.code  order by dated desc) as bal "
                        StrSQLRes_20A_16A = StrSQLRes_20A_16A & " from master1 where mastertype=2 and parentgrp in (" & StrSQLRes_Total & " -1)"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
                            If ReportFilters(9) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
                            If ReportFilters(10) = "Y" Then
                                StrSQLRes_20A_16A += "  "
                            Else
                                StrSQLRes_20A_16A += "  and parentgrp not in(116)"
                            End If
                        End If
                        StrSQLRes_20A_16A += " ) as v order by nam"

                    End If

                    ' An empty string means no query was built, so no account rows are written for
                    ' this related group.
                    If Len(StrSQLRes_20A_16A) > 0 Then
                        RecordCr3 = New ADODB.Recordset
                        RecordCr3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSQLRes_20A_16A, 1)

                        ' Same row logic as the direct-account loop, one level deeper.
                        While RecordCr3.EOF = False
                            CRHide_str_head(0) = ""
                            CRHide_str_head(1) = ""
                            CRHide_str_head(2) = ""
                            CRHide_str_head(3) = ""
                            CRHide_str_head(4) = ""
                            CRHide_str_head(5) = ""
                            CRHide_str_head(6) = ""

                            ' bal passes through FormatAmount2 and back into the Double, as it
                            ' does for direct accounts.
                            If Not IsDBNull(RecordCr3.Fields("bal").Value) Then
                                SubAccOpBal = NumberToWords.FormatAmount2(RecordCr3.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Else
                                SubAccOpBal = 0
                            End If
                            ' Example: v12 = 0 and bal = 1200 give 1200. That is positive, so it
                            ' goes to the Cr side: slot 4 in the four-column layout, slot 2 in the
                            ' two-column one.
                            SubAccOpBal1 = RecordCr3.Fields("v12").Value + SubAccOpBal

                            ' ReportFilters(4) controls zero-balance rows here too.
                            If ReportFilters(4) = "Y" Then
                                ' The longer indent marks accounts of a related group rather than
                                ' of the top-level group.
                                CRHide_str_head(0) = "|->         " & RecordCr3.Fields("nam").Value
                                ' Slots and footer indexes follow the same sign rules as direct
                                ' accounts, so these rows add into the same footer totals.
                                If ReportFilters(8) = "N" Then
                                    If SubAccOpBal1 < 0 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SubAccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SubAccOpBal1 * -1, 2)
                                    ElseIf SubAccOpBal1 > 0 Then
                                        CRHide_str_head(4) = NumberToWords.FormatAmount2(SubAccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                        Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SubAccOpBal1, 2)
                                    End If
                                Else
                                    If SubAccOpBal1 < 0 Then
                                        CRHide_str_head(1) = NumberToWords.FormatAmount2(SubAccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                        Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SubAccOpBal1 * -1, 2)
                                    ElseIf SubAccOpBal1 > 0 Then
                                        CRHide_str_head(2) = NumberToWords.FormatAmount2(SubAccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                        Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SubAccOpBal1, 2)
                                    End If
                                End If
                                ListItem1 = New ListViewItem(CRHide_str_head)
                                ListItem1.ForeColor = Color.Chocolate
                                ' Same Tag layout as direct accounts, built from this row's own
                                ' code.
                                ListItem1.Tag = "Rep5026" & ";" & AppGlobals.MasterData.MasterCode2Name(RecordCr3.Fields("code").Value) & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                                MastList.Items.Add(ListItem1)
                            Else
                                ' Without ReportFilters(4), zero-balance accounts here are skipped
                                ' entirely.
                                If SubAccOpBal1 <> 0 Then
                                    CRHide_str_head(0) = "|->         " & RecordCr3.Fields("nam").Value
                                    If ReportFilters(8) = "N" Then
                                        If SubAccOpBal1 < 0 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SubAccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SubAccOpBal1 * -1, 2)
                                        ElseIf SubAccOpBal1 > 0 Then
                                            CRHide_str_head(4) = NumberToWords.FormatAmount2(SubAccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                            Throw_Total_Footer(4) = NumberToWords.FormatAmount2(Throw_Total_Footer(4) + SubAccOpBal1, 2)
                                        End If
                                    Else
                                        If SubAccOpBal1 < 0 Then
                                            CRHide_str_head(1) = NumberToWords.FormatAmount2(SubAccOpBal1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                            Throw_Total_Footer(1) = NumberToWords.FormatAmount2(Throw_Total_Footer(1) + SubAccOpBal1 * -1, 2)
                                        ElseIf SubAccOpBal1 > 0 Then
                                            CRHide_str_head(2) = NumberToWords.FormatAmount2(SubAccOpBal1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                            Throw_Total_Footer(2) = NumberToWords.FormatAmount2(Throw_Total_Footer(2) + SubAccOpBal1, 2)
                                        End If
                                    End If
                                    ListItem1 = New ListViewItem(CRHide_str_head)
                                    ListItem1.ForeColor = Color.Chocolate
                                    ListItem1.Tag = "Rep5026" & ";" & AppGlobals.MasterData.MasterCode2Name(RecordCr3.Fields("code").Value) & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                                    MastList.Items.Add(ListItem1)
                                End If
                            End If

                            RecordCr3.MoveNext()
                        End While

                    End If

                    ' Advances to the next related group; its total and account list are rebuilt
                    ' from scratch.
                    Record_Sundry_List.MoveNext()
                End While

                ' Moves to the next top-level group; totalop and the row buffer are reset at the
                ' top of the loop.
                Record1.MoveNext()
            End While

            ' Completed-run state, the same pair the refresh branch sets.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            ' Hidden only on normal completion or refresh; the abort exit leaves it shown.
            PrgressBar.Visible = False

            ' Lets the form process pending paint and input messages now that the list is filled.
            Application.DoEvents()
        End If
    End Sub
End Class
