' Fills the given ListView with a hierarchical trial balance for a date range, one block per
' top-level master1 group, using SQL strings run through AppGlobals.QueryExecutor. Each block
' first sums the group's direct accounts and its sub-groups' accounts to write a blue group row,
' then writes one row per direct account, then, for each sub-group, a total row followed by that
' sub-group's account rows. ReportFilters is a positional ArrayList that supplies the dates, the
' name expression, the column layout and the show/hide switches. ReportOptions.reportAbort and
' ReportOptions.tmpentercnt are shared with the caller: the run reads reportAbort between groups
' and sets both True when it finishes or refuses to start.
Imports StockValuationReport

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: (0) "ALL" or a single group, (1) that group's name, (2)
    ''' from date, (3) to date, (4) SQL expression used as each account's display name, (5) "Y" for
    ''' separate Dr and Cr opening and closing columns, (6) "Y" to list zero accounts, (7) "Y" to
    ''' list zero groups and sub-groups, (8) and (9) "Y" to drop the account lines of sub-groups 116
    ''' and 117, and (10) and (11) "Y" to keep parentgrp 117 and 116 when the matching account
    ''' setting is on. Label11 is only passed on to Dec2.
    ''' </summary>
    Public Sub LoadDetail_Hierar_Trial_04062024(ByRef LableHading As Label, ByRef Label11 As Label, PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Guard against a rebuild. Once a previous call has set the caller's ReportReload to True,
        ' a call with RefreshReport ticked does not rebuild anything. It sets reportAbort so the
        ' group loop stops at its next check, sets tmpentercnt, hides the bar and returns with the
        ' list as it was. If the box is unticked, or ReportReload is False, the report is rebuilt
        ' from scratch.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            ' DoEvents lets the hidden progress bar repaint before control goes back to the
            ' caller.
            Application.DoEvents()
            Exit Sub
        End If
        ' This is written back through ByRef before anything is built, so the next call with
        ' RefreshReport ticked goes through the guard above. This method never sets it back to
        ' False.
        ReportReload = True
        LableHading.Text = " Trial Balance - Details"
        ' Both the items and the columns are cleared, because the column set depends on
        ' ReportFilters(5) and may differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Clears the header labels, the footer labels and Throw_Total_Footer. Nothing below writes
        ' the footers, so they stay blank for this report.
        clearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim mcls1rec As New ADODB.Recordset
        ' Column 0 holds group, sub-group and account names. With ReportFilters(5) = "Y" the
        ' columns are name, Opening Dr, Opening Cr, Debit, Credit, Closing Dr, Closing Cr at
        ' indexes 0 to 6. Otherwise they are name, Opening, Debit, Credit, Closing at indexes 0 to
        ' 4. Every block that fills a row writes itemArray by these same indexes, so adding or
        ' moving a column means changing all of those blocks.
        MastList.Columns.Add("Account/Group Detail", 310, HorizontalAlignment.Left)
        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Opening Bal (Dr.)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Opening Bal (Cr.)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Opening Balance", 200, HorizontalAlignment.Right)
        End If

        ' In the split layout Debit and Credit sit at indexes 3 and 4. In the single layout they
        ' sit at 2 and 3.
        MastList.Columns.Add("Debit Balance", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 200, HorizontalAlignment.Right)

        If ReportFilters(5) = "Y" Then
            MastList.Columns.Add("Closing Bal (Dr.)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal (Cr.)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Closing Balance", 200, HorizontalAlignment.Right)
        End If
        ' The report must be in Details view, because the column headers and sub-item cells only
        ' show in that view.
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Called only after the final column set exists, so it receives the list with all its
        ' columns, under the key ClosingTrialHierarchicalDetailed.
        rptsetReportView("ClosingTrialHierarchicalDetailed", MastList)
        ' One buffer of 11 strings is reused for every row. A ListViewItem takes the strings
        ' present when it is constructed, so each block blanks the cells it may leave unset before
        ' filling them. Without that, figures from the previous row would reappear in cells whose
        ' new value is zero.
        Dim itemArray(10) As String

        ' Repeats the reset from above, now that the columns are in place, just before the header
        ' texts are written.
        clearLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' Header 4 names the scope: "All Groups" for ALL, otherwise the group name taken verbatim
        ' from ReportFilters(1).
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Groups"
        Else
            Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
        End If

        ' When the company date type equals DateFormatTag, the range is shown through
        ' getFreeNonReservedDate; otherwise it is shown as dd-MM-yyyy. Both paths need
        ' ReportFilters(2) and (3) to convert with CDate, which throws on text it cannot read as a
        ' date.
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & getFreeNonReservedDate(CDate(ReportFilters(2))) & " To : " & getFreeNonReservedDate(CDate(ReportFilters(3)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        Dim vchfilter As String
        ' vchfilter is appended inside the debit and credit subqueries to drop the listed Vchtype
        ' values from period movements. With AccountingPureInventoryVch off, the final text is "
        ' and Vchtype not in (12,13,27,26,36 ,11,4,5 ) ". With it on and only
        ' EnablePureInvMatIssue False, the text is " and Vchtype not in (12,13,27,26,36 ,11 ) ".
        vchfilter = " and Vchtype not in (" & 12 & "," & 13 & "," & 27 & "," & 26 & ",36 "
        ' When AccountingPureInventoryVch is on, each of 11, 4 and 5 is excluded only if its own
        ' Enable flag is False. When it is off, all three are excluded.
        If AppGlobals.InventorySettings.AccountingPureInventoryVch Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                vchfilter = vchfilter & "," & 11
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                vchfilter = vchfilter & "," & 4
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                vchfilter = vchfilter & "," & 5
            End If
        Else
            vchfilter = vchfilter & "," & 11 & "," & 4 & "," & 5
        End If
        ' The list is opened before the branches and closed here, so every branch must append its
        ' values with a leading comma.
        vchfilter = vchfilter & " ) "
        ' Eight codes come from GetTReportTitleName. Str1 to Str6 go into both IN lists below.
        ' Str7 selects the rows whose bal is read from ClosingStockValuenew. Str8 selects the
        ' third union part. NotinCondVal holds all eight, which keeps accounts under Str7 and Str8
        ' out of the first part of each query.
        Dim Str1 As String = GetTReportTitleName(122)
        Dim Str2 As String = GetTReportTitleName(123)
        Dim Str3 As String = GetTReportTitleName(124)
        Dim Str4 As String = GetTReportTitleName(126)
        Dim Str5 As String = GetTReportTitleName(125)
        Dim Str6 As String = GetTReportTitleName(127)
        Dim Str7 As String = GetTReportTitleName(115)
        Dim Str8 As String = GetTReportTitleName(108)

        Dim NotinCondVal As String = ""
        ' The pieces are joined with empty strings and closed with -1. The result is a valid IN
        ' list only when each returned string is empty or ends in a comma. For example, pieces
        ' "5," and "9," with the rest empty give 5,9,-1. The -1 stops the list from being empty or
        ' ending in a comma.
        NotinCondVal = NotinCondVal & "" & Str1 & "" & Str2 & "" & Str3 & "" & Str4 & "" & Str5 & "" & Str6 & "" & Str7 & "" & Str8 & "" & "-1"
        Dim InCondVal As String = ""
        ' Same as NotinCondVal without Str7 and Str8. The second union part uses it to pick
        ' accounts whose parent is both one of these groups and the group being processed.
        InCondVal = InCondVal & "" & Str1 & "" & Str2 & "" & Str3 & "" & Str4 & "" & Str5 & "" & Str6 & "" & "-1"
        Dim checkSql As String

        ' The top-level query returns only code and name. Each row becomes one block of the
        ' report, processed in the order returned.
        checkSql = " select code, name  "
        checkSql = checkSql & " from master1 "

        ' With "ALL", every mastertype=1 row with parentgrp=0 becomes a top-level block, sorted by
        ' name.
        If ReportFilters(0) = "ALL" Then
            checkSql = checkSql & " where mastertype=1 and parentgrp=0"
            ' This pair of settings recurs in every query below. When CreditBalUnderCrGrp is on,
            ' rows with parentgrp 117 are dropped unless ReportFilters(10) is "Y". When
            ' DebitBalUnderDrGrp is on, parentgrp 116 is dropped unless ReportFilters(11) is "Y".
            ' With a setting off, its filter flag has no effect, and the "Y" branches append only
            ' a space.
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql = checkSql & " "
                Else
                    checkSql = checkSql & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql = checkSql & " "
                Else
                    checkSql = checkSql & " and parentgrp not in(116)"
                End If
            End If

            ' Sorting by name fixes the order of the group blocks in the list.
            checkSql = checkSql & " order by name "
        Else
            ' For a single group, the name in ReportFilters(1) is matched exactly, with each
            ' single quote doubled so a name containing an apostrophe stays inside the SQL
            ' literal. If several mastertype=1 rows share that name, each becomes its own block.
            ' This branch adds no ORDER BY.
            checkSql = checkSql & " where code in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters(1)), "'", "''") & "') )"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql = checkSql & " "
                Else
                    checkSql = checkSql & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql = checkSql & " "
                Else
                    checkSql = checkSql & " and parentgrp not in(116)"
                End If
            End If
        End If

        ' This recordset drives the outer loop. Its RecordCount is also the divisor for the
        ' progress bar.
        mcls1rec = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql, 1)

        ' Per-group accumulators, typed Object, so + and comparisons are late-bound on whatever
        ' the fields return. E is the opening sum, E2 the debit sum, E1 the credit sum and E3 the
        ' closing sum. Note that E2 holds debit and E1 holds credit.
        Dim MastGrandTotE, MastGrandTotE2 As Object
        Dim MastGrandTotE1, MastGrandTotE3 As Object
        MastGrandTotE = 0
        MastGrandTotE2 = 0
        MastGrandTotE1 = 0
        MastGrandTotE3 = 0

        ' The counter starts at 1, so the first group already moves the bar.
        ProgressCounter = 1
        While mcls1rec.EOF = False
            ' The run checks for an abort only here, between groups. This method sets reportAbort
            ' True on both of its own exits and never sets it False. The caller must clear it
            ' before each call, or this loop leaves at the first group with only the columns and
            ' headers in place. An abort here also skips the closing steps at the end of the
            ' method.
            If ReportOptions.reportAbort = True Then
                Exit Sub
            End If

            ' With 4 groups the bar shows 25, 50, 75 and 100 as the counter goes from 1 to 4. CInt
            ' rounds, so 3 groups give 33, 67 and 100.
            PrgressBar.Value = CInt(ProgressCounter / mcls1rec.RecordCount * 100)
            ProgressCounter = ProgressCounter + 1

            ' Nine cells are blanked for the group row. Later blocks fill only cells with a
            ' non-zero figure, so these blanks are what shows for zero values.
            itemArray(0) = ""
            itemArray(1) = ""
            itemArray(2) = ""
            itemArray(3) = ""
            itemArray(4) = ""
            itemArray(5) = ""
            itemArray(6) = ""
            itemArray(7) = ""
            itemArray(8) = ""

            ' Totals restart at zero for each group, so a group row carries only its own accounts
            ' and sub-groups.
            MastGrandTotE = 0
            MastGrandTotE2 = 0
            MastGrandTotE1 = 0
            MastGrandTotE3 = 0
            Dim InListMS7 As String
            ' InListMS7 is computed from the group name and used as the parent list in the
            ' sub-group query. It is computed again from the same name before each later sub-group
            ' pass.
            InListMS7 = Disp_Data3(CStr(mcls1rec.Fields("name").Value), False)
            Dim mcls2rec As New ADODB.Recordset
            Dim checkSql2 As String
            ' checkSql2 sums the group's direct accounts for the group row. It is a UNION ALL of
            ' four selects over master1 mastertype=2, each returning code, nam, v12, bal, debit
            ' and credit, wrapped as v. ReportFilters(4) is spliced in as the nam expression, so
            ' it must be valid SQL over master1 columns. Each correlated subquery gives NULL when
            ' an account has no matching tran2 rows.
            checkSql2 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
            ' In the first part, bal is the sum of v8 over every tran2 row of the account dated
            ' before the from date. It has no Vchtype filter.
            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            checkSql2 = checkSql2 & " group by mastercode1 ) as bal "

            ' debit is the sum of negative v8 within the inclusive from-to range, after vchfilter.
            ' It stays negative here and is negated only when shown. The credit subquery below is
            ' the positive counterpart.
            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql2 = checkSql2 & "" & vchfilter & "  group by mastercode1 ) as debit  "

            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
            checkSql2 = checkSql2 & "" & vchfilter & "  group by mastercode1 ) as credit  "

            ' First part: accounts whose parent is the current group and is none of the eight
            ' NotinCondVal codes.
            checkSql2 = checkSql2 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & mcls1rec.Fields("code").Value & ") "

            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(116)"
                End If
            End If
            ' Second part: bal starts at the books-from date, using dated > (books-from minus one
            ' day) and dated < from date. If the books start on day B and the from date is 30 days
            ' later, bal covers B up to the day before the from date. If the from date is B
            ' itself, the range is empty and bal is NULL.
            checkSql2 = checkSql2 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
            checkSql2 = checkSql2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            checkSql2 = checkSql2 & " group by mastercode1 ) as bal "

            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql2 = checkSql2 & "" & vchfilter & "  group by mastercode1 ) as debit  "

            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
            checkSql2 = checkSql2 & "" & vchfilter & "  group by mastercode1 ) as credit  "

            ' Second part: the parent must be in InCondVal and also equal the current group, so
            ' this part is empty for a group outside that list.
            checkSql2 = checkSql2 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & mcls1rec.Fields("code").Value & ") "
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(116)"
                End If
            End If

            ' Third part: its debit and credit subqueries carry no vchfilter, unlike the first two
            ' parts. Its bal range matches the second part.
            checkSql2 = checkSql2 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
            checkSql2 = checkSql2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            checkSql2 = checkSql2 & " group by mastercode1 ) as bal "

            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql2 = checkSql2 & "  group by mastercode1 ) as debit  "

            checkSql2 = checkSql2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql2 = checkSql2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql2 = checkSql2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
            checkSql2 = checkSql2 & " group by mastercode1 ) as credit  "

            ' Third part: accounts are chosen by the Str8 list alone. This filter does not include
            ' the current group's code.
            checkSql2 = checkSql2 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(116)"
                End If
            End If

            ' Fourth part, for accounts under the Str7 groups. v12 is selected only when
            ' CompDate() returns the same dd-MM-yyyy text as the books-from date; otherwise 0
            ' takes its place. The comparison is between strings, so if CompDate returns another
            ' format, 0 is always chosen.
            checkSql2 = checkSql2 & " union all select code, " & ReportFilters(4) & " as nam,"
            If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                checkSql2 = checkSql2 & " v12,"
            Else
                checkSql2 = checkSql2 & " 0 as v12, "
            End If
            ' Here bal does not come from tran2. It is the amount of the latest
            ' ClosingStockValuenew row for this code dated before the books-from date, so it does
            ' not depend on the report's from date. With no such row it is NULL and reads as 0.
            checkSql2 = checkSql2 & " (select top 1 amount from ClosingStockValuenew  where "
            checkSql2 = checkSql2 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
            checkSql2 = checkSql2 & " and mastercode=master1.code  order by dated desc) as bal "

            ' This part adds no period movement. Debit and credit are constant zero, so the
            ' closing equals the opening.
            checkSql2 = checkSql2 & " ,0 as debit  "
            checkSql2 = checkSql2 & " ,0 as credit  "
            checkSql2 = checkSql2 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql2 = checkSql2 & "  "
                Else
                    checkSql2 = checkSql2 & "  and parentgrp not in(116)"
                End If
            End If
            ' Wrapping the union lets a single ORDER BY nam sort the rows from all four parts
            ' together.
            checkSql2 = checkSql2 & ") as v order by nam"

            Dim MastGrandTot1, MastGrandTot2, MastGrandTot3, MastGrandTotG, MastGrandTotD As Object
            ' This recordset is used only for the group totals. The same accounts are read again
            ' further down to write their rows.
            mcls2rec = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql2, 1)
            While mcls2rec.EOF = False

                ' Any of the three subquery columns may be NULL, so bal, debit and credit become 0
                ' before the arithmetic. v12 is used as returned.
                If IsDBNull(mcls2rec.Fields("bal").Value) = False Then
                    MastGrandTot1 = mcls2rec.Fields("bal").Value
                Else
                    MastGrandTot1 = 0
                End If
                If IsDBNull(mcls2rec.Fields("debit").Value) = False Then
                    MastGrandTot2 = mcls2rec.Fields("debit").Value
                Else
                    MastGrandTot2 = 0
                End If

                If IsDBNull(mcls2rec.Fields("credit").Value) = False Then
                    MastGrandTot3 = mcls2rec.Fields("credit").Value
                Else
                    MastGrandTot3 = 0
                End If
                ' Opening = v12 + bal, and closing = opening + debit + credit. For example, v12
                ' -200, bal -300, debit -1000 and credit 400 give an opening of -500 and a closing
                ' of -1100. The group totals E, E2, E1 and E3 grow by -500, -1000, 400 and -1100.
                MastGrandTotG = mcls2rec.Fields("v12").Value + MastGrandTot1
                MastGrandTotE = MastGrandTotE + MastGrandTotG
                MastGrandTotE2 = MastGrandTotE2 + MastGrandTot2
                MastGrandTotE1 = MastGrandTotE1 + MastGrandTot3
                MastGrandTotD = MastGrandTotG + MastGrandTot2 + MastGrandTot3
                MastGrandTotE3 = MastGrandTotE3 + MastGrandTotD
                mcls2rec.MoveNext()
            End While

            'Sub Group
            InListMS7 = Disp_Data3(CStr(mcls1rec.Fields("name").Value), False)

            Dim mcls23rec As New ADODB.Recordset
            Dim checkSql23 As String

            ' Sub-groups are mastertype=1 rows whose parent is in InListMS7. The Disp_Data3 text
            ' is followed directly by -1, so it must be empty or end in a comma for the IN list to
            ' parse.
            checkSql23 = " select code, name from master1 where mastertype=1 and parentgrp in (" & InListMS7 & "-1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql23 = checkSql23 & " "
                Else
                    checkSql23 = checkSql23 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql23 = checkSql23 & " "
                Else
                    checkSql23 = checkSql23 & " and parentgrp not in(116)"
                End If
            End If

            checkSql23 = checkSql23 & " order by name"

            mcls23rec = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql23, 1)
            ' Second half of the group total: each sub-group's accounts are added into the same E
            ' accumulators. The group row therefore includes its direct accounts plus the accounts
            ' of every sub-group found by the query above.
            While mcls23rec.EOF = False

                Dim mcls2srec As New ADODB.Recordset
                Dim checkSqls2 As String
                ' checkSqls2 has the same four-part shape as checkSql2, with the sub-group's code
                ' in place of the group's. None of its debit or credit subqueries appends
                ' vchfilter.
                checkSqls2 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as bal "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as debit  "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as credit  "

                ' Parts one and two are limited to the sub-group's code. Parts three and four use
                ' only the Str8 and Str7 lists, as in checkSql2.
                checkSqls2 = checkSqls2 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & mcls23rec.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(116)"
                    End If
                End If
                checkSqls2 = checkSqls2 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                checkSqls2 = checkSqls2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as bal "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as debit  "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as credit  "

                checkSqls2 = checkSqls2 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & mcls23rec.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(116)"
                    End If
                End If
                checkSqls2 = checkSqls2 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                checkSqls2 = checkSqls2 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as bal "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as debit  "

                checkSqls2 = checkSqls2 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSqls2 = checkSqls2 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSqls2 = checkSqls2 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
                checkSqls2 = checkSqls2 & " group by mastercode1 ) as credit  "

                checkSqls2 = checkSqls2 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(116)"
                    End If
                End If
                checkSqls2 = checkSqls2 & " union all select code, " & ReportFilters(4) & " as nam,"
                ' The same CompDate test as in checkSql2, run again for every sub-group.
                If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    checkSqls2 = checkSqls2 & " v12,"
                Else
                    checkSqls2 = checkSqls2 & " 0 as v12, "
                End If
                checkSqls2 = checkSqls2 & " (select top 1 amount from ClosingStockValuenew  where "
                checkSqls2 = checkSqls2 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                checkSqls2 = checkSqls2 & " and mastercode=master1.code  order by dated desc) as bal "

                checkSqls2 = checkSqls2 & " ,0 as debit  "
                checkSqls2 = checkSqls2 & " ,0 as credit  "
                checkSqls2 = checkSqls2 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSqls2 = checkSqls2 & "  "
                    Else
                        checkSqls2 = checkSqls2 & "  and parentgrp not in(116)"
                    End If
                End If
                checkSqls2 = checkSqls2 & " ) as v order by nam "

                Dim MastGrandTot1s, MastGrandTot2s, MastGrandTot3s, MastGrandTotGs, MastGrandTotDs As Object
                ' Each sub-group gets a fresh recordset. The outer mcls23rec keeps its position
                ' while this one is read.
                mcls2srec = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSqls2, 1)
                While mcls2srec.EOF = False

                    If IsDBNull(mcls2srec.Fields("bal").Value) = False Then
                        MastGrandTot1s = mcls2srec.Fields("bal").Value
                    Else
                        MastGrandTot1s = 0
                    End If
                    If IsDBNull(mcls2srec.Fields("debit").Value) = False Then
                        MastGrandTot2s = mcls2srec.Fields("debit").Value
                    Else
                        MastGrandTot2s = 0
                    End If

                    If IsDBNull(mcls2srec.Fields("credit").Value) = False Then
                        MastGrandTot3s = mcls2srec.Fields("credit").Value
                    Else
                        MastGrandTot3s = 0
                    End If

                    ' The same arithmetic as the direct-account loop, added straight into the
                    ' group totals. No separate sub-group totals are kept in this pass.
                    MastGrandTotGs = mcls2srec.Fields("v12").Value + MastGrandTot1s

                    MastGrandTotE = MastGrandTotE + MastGrandTotGs
                    MastGrandTotE2 = MastGrandTotE2 + MastGrandTot2s
                    MastGrandTotE1 = MastGrandTotE1 + MastGrandTot3s
                    MastGrandTotDs = MastGrandTotGs + MastGrandTot2s + MastGrandTot3s
                    MastGrandTotE3 = MastGrandTotE3 + MastGrandTotDs
                    mcls2srec.MoveNext()
                End While
                ' Moves to the next sub-group after all its accounts have been added. Without this
                ' step the loop would not end.
                mcls23rec.MoveNext()
            End While

            ' The group row is written whenever ReportFilters(7) is "Y", and otherwise only when
            ' at least one of its four totals is non-zero. It must go into the list before any of
            ' the group's account rows, which is why the totals were gathered first in a separate
            ' pass over the same accounts.
            If ReportFilters(7) = "Y" Then
                itemArray(0) = mcls1rec.Fields("name").Value
                ' Split layout: a negative opening is shown as positive under Opening Dr at index
                ' 1, and a positive one under Opening Cr at index 2. Zero leaves both blank.
                ' Closing is placed the same way at indexes 5 and 6. For example, E = -500 puts
                ' FormatAmount of 500 in cell 1 and leaves cell 2 blank.
                If ReportFilters(5) = "Y" Then
                    If MastGrandTotE < 0 Then
                        itemArray(1) = NumberToWords.FormatAmount(MastGrandTotE * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf MastGrandTotE > 0 Then
                        itemArray(2) = NumberToWords.FormatAmount(MastGrandTotE, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        itemArray(1) = ""
                        itemArray(2) = ""
                    End If
                    ' Debit sums are negative, so they are multiplied by -1 for display; credit
                    ' sums are already positive. With E2 = -1000 and E1 = 400, the cells get
                    ' FormatAmount of 1000 and of 400. A zero sum leaves its cell blank.
                    If MastGrandTotE2 <> 0 Then
                        itemArray(3) = NumberToWords.FormatAmount(MastGrandTotE2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE1 <> 0 Then
                        itemArray(4) = NumberToWords.FormatAmount(MastGrandTotE1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE3 < 0 Then
                        itemArray(5) = NumberToWords.FormatAmount(MastGrandTotE3 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf MastGrandTotE3 > 0 Then
                        itemArray(6) = NumberToWords.FormatAmount(MastGrandTotE3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        itemArray(5) = ""
                        itemArray(6) = ""
                    End If
                Else
                    ' Single layout: opening and closing go to Dec2 with Label11 and the signed
                    ' value, not negated. Debit and credit still go through FormatAmount at
                    ' indexes 2 and 3.
                    If MastGrandTotE <> 0 Then
                        itemArray(1) = Dec2(MastGrandTotE, Label11)
                    End If
                    If MastGrandTotE2 <> 0 Then
                        itemArray(2) = NumberToWords.FormatAmount(MastGrandTotE2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE1 <> 0 Then
                        itemArray(3) = NumberToWords.FormatAmount(MastGrandTotE1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE3 <> 0 Then
                        itemArray(4) = Dec2(MastGrandTotE3, Label11)
                    End If
                End If
                ' Group rows are drawn in blue and carry no Tag.
                Dim lst1 As New ListViewItem(itemArray)
                lst1.ForeColor = Color.Blue
                MastList.Items.Add(lst1)
            ElseIf MastGrandTotE <> 0 Or MastGrandTotE2 <> 0 Or MastGrandTotE1 <> 0 Or MastGrandTotE3 <> 0 Then
                itemArray(0) = mcls1rec.Fields("name").Value
                If ReportFilters(5) = "Y" Then
                    If MastGrandTotE < 0 Then
                        itemArray(1) = NumberToWords.FormatAmount(MastGrandTotE * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf MastGrandTotE > 0 Then
                        itemArray(2) = NumberToWords.FormatAmount(MastGrandTotE, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        itemArray(1) = ""
                        itemArray(2) = ""
                    End If
                    If MastGrandTotE2 <> 0 Then
                        itemArray(3) = NumberToWords.FormatAmount(MastGrandTotE2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE1 <> 0 Then
                        itemArray(4) = NumberToWords.FormatAmount(MastGrandTotE1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE3 < 0 Then
                        itemArray(5) = NumberToWords.FormatAmount(MastGrandTotE3 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf MastGrandTotE3 > 0 Then
                        itemArray(6) = NumberToWords.FormatAmount(MastGrandTotE3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        itemArray(5) = ""
                        itemArray(6) = ""
                    End If
                Else
                    If MastGrandTotE <> 0 Then
                        itemArray(1) = Dec2(MastGrandTotE, Label11)
                    End If
                    If MastGrandTotE2 <> 0 Then
                        itemArray(2) = NumberToWords.FormatAmount(MastGrandTotE2 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE1 <> 0 Then
                        itemArray(3) = NumberToWords.FormatAmount(MastGrandTotE1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    If MastGrandTotE3 <> 0 Then
                        itemArray(4) = Dec2(MastGrandTotE3, Label11)
                    End If
                End If
                Dim lst1 As New ListViewItem(itemArray)
                lst1.ForeColor = Color.Blue
                MastList.Items.Add(lst1)
            End If

            'Accounts directly under the group
            Dim mcls3rec As New ADODB.Recordset
            Dim checkSql3 As String

            ' The group's direct accounts are read again with the same four parts and filters as
            ' checkSql2, this time to write one row per account instead of summing.
            checkSql3 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "  "
            checkSql3 = checkSql3 & " group by mastercode1 ) as bal "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & "" & vchfilter & "  group by mastercode1 ) as debit  "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & "" & vchfilter & "  group by mastercode1 ) as credit  "

            ' As in checkSql2, the first part excludes accounts whose parent is in NotinCondVal.
            checkSql3 = checkSql3 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & mcls1rec.Fields("code").Value & ")"

            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(116)"
                End If
            End If
            checkSql3 = checkSql3 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
            checkSql3 = checkSql3 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            checkSql3 = checkSql3 & " group by mastercode1 ) as bal "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & "" & vchfilter & "  group by mastercode1 ) as debit  "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & "" & vchfilter & "  group by mastercode1 ) as credit  "

            ' Second part, repeated from checkSql2: the parent must be in InCondVal and also be
            ' this group.
            checkSql3 = checkSql3 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & mcls1rec.Fields("code").Value & ")"

            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(116)"
                End If
            End If

            checkSql3 = checkSql3 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
            checkSql3 = checkSql3 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
            checkSql3 = checkSql3 & " group by mastercode1 ) as bal "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & "   group by mastercode1 ) as debit  "

            checkSql3 = checkSql3 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
            checkSql3 = checkSql3 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
            checkSql3 = checkSql3 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            checkSql3 = checkSql3 & " group by mastercode1 ) as credit  "

            ' Third part: the accounts under Str8 are selected here again, with the same filters
            ' as in the total pass.
            checkSql3 = checkSql3 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(116)"
                End If
            End If
            checkSql3 = checkSql3 & " union all select code, " & ReportFilters(4) & " as nam,"

            ' The books-from comparison is made again here. v12 for the Str7 rows follows the same
            ' rule as in the total pass.
            If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                checkSql3 = checkSql3 & " v12,"
            Else
                checkSql3 = checkSql3 & " 0 as v12, "
            End If

            checkSql3 = checkSql3 & " (select top 1 amount from ClosingStockValuenew  where "
            checkSql3 = checkSql3 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
            checkSql3 = checkSql3 & " and mastercode=master1.code  order by dated desc) as bal "

            checkSql3 = checkSql3 & " ,0 as debit  "
            checkSql3 = checkSql3 & " ,0 as credit  "

            checkSql3 = checkSql3 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    checkSql3 = checkSql3 & " "
                Else
                    checkSql3 = checkSql3 & " and parentgrp not in(116)"
                End If
            End If
            checkSql3 = checkSql3 & " ) as v order by nam"

            Dim MastGrandTot31, MastGrandTot32, MastGrandTot33, MastGrandTotG3, MastGrandTotD1 As Object
            ' Rows come back sorted by nam across all four parts, which sets the order of the
            ' account rows under the group row.
            mcls3rec = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql3, 1)
            While mcls3rec.EOF = False
                ' Cells 0 to 6 are blanked for each account row. Account rows never write past
                ' index 6.
                itemArray(0) = ""
                itemArray(1) = ""
                itemArray(2) = ""
                itemArray(3) = ""
                itemArray(4) = ""
                itemArray(5) = ""
                itemArray(6) = ""

                If IsDBNull(mcls3rec.Fields("bal").Value) = False Then
                    MastGrandTot31 = mcls3rec.Fields("bal").Value
                Else
                    MastGrandTot31 = 0
                End If
                If IsDBNull(mcls3rec.Fields("debit").Value) = False Then
                    MastGrandTot32 = mcls3rec.Fields("debit").Value
                Else
                    MastGrandTot32 = 0
                End If

                If IsDBNull(mcls3rec.Fields("credit").Value) = False Then
                    MastGrandTot33 = mcls3rec.Fields("credit").Value
                Else
                    MastGrandTot33 = 0
                End If

                ' G3 is the account's opening and D1 its closing, computed as in the total pass.
                MastGrandTotG3 = mcls3rec.Fields("v12").Value + MastGrandTot31
                MastGrandTotD1 = MastGrandTotG3 + MastGrandTot32 + MastGrandTot33
                ' With ReportFilters(6) = "Y", every account returned is listed. Otherwise an
                ' account appears only when its opening, debit, credit or closing is non-zero.
                If ReportFilters(6) = "Y" Then

                    ' The "|->" prefix and spaces indent account names under the group row.
                    itemArray(0) = "|->      " & mcls3rec.Fields("nam").Value

                    If ReportFilters(5) = "Y" Then
                        ' Unlike the group row, there is no Else blanking here. The cells were
                        ' already blanked above, so a zero opening or closing shows nothing in
                        ' either column.
                        If MastGrandTotG3 < 0 Then
                            itemArray(1) = NumberToWords.FormatAmount(MastGrandTotG3 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTotG3 > 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTotG3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If MastGrandTot32 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot32 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot33 <> 0 Then
                            itemArray(4) = NumberToWords.FormatAmount(MastGrandTot33, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTotD1 < 0 Then
                            itemArray(5) = NumberToWords.FormatAmount(MastGrandTotD1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTotD1 > 0 Then
                            itemArray(6) = NumberToWords.FormatAmount(MastGrandTotD1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    Else
                        ' Single layout, with the same sign handling as the group row: Dec2 for
                        ' opening and closing, FormatAmount for the negated debit and for the
                        ' credit.
                        If MastGrandTotG3 <> 0 Then
                            itemArray(1) = Dec2(MastGrandTotG3, Label11)
                        End If
                        If MastGrandTot32 <> 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTot32 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot33 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot33, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTotD1 <> 0 Then
                            itemArray(4) = Dec2(MastGrandTotD1, Label11)
                        End If
                    End If

                    Dim lst1 As New ListViewItem(itemArray)
                    ' Account rows are chocolate-coloured, which sets them apart from the blue
                    ' group rows and the default-coloured sub-group rows.
                    lst1.ForeColor = Color.Chocolate
                    ' The Tag is a semicolon-separated string: Rep5026, the account name from
                    ' MasterCode2Name, the from date, the to date, ReportFilters(4), the text
                    ' Single Account (Auto), five N flags, ReportFilters(10), All Entries, four
                    ' more N flags, and a closing semicolon. The account code must convert with
                    ' CLng. The fields are positional, so their order must stay fixed.
                    lst1.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(CLng(mcls3rec.Fields("code").Value)) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";All Entries;N;N;N;" & "N" & ";"
                    MastList.Items.Add(lst1)
                ElseIf MastGrandTotG3 <> 0 Or MastGrandTot32 <> 0 Or MastGrandTot33 <> 0 Or MastGrandTotD1 <> 0 Then
                    itemArray(0) = "|->      " & mcls3rec.Fields("nam").Value

                    If ReportFilters(5) = "Y" Then
                        If MastGrandTotG3 < 0 Then
                            itemArray(1) = NumberToWords.FormatAmount(MastGrandTotG3 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTotG3 > 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTotG3, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        If MastGrandTot32 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot32 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot33 <> 0 Then
                            itemArray(4) = NumberToWords.FormatAmount(MastGrandTot33, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTotD1 < 0 Then
                            itemArray(5) = NumberToWords.FormatAmount(MastGrandTotD1 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTotD1 > 0 Then
                            itemArray(6) = NumberToWords.FormatAmount(MastGrandTotD1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                    Else
                        If MastGrandTotG3 <> 0 Then
                            itemArray(1) = Dec2(MastGrandTotG3, Label11)
                        End If
                        If MastGrandTot32 <> 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTot32 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot33 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot33, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTotD1 <> 0 Then
                            itemArray(4) = Dec2(MastGrandTotD1, Label11)
                        End If
                    End If

                    Dim lst1 As New ListViewItem(itemArray)
                    lst1.ForeColor = Color.Chocolate
                    lst1.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(CLng(mcls3rec.Fields("code").Value)) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";All Entries;N;N;N;" & "N" & ";"
                    MastList.Items.Add(lst1)
                End If

                ' Moves to the next direct account. All of a group's direct accounts are written
                ' before its first sub-group row.
                mcls3rec.MoveNext()
            End While

            'Sub Group
            InListMS7 = Disp_Data3(CStr(mcls1rec.Fields("name").Value), False)

            ' Sub-group pass. For each sub-group, its own totals are gathered first: 4 for
            ' opening, 5 for debit, 6 for credit and 7 for closing. They are written as an
            ' indented row, and then its accounts are listed. The totals are reset for every
            ' sub-group.
            Dim MastGrandTot4, MastGrandTot5, MastGrandTot6, MastGrandTot7 As Object
            MastGrandTot4 = 0
            MastGrandTot5 = 0
            MastGrandTot6 = 0
            MastGrandTot7 = 0

            Dim MastRecheck3 As New ADODB.Recordset
            Dim Check_Sql3 As String
            ' The same sub-group query as in the total pass, run again so the cursor starts at the
            ' first sub-group.
            Check_Sql3 = " select code, name from master1 where mastertype=1 and parentgrp in (" & InListMS7 & "-1)"
            If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                If ReportFilters(10) = "Y" Then
                    Check_Sql3 = Check_Sql3 & " "
                Else
                    Check_Sql3 = Check_Sql3 & " and parentgrp not in(117)"
                End If
            End If
            If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                If ReportFilters(11) = "Y" Then
                    Check_Sql3 = Check_Sql3 & " "
                Else
                    Check_Sql3 = Check_Sql3 & " and parentgrp not in(116)"
                End If
            End If

            Check_Sql3 = Check_Sql3 & " order by name"
            MastRecheck3 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Check_Sql3, 1)
            While MastRecheck3.EOF = False

                ' Eight cells are blanked for the sub-group row.
                itemArray(0) = ""
                itemArray(1) = ""
                itemArray(2) = ""
                itemArray(3) = ""
                itemArray(4) = ""
                itemArray(5) = ""
                itemArray(6) = ""
                itemArray(7) = ""

                ' Zeroing these per sub-group keeps one sub-group's figures out of the next one's
                ' row.
                MastGrandTot4 = 0
                MastGrandTot5 = 0
                MastGrandTot6 = 0
                MastGrandTot7 = 0

                Dim mcls3recq As New ADODB.Recordset
                Dim checkSql3q As String
                ' checkSql3q sums one sub-group's accounts for its total row. Unlike checkSqls2,
                ' its first two parts append vchfilter to debit and credit. Its third and fourth
                ' parts match those of checkSql2.
                checkSql3q = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & "   "
                checkSql3q = checkSql3q & " group by mastercode1 ) as bal "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                checkSql3q = checkSql3q & " " & vchfilter & " group by mastercode1 ) as debit  "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                checkSql3q = checkSql3q & " " & vchfilter & " group by mastercode1 ) as credit  "

                ' First part, limited to this sub-group's code and excluding the NotinCondVal
                ' parents, as in the other queries.
                checkSql3q = checkSql3q & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(116)"
                    End If
                End If
                checkSql3q = checkSql3q & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                checkSql3q = checkSql3q & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                checkSql3q = checkSql3q & " group by mastercode1 ) as bal "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                checkSql3q = checkSql3q & " " & vchfilter & " group by mastercode1 ) as debit  "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                checkSql3q = checkSql3q & " " & vchfilter & " group by mastercode1 ) as credit  "

                checkSql3q = checkSql3q & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(116)"
                    End If
                End If

                ' Third part: the Str8 accounts are selected by list alone, with no vchfilter on
                ' their movement.
                checkSql3q = checkSql3q & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                checkSql3q = checkSql3q & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                checkSql3q = checkSql3q & " group by mastercode1 ) as bal "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                checkSql3q = checkSql3q & "  group by mastercode1 ) as debit  "

                checkSql3q = checkSql3q & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                checkSql3q = checkSql3q & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                checkSql3q = checkSql3q & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                checkSql3q = checkSql3q & " group by mastercode1 ) as credit  "

                checkSql3q = checkSql3q & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(116)"
                    End If
                End If
                checkSql3q = checkSql3q & " union all select code, " & ReportFilters(4) & " as nam,"

                ' The same CompDate test decides between v12 and 0 for the Str7 rows in this
                ' sub-group's total.
                If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                    checkSql3q = checkSql3q & " v12,"
                Else
                    checkSql3q = checkSql3q & " 0 as v12, "
                End If

                checkSql3q = checkSql3q & " (select top 1 amount from ClosingStockValuenew  where "
                checkSql3q = checkSql3q & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                checkSql3q = checkSql3q & " and mastercode=master1.code  order by dated desc) as bal "

                checkSql3q = checkSql3q & " ,0 as debit  "
                checkSql3q = checkSql3q & " ,0 as credit  "

                checkSql3q = checkSql3q & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                    If ReportFilters(10) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(117)"
                    End If
                End If
                If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                    If ReportFilters(11) = "Y" Then
                        checkSql3q = checkSql3q & "  "
                    Else
                        checkSql3q = checkSql3q & "  and parentgrp not in(116)"
                    End If
                End If
                checkSql3q = checkSql3q & " ) as v order by nam"
                Dim MastGrandTot31q, MastGrandTot32q, MastGrandTot33q, MastGrandTotG3q, MastGrandTotD1q As Object
                ' Read in full before the sub-group row is written, for the same ordering reason
                ' as the group row.
                mcls3recq = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql3q, 1)
                While mcls3recq.EOF = False

                    If IsDBNull(mcls3recq.Fields("bal").Value) = False Then
                        MastGrandTot31q = mcls3recq.Fields("bal").Value
                    Else
                        MastGrandTot31q = 0
                    End If
                    If IsDBNull(mcls3recq.Fields("debit").Value) = False Then
                        MastGrandTot32q = mcls3recq.Fields("debit").Value
                    Else
                        MastGrandTot32q = 0
                    End If

                    If IsDBNull(mcls3recq.Fields("credit").Value) = False Then
                        MastGrandTot33q = mcls3recq.Fields("credit").Value
                    Else
                        MastGrandTot33q = 0
                    End If

                    ' The same per-account arithmetic. Results go only to this sub-group's totals,
                    ' not to the E group totals, which were complete before the group row was
                    ' written.
                    MastGrandTotG3q = mcls3recq.Fields("v12").Value + MastGrandTot31q
                    MastGrandTot4 = MastGrandTot4 + MastGrandTotG3q
                    MastGrandTot5 = MastGrandTot5 + MastGrandTot32q
                    MastGrandTot6 = MastGrandTot6 + MastGrandTot33q
                    MastGrandTotD1q = MastGrandTotG3q + MastGrandTot32q + MastGrandTot33q
                    MastGrandTot7 = MastGrandTot7 + MastGrandTotD1q
                    mcls3recq.MoveNext()
                End While

                ' Sub-group rows follow ReportFilters(7), like group rows: always written when it
                ' is "Y", otherwise only with a non-zero total. The " .  " prefix indents the
                ' name. The row keeps the default colour, has no Tag, and uses the same cell
                ' layout as the group row.
                If ReportFilters(7) = "Y" Then
                    itemArray(0) = " .  " & MastRecheck3.Fields("name").Value

                    If ReportFilters(5) = "Y" Then
                        If MastGrandTot4 < 0 Then
                            itemArray(1) = NumberToWords.FormatAmount(MastGrandTot4 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTot4 > 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTot4, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            itemArray(1) = ""
                            itemArray(2) = ""
                        End If
                        If MastGrandTot5 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot5 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot6 <> 0 Then
                            itemArray(4) = NumberToWords.FormatAmount(MastGrandTot6, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot7 < 0 Then
                            itemArray(5) = NumberToWords.FormatAmount(MastGrandTot7 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf MastGrandTot7 > 0 Then
                            itemArray(6) = NumberToWords.FormatAmount(MastGrandTot7, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            itemArray(5) = ""
                            itemArray(6) = ""
                        End If
                    Else
                        If MastGrandTot4 <> 0 Then
                            itemArray(1) = Dec2(MastGrandTot4, Label11)
                        End If
                        If MastGrandTot5 <> 0 Then
                            itemArray(2) = NumberToWords.FormatAmount(MastGrandTot5 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot6 <> 0 Then
                            itemArray(3) = NumberToWords.FormatAmount(MastGrandTot6, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If
                        If MastGrandTot7 <> 0 Then
                            itemArray(4) = Dec2(MastGrandTot7, Label11)
                        End If
                    End If
                    ' No ForeColor and no Tag are set, so sub-group rows keep the list's default
                    ' colour.
                    Dim lst1 As New ListViewItem(itemArray)
                    MastList.Items.Add(lst1)
                Else
                    ' A sub-group whose totals are all zero gets no row. Its account lines may
                    ' still be listed below, depending on ReportFilters(6), (8) and (9).
                    If MastGrandTot4 <> 0 Or MastGrandTot5 <> 0 Or MastGrandTot6 <> 0 Or MastGrandTot7 <> 0 Then
                        itemArray(0) = " .  " & MastRecheck3.Fields("name").Value

                        If ReportFilters(5) = "Y" Then
                            If MastGrandTot4 < 0 Then
                                itemArray(1) = NumberToWords.FormatAmount(MastGrandTot4 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ElseIf MastGrandTot4 > 0 Then
                                itemArray(2) = NumberToWords.FormatAmount(MastGrandTot4, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Else
                                itemArray(1) = ""
                                itemArray(2) = ""
                            End If
                            If MastGrandTot5 <> 0 Then
                                itemArray(3) = NumberToWords.FormatAmount(MastGrandTot5 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If MastGrandTot6 <> 0 Then
                                itemArray(4) = NumberToWords.FormatAmount(MastGrandTot6, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If MastGrandTot7 < 0 Then
                                itemArray(5) = NumberToWords.FormatAmount(MastGrandTot7 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ElseIf MastGrandTot7 > 0 Then
                                itemArray(6) = NumberToWords.FormatAmount(MastGrandTot7, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            Else
                                itemArray(5) = ""
                                itemArray(6) = ""
                            End If
                        Else
                            If MastGrandTot4 <> 0 Then
                                itemArray(1) = Dec2(MastGrandTot4, Label11)
                            End If
                            If MastGrandTot5 <> 0 Then
                                itemArray(2) = NumberToWords.FormatAmount(MastGrandTot5 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If MastGrandTot6 <> 0 Then
                                itemArray(3) = NumberToWords.FormatAmount(MastGrandTot6, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            End If
                            If MastGrandTot7 <> 0 Then
                                itemArray(4) = Dec2(MastGrandTot7, Label11)
                            End If
                        End If
                        Dim lst1 As New ListViewItem(itemArray)
                        MastList.Items.Add(lst1)
                    End If
                End If

                Dim mcls3rec25 As New ADODB.Recordset
                Dim checkSql25 As String
                ' checkSql25 stays empty unless one of the four (8)/(9) combinations below builds
                ' it. Any flag value other than "Y" or "N" therefore lists no accounts for the
                ' sub-group, and the length test further down skips the query.
                checkSql25 = ""
                ' (8) "Y" with (9) "N": the sub-group whose code is 116 gets no account lines;
                ' every other sub-group is listed. The query has the checkSql3q shape.
                If ReportFilters(8) = "Y" And ReportFilters(9) = "N" Then
                    ' The sub-group's total row above has already been written whatever the result
                    ' here. This test only suppresses the account lines under it.
                    If MastRecheck3.Fields("code").Value <> 116 Then
                        checkSql25 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        ' Second part, with the bal range starting at the books-from date and
                        ' vchfilter on the movement only.
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        ' Third part: the Str8 accounts, with no vchfilter on their movement.
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "   group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        ' Fourth part: the Str7 accounts, whose bal comes from
                        ' ClosingStockValuenew, with no movement.
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,"

                        If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                            checkSql25 = checkSql25 & " v12,"
                        Else
                            checkSql25 = checkSql25 & " 0 as v12, "
                        End If

                        checkSql25 = checkSql25 & " (select top 1 amount from ClosingStockValuenew  where "
                        checkSql25 = checkSql25 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                        checkSql25 = checkSql25 & " and mastercode=master1.code  order by dated desc) as bal "

                        checkSql25 = checkSql25 & " ,0 as debit  "
                        checkSql25 = checkSql25 & " ,0 as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " ) as v order by nam"
                    End If
                ElseIf ReportFilters(8) = "N" And ReportFilters(9) = "Y" Then
                    ' (8) "N" with (9) "Y": the same listing, but the sub-group with code 117 is
                    ' the one left without account lines.
                    If MastRecheck3.Fields("code").Value <> 117 Then
                        checkSql25 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & " " & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        ' Second part, identical to the (8) "Y" branch apart from spacing.
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & " " & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        ' The Str7 part, the same as in the other branches.
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,"

                        If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                            checkSql25 = checkSql25 & " v12,"
                        Else
                            checkSql25 = checkSql25 & " 0 as v12, "
                        End If

                        checkSql25 = checkSql25 & " (select top 1 amount from ClosingStockValuenew  where "
                        checkSql25 = checkSql25 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                        checkSql25 = checkSql25 & " and mastercode=master1.code  order by dated desc) as bal "

                        checkSql25 = checkSql25 & " ,0 as debit  "
                        checkSql25 = checkSql25 & " ,0 as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " ) as v order by nam"
                    End If
                ElseIf ReportFilters(8) = "Y" And ReportFilters(9) = "Y" Then
                    ' Both flags "Y": sub-groups 116 and 117 both get no account lines.
                    If MastRecheck3.Fields("code").Value <> 116 And MastRecheck3.Fields("code").Value <> 117 Then
                        checkSql25 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        ' In this branch and the both-"N" branch, vchfilter is also appended to
                        ' the bal subqueries of the first two parts. The opening shown here
                        ' therefore leaves out those Vchtype values as well, which the other
                        ' branches and the total queries do not do.
                        checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        ' The second part's bal also carries vchfilter in this branch.
                        checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                        checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                        checkSql25 = checkSql25 & " group by mastercode1 ) as bal "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
                        checkSql25 = checkSql25 & "  group by mastercode1 ) as debit  "

                        checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                        checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                        checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                        checkSql25 = checkSql25 & "  group by mastercode1 ) as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,"

                        If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                            checkSql25 = checkSql25 & " v12,"
                        Else
                            checkSql25 = checkSql25 & " 0 as v12, "
                        End If

                        checkSql25 = checkSql25 & " (select top 1 amount from ClosingStockValuenew  where "
                        checkSql25 = checkSql25 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                        checkSql25 = checkSql25 & " and mastercode=master1.code  order by dated desc) as bal "

                        checkSql25 = checkSql25 & " ,0 as debit  "
                        checkSql25 = checkSql25 & " ,0 as credit  "

                        checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                        If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                            If ReportFilters(10) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                            End If
                        End If
                        If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                            If ReportFilters(11) = "Y" Then
                                checkSql25 = checkSql25 & "  "
                            Else
                                checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                            End If
                        End If
                        checkSql25 = checkSql25 & " ) as v order by nam"
                    End If
                ElseIf ReportFilters(8) = "N" And ReportFilters(9) = "N" Then
                    ' Both flags "N": every sub-group's accounts are listed, with no code test.
                    checkSql25 = " select * from (select code, " & ReportFilters(4) & " as nam,v12 "
                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                    ' As in the both-"Y" branch, bal in the first two parts is filtered by
                    ' vchfilter.
                    checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as bal "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & " " & vchfilter & "  group by mastercode1 ) as debit  "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & "and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                    checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp not in (" & NotinCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                        If ReportFilters(10) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                        If ReportFilters(11) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                        End If
                    End If
                    checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                    checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                    checkSql25 = checkSql25 & "" & vchfilter & " group by mastercode1 ) as bal "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & " " & vchfilter & "  group by mastercode1 ) as debit  "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & "and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & "" & vchfilter & "  group by mastercode1 ) as credit  "

                    checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & InCondVal & ") and parentgrp in (" & MastRecheck3.Fields("code").Value & ")"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                        If ReportFilters(10) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                        If ReportFilters(11) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                        End If
                    End If
                    checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam,v12 "
                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated >  " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False)
                    checkSql25 = checkSql25 & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & " "
                    checkSql25 = checkSql25 & "  group by mastercode1 ) as bal "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 < 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & "  group by mastercode1 ) as debit  "

                    checkSql25 = checkSql25 & " ,(select sum(v8) from tran2 where v8 > 0 and tran2.mastercode1=master1.code "
                    checkSql25 = checkSql25 & "and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False)
                    checkSql25 = checkSql25 & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
                    checkSql25 = checkSql25 & " group by mastercode1 ) as credit  "

                    checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str8 & "-1) "
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                        If ReportFilters(10) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                        If ReportFilters(11) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                        End If
                    End If
                    checkSql25 = checkSql25 & " union all select code, " & ReportFilters(4) & " as nam, "

                    ' The CompDate test, the same as in the other three branches.
                    If CompDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        checkSql25 = checkSql25 & " v12,"
                    Else
                        checkSql25 = checkSql25 & " 0 as v12, "
                    End If

                    checkSql25 = checkSql25 & " (select top 1 amount from ClosingStockValuenew  where "
                    checkSql25 = checkSql25 & "  dated < " & SqlFormatter.FormatDateLiteral((ReportOptions.Comp_BooksFrom_Roman), 0, False) & "   "
                    checkSql25 = checkSql25 & " and mastercode=master1.code  order by dated desc) as bal "

                    checkSql25 = checkSql25 & " ,0 as debit  "
                    checkSql25 = checkSql25 & " ,0 as credit "

                    checkSql25 = checkSql25 & " from master1 where mastertype=2 and parentgrp in (" & Str7 & " -1)"
                    If AppGlobals.AccountSettings.CreditBalUnderCrGrp Then
                        If ReportFilters(10) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(117)"
                        End If
                    End If
                    If AppGlobals.AccountSettings.DebitBalUnderDrGrp Then
                        If ReportFilters(11) = "Y" Then
                            checkSql25 = checkSql25 & "  "
                        Else
                            checkSql25 = checkSql25 & "  and parentgrp not in(116)"
                        End If
                    End If
                    checkSql25 = checkSql25 & " ) as v order by nam"
                End If

                ' Runs only when a branch built a query. A skipped sub-group moves straight on to
                ' the next one.
                If Len(checkSql25) > 0 Then
                    Dim MastGrandTot351, MastGrandTot352, MastGrandTot353, MastGrandTotG351, MastGrandTotD151 As Object
                    mcls3rec25 = AppGlobals.QueryExecutor.RunSqlQueryReturn(checkSql25, 1)

                    While mcls3rec25.EOF = False
                        ' Cells 0 to 6 are blanked for each account, as for the direct-account
                        ' rows.
                        itemArray(0) = ""
                        itemArray(1) = ""
                        itemArray(2) = ""
                        itemArray(3) = ""
                        itemArray(4) = ""
                        itemArray(5) = ""
                        itemArray(6) = ""

                        If IsDBNull(mcls3rec25.Fields("bal").Value) = False Then
                            MastGrandTot351 = mcls3rec25.Fields("bal").Value
                        Else
                            MastGrandTot351 = 0
                        End If
                        If IsDBNull(mcls3rec25.Fields("debit").Value) = False Then
                            MastGrandTot352 = mcls3rec25.Fields("debit").Value
                        Else
                            MastGrandTot352 = 0
                        End If

                        If IsDBNull(mcls3rec25.Fields("credit").Value) = False Then
                            MastGrandTot353 = mcls3rec25.Fields("credit").Value
                        Else
                            MastGrandTot353 = 0
                        End If

                        ' Opening and closing are computed as before. These values are shown but
                        ' not added to any total, since the sub-group row has already been
                        ' written.
                        MastGrandTotG351 = mcls3rec25.Fields("v12").Value + MastGrandTot351

                        MastGrandTotD151 = MastGrandTotG351 + MastGrandTot352 + MastGrandTot353

                        ' The same rule as for direct accounts: all accounts are listed when
                        ' ReportFilters(6) is "Y", otherwise only those with a non-zero figure.
                        ' This split branch has explicit Else blanking, which gives the same
                        ' result as the direct-account rows because the cells were already blank.
                        If ReportFilters(6) = "Y" Then
                            itemArray(0) = "|->      " & mcls3rec25.Fields("nam").Value
                            If ReportFilters(5) = "Y" Then
                                If MastGrandTotG351 < 0 Then
                                    itemArray(1) = NumberToWords.FormatAmount(MastGrandTotG351 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf MastGrandTotG351 > 0 Then
                                    itemArray(2) = NumberToWords.FormatAmount(MastGrandTotG351, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    itemArray(1) = ""
                                    itemArray(2) = ""
                                End If

                                If MastGrandTot352 <> 0 Then
                                    itemArray(3) = NumberToWords.FormatAmount(MastGrandTot352 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTot353 <> 0 Then
                                    itemArray(4) = NumberToWords.FormatAmount(MastGrandTot353, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTotD151 < 0 Then
                                    itemArray(5) = NumberToWords.FormatAmount(MastGrandTotD151 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf MastGrandTotD151 > 0 Then
                                    itemArray(6) = NumberToWords.FormatAmount(MastGrandTotD151, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    itemArray(5) = ""
                                    itemArray(6) = ""
                                End If
                            Else
                                If MastGrandTotG351 <> 0 Then
                                    itemArray(1) = Dec2(MastGrandTotG351, Label11)
                                End If
                                If MastGrandTot352 <> 0 Then
                                    itemArray(2) = NumberToWords.FormatAmount(MastGrandTot352 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTot353 <> 0 Then
                                    itemArray(3) = NumberToWords.FormatAmount(MastGrandTot353, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTotD151 <> 0 Then
                                    itemArray(4) = Dec2(MastGrandTotD151, Label11)
                                End If
                            End If
                            Dim lst1 As New ListViewItem(itemArray)
                            lst1.ForeColor = Color.Chocolate
                            ' The same Tag layout as the direct-account rows, built from this
                            ' row's code.
                            lst1.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(CLng(mcls3rec25.Fields("code").Value)) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";All Entries;N;N;N;" & "N" & ";"
                            MastList.Items.Add(lst1)
                        ElseIf MastGrandTotG351 <> 0 Or MastGrandTot352 <> 0 Or MastGrandTot353 <> 0 Or MastGrandTotD151 <> 0 Then
                            itemArray(0) = "|->      " & mcls3rec25.Fields("nam").Value
                            If ReportFilters(5) = "Y" Then
                                If MastGrandTotG351 < 0 Then
                                    itemArray(1) = NumberToWords.FormatAmount(MastGrandTotG351 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf MastGrandTotG351 > 0 Then
                                    itemArray(2) = NumberToWords.FormatAmount(MastGrandTotG351, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    itemArray(1) = ""
                                    itemArray(2) = ""
                                End If

                                If MastGrandTot352 <> 0 Then
                                    itemArray(3) = NumberToWords.FormatAmount(MastGrandTot352 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTot353 <> 0 Then
                                    itemArray(4) = NumberToWords.FormatAmount(MastGrandTot353, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTotD151 < 0 Then
                                    itemArray(5) = NumberToWords.FormatAmount(MastGrandTotD151 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf MastGrandTotD151 > 0 Then
                                    itemArray(6) = NumberToWords.FormatAmount(MastGrandTotD151, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                Else
                                    itemArray(5) = ""
                                    itemArray(6) = ""
                                End If
                            Else
                                If MastGrandTotG351 <> 0 Then
                                    itemArray(1) = Dec2(MastGrandTotG351, Label11)
                                End If
                                If MastGrandTot352 <> 0 Then
                                    itemArray(2) = NumberToWords.FormatAmount(MastGrandTot352 * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTot353 <> 0 Then
                                    itemArray(3) = NumberToWords.FormatAmount(MastGrandTot353, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                                If MastGrandTotD151 <> 0 Then
                                    itemArray(4) = Dec2(MastGrandTotD151, Label11)
                                End If
                            End If
                            Dim lst1 As New ListViewItem(itemArray)
                            lst1.ForeColor = Color.Chocolate
                            lst1.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(CLng(mcls3rec25.Fields("code").Value)) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";All Entries;N;N;N;" & "N" & ";"
                            MastList.Items.Add(lst1)
                        End If

                        mcls3rec25.MoveNext()
                    End While
                End If

                ' Moves to the next sub-group. Each sub-group's account lines always follow its
                ' own total row.
                MastRecheck3.MoveNext()
            End While

            ' Moves to the next top-level group. The progress bar advances at the top of the loop.
            mcls1rec.MoveNext()
        End While

        ' Normal end: both shared flags are set True, as on the refused-start path at the top. The
        ' rows added stay in MastList. The mid-run abort path returns before reaching this point.
        ReportOptions.reportAbort = True
        ReportOptions.tmpentercnt = True
        ' DoEvents lets the form handle pending messages, so the hidden bar and the new rows
        ' repaint before control returns.
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
