' Builds an alphabetical, detailed trial balance in a ListView and keeps running column totals for
' the report footer. It first resets the list and headers and adds columns according to the
' filters. It then builds one SQL statement that unions four account selections: ordinary groups,
' the gateway groups, the PassString groups and the GrpNms groups. Each selection reports an
' earlier balance plus debit and credit sums over the chosen period. Each returned row becomes a
' list item with a drill-down tag, while totals are summed into Throw_Total_Footer at the same
' column index as the cell. The reportAbort and ReportReload flags, shared with callers, control
' whether a run starts and whether it stops partway.
Imports ADODB

Partial Public Class AccRepModule

    ''' <summary>
    ''' ReportFilters is read by position: 0 selection mode, 1 group name, 2 account or category
    ''' name, 3 and 4 the from and to dates, 5 a SQL expression selected as partname, 6 row mode, 7
    ''' "Y" to split balances into Dr and Cr columns, 8 "Y" for a parent group column, 9 and 10
    ''' flags for groups 117 and 116, 11 period mode, 12 "N" to hide zero rows. Throw_Total_Footer
    ''' is indexed like the list columns, so it needs at least as many slots as there are columns.
    ''' </summary>
    Sub LoadDetailed_alpha_trial_old(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' When refresh is ticked and ReportReload is already True, the routine only raises the
        ' stop flags and hides the progress bar, and nothing is rebuilt. Otherwise ReportReload is
        ' set to True, so the next call that arrives with refresh ticked takes this early exit.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            ' Lets the form repaint the hidden progress bar before control returns.
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        'Fetching All Masters or Specicfic Group Masters or selected Masters
        LableHading.Text = "Trial Balance - Detailed"
        ' Items and columns are both cleared because the column set changes with filters 7 and 8
        ' on every run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The footer array is passed here before any rows are read, so the totals below start from
        ' whatever this call leaves in it.
        Call Clear_ReportHead(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim ColCounter As Object

        ' The resulting layout is Name, optional Parent Group, Opening (one or two columns),
        ' Debit, Credit, Closing (one or two columns) and Balance Difference. That gives 6 to 9
        ' columns, and the row-filling code below must follow the same order.
        MastList.Columns.Add("Account Name", 310, HorizontalAlignment.Left)

        ' The parent group column is added only when filter 8 is "Y"; the row code shifts every
        ' later cell right by one in the same case.
        If ReportFilters(8) = "Y" Then
            MastList.Columns.Add("Parent Group", 240, HorizontalAlignment.Left)
        End If

        ' With filter 7 = "Y", opening and closing each take a Dr column and a Cr column;
        ' otherwise each takes a single signed column.
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Opening Bal(Dr)", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Opening Bal(Cr)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Opening Bal", 200, HorizontalAlignment.Right)
        End If
        MastList.Columns.Add("Debit Amount", 200, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Amount", 200, HorizontalAlignment.Right)
        If ReportFilters(7) = "Y" Then
            MastList.Columns.Add("Closing Bal(Dr) ", 200, HorizontalAlignment.Right)
            MastList.Columns.Add("Closing Bal(Cr)", 200, HorizontalAlignment.Right)
        Else
            MastList.Columns.Add("Closing Bal", 200, HorizontalAlignment.Right)
        End If
        ' The Balance Difference column always comes last and holds the signed closing balance.
        MastList.Columns.Add("Balance Difference ", 200, HorizontalAlignment.Right)

        Call ReportRangeColumnCenter(MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Called after every column has been added, so the visibility rules for this report key
        ' can reach all of them.
        Call SetColumnVisibilty("ClosingTrialAlphabetical", MastList)

        ' The array has 13 slots and the widest row uses 9 (indexes 0 to 8). Only slots 0 to 9 are
        ' cleared for each row.
        Dim TempArr(12) As String
        Dim TempLViewItem As ListViewItem
        Dim MastFetchRst As Recordset
        Dim MastFetchQuery As String
        Dim PassString As String
        Dim SubGroupName As String
        Dim GrpNms As String
        Dim PureInvCondtn As String
        Dim OpeingBalance As Object
        Dim ClosingBalance As Object

        ' BeginUpdate stops redraws while rows are added; it is matched by EndUpdate both at the
        ' abort check and after the loop.
        MastList.BeginUpdate()
        SubGroupName = ""

        ' For a group selection, the group's codes are fetched once and placed later inside
        ' "parentgrp in (... -1)". The string must be empty or end with a comma for that list to
        ' be valid SQL.
        If ReportFilters(0) = "GROUP" Then
            SubGroupName = getGrpName(ReportFilters(1), False)
        End If

        ColCounter = 0

        ' The header text follows the same five selection modes that choose the WHERE clause
        ' below. Any other value leaves the header unchanged.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "Account: All Accounts"
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Account Name : " & "Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header4.Text = "Account Category : " & ReportFilters(2)
        End If

        ' Dates shown in the header go through convertToOtherCal only when the company date type
        ' matches DateFormatTag; otherwise they are printed as dd-MM-yyyy.
        If Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & convertToOtherCal(CDate(ReportFilters(3))) & " To : " & convertToOtherCal(CDate(ReportFilters(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If
        ' The voucher types in this list are left out of every transaction sum. Sales,
        ' StockJournal and 36 are always excluded. The Open parenthesis is closed further down,
        ' after optional types are appended.
        PureInvCondtn = " and Vchtype not in (" & VoucherPostings.Sales & "," & VoucherPostings.StockJournal & ",36 "
        ' With pure inventory accounting on, only the material issue, receipt or transfer types
        ' whose enable flag is False are excluded. For example, if only the issue flag is enabled,
        ' receipt and transfer are appended and issue is not.
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                PureInvCondtn = PureInvCondtn & "," & InvVoucherPostings.MaterialIssue
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                PureInvCondtn = PureInvCondtn & "," & InvVoucherPostings.MaterialReceipt
            End If
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                PureInvCondtn = PureInvCondtn & "," & InvVoucherPostings.Stock_Transfer
            End If
        Else
            ' With pure inventory accounting off, all three inventory types are always excluded.
            PureInvCondtn = PureInvCondtn & "," & InvVoucherPostings.MaterialIssue & "," & InvVoucherPostings.MaterialReceipt & "," & InvVoucherPostings.Stock_Transfer
        End If
        PureInvCondtn = PureInvCondtn & " ) "

        Dim GatewayStr As String
        Dim SumGtwStr As String
        Dim NegGtwStr As String
        Dim OpenGtwStr As String
        Dim OpenBalSumGtwStr As String
        Dim ExtraGtwStr As String

        ' Each getAcName result is joined straight into an IN list with no separator added. The
        ' code therefore relies on each returned string being empty or ending with a comma.
        GatewayStr = "" & getAcName(122) & ""
        SumGtwStr = "" & getAcName(123) & ""
        NegGtwStr = "" & getAcName(124) & ""
        OpenGtwStr = "" & getAcName(126) & ""
        OpenBalSumGtwStr = "" & getAcName(125) & ""
        ExtraGtwStr = "" & getAcName(127) & ""
        GrpNms = "" & getAcName(115) & ""
        PassString = "" & getAcName(108) & ""

        ' FirstGroupString joins all eight lists and ends with -1, so it is still a valid list
        ' when every part is empty. The first query branch uses it as NOT IN, which keeps out any
        ' account that a later branch selects.
        Dim FirstGroupString As String
        FirstGroupString = ""
        FirstGroupString = FirstGroupString & "" & GatewayStr & ""
        FirstGroupString = FirstGroupString & "" & SumGtwStr & ""
        FirstGroupString = FirstGroupString & "" & NegGtwStr & ""
        FirstGroupString = FirstGroupString & "" & OpenGtwStr & ""
        FirstGroupString = FirstGroupString & "" & OpenBalSumGtwStr & ""
        FirstGroupString = FirstGroupString & "" & ExtraGtwStr & ""
        FirstGroupString = FirstGroupString & "" & GrpNms & ""
        FirstGroupString = FirstGroupString & "" & PassString & "-1"

        ' SecondGroupString holds only the six gateway lists, without GrpNms or PassString. Those
        ' two lists get their own branches further down.
        Dim SecondGroupString As String
        SecondGroupString = ""
        SecondGroupString = SecondGroupString & "" & GatewayStr & ""
        SecondGroupString = SecondGroupString & "" & SumGtwStr & ""
        SecondGroupString = SecondGroupString & "" & NegGtwStr & ""
        SecondGroupString = SecondGroupString & "" & OpenGtwStr & ""
        SecondGroupString = SecondGroupString & "" & OpenBalSumGtwStr & ""
        SecondGroupString = SecondGroupString & "" & ExtraGtwStr & ""
        SecondGroupString = SecondGroupString & "-1"

        ' Every branch returns the same columns (opening, bal, debit, credit, code, partname,
        ' parentgrp). That lets them be combined with UNION ALL and sorted as one set.
        MastFetchQuery = " select * from (select v12 as opening "

        ' In the first branch, bal sums every transaction of the account dated before the from
        ' date, with no lower limit. opening is the account's own v12 value.
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  and trantype = 0"
        MastFetchQuery = MastFetchQuery & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & "  group by  t1.mastercode1) as bal "

        ' The debit column sums only negative v8 values and the credit column only positive ones.
        ' Debits therefore arrive negative and are flipped for display further down.
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 < 0 and t.mastercode1=master1.code   and trantype = 0"
        ' In "Opening Balance" mode, debit and credit cover every transaction before the to date
        ' rather than the from-to window, and both limits are strict. In other modes both ends of
        ' the window are inclusive.
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "  "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1) as debit "
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 > 0 and t.mastercode1=master1.code   and trantype = 0"
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "   "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1 ) as credit "


        ' ReportFilters(5) is placed into the SQL as an expression, and the outer query sorts by
        ' it. parentgrp is replaced by the parent's name through a correlated subquery.
        MastFetchQuery = MastFetchQuery & " ,code," & ReportFilters(5) & " as partname,(select name from master1 as m where m.code=master1.parentgrp) as parentgrp"
        MastFetchQuery = MastFetchQuery & "  from master1   "

        ' ReportFilters(0) is expected to be one of the five modes handled here. Each mode opens
        ' the WHERE clause that the later " and ..." conditions extend.
        If ReportFilters(0) = "ALL" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  "
        ElseIf ReportFilters(0) = "ONE" Then
            ' The single account matches on either name or alias. Doubling single quotes keeps
            ' names that contain an apostrophe valid inside the literal.
            MastFetchQuery = MastFetchQuery & " where mastertype=2 and code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            ' The "-1" closes SubGroupName, so an empty group list becomes "in ( -1 )" instead of
            ' a syntax error.
            MastFetchQuery = MastFetchQuery & "  where mastertype=2 and code in (select code from master1 where mastertype=2 and parentgrp in (" & SubGroupName & " -1 ) )  "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' TempSelectedAccount is a list of codes built outside this routine; the
            ' SelectedMaster parameter is not read here.
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (" & TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            ' The category name is turned into a code through MasterName2Code with type 101. Only
            ' accounts linked to that code in mastercategory are kept.
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") "
        End If
        ' Accounts under group 117 are left out only when the CreditBalUnderCrGrp setting is on
        ' and filter 9 is not "Y". In every other case, no condition is added.
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(9) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(117)"
            End If
        End If
        ' Group 116 follows the same rule, using the DebitBalUnderDrGrp setting and filter 10.
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(10) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(116)"
            End If
        End If
        MastFetchQuery = MastFetchQuery & " and parentgrp not in (" & FirstGroupString & ") "

        ' The second branch selects the gateway groups. Its bal only counts transactions dated
        ' after the day before Comp_BooksFrom_Roman, so the earlier balance starts at the
        ' books-from date instead of having no lower limit.
        MastFetchQuery = MastFetchQuery & " union all select v12 as opening "
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code   and trantype = 0"
        MastFetchQuery = MastFetchQuery & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, Comp_BooksFrom_Roman), 0, False)
        MastFetchQuery = MastFetchQuery & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & "  group by  t1.mastercode1) as bal "

        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 < 0 and t.mastercode1=master1.code   and trantype = 0"
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "  "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1) as debit "
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 > 0 and t.mastercode1=master1.code   and trantype = 0"
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "   "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1 ) as credit "

        MastFetchQuery = MastFetchQuery & " ,code," & ReportFilters(5) & " as partname,(select name from master1 as m where m.code=master1.parentgrp) as parentgrp"
        MastFetchQuery = MastFetchQuery & "  from master1   "

        If ReportFilters(0) = "ALL" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  "
        ElseIf ReportFilters(0) = "ONE" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2 and code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            MastFetchQuery = MastFetchQuery & "  where mastertype=2 and code in (select code from master1 where mastertype=2 and parentgrp in (" & SubGroupName & " -1 ) )  "
        ElseIf ReportFilters(0) = "SELECTED" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (" & TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") "
        End If
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(9) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(117)"
            End If
        End If
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(10) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(116)"
            End If
        End If
        ' Only this condition separates the second branch from the first: IN on the gateway lists
        ' instead of NOT IN on all eight lists.
        MastFetchQuery = MastFetchQuery & " and parentgrp  in (" & SecondGroupString & ") "

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''PASS THROUGH'''''''''''''''''''''''''''''
        MastFetchQuery = MastFetchQuery & " union all select v12 as opening "
        ' The PassString branch uses the same books-from lower limit for bal and the same debit
        ' and credit windows as the gateway branch.
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code   and trantype = 0"
        MastFetchQuery = MastFetchQuery & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, Comp_BooksFrom_Roman), 0, False)
        MastFetchQuery = MastFetchQuery & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & "  group by  t1.mastercode1) as bal "
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 < 0 and t.mastercode1=master1.code   and trantype = 0"
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "  "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1) as debit "
        MastFetchQuery = MastFetchQuery & ", (select sum(v8) from tran2 as t  where "
        MastFetchQuery = MastFetchQuery & " t.v8 > 0 and t.mastercode1=master1.code   and trantype = 0"
        If ReportFilters(11) = "Opening Balance" Then
            MastFetchQuery = MastFetchQuery & " and t.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & "   "
        Else
            MastFetchQuery = MastFetchQuery & " and t.dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False)
            MastFetchQuery = MastFetchQuery & "  and t.dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(4)), 0, False) & " "
        End If
        MastFetchQuery = MastFetchQuery & " " & PureInvCondtn & " group by  t.mastercode1 ) as credit "


        MastFetchQuery = MastFetchQuery & " ,code," & ReportFilters(5) & " as partname,(select name from master1 as m where m.code=master1.parentgrp) as parentgrp"
        MastFetchQuery = MastFetchQuery & "  from master1   "

        If ReportFilters(0) = "ALL" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  "
        ElseIf ReportFilters(0) = "ONE" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2 and code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            MastFetchQuery = MastFetchQuery & "  where mastertype=2 and code in (select code from master1 where mastertype=2 and parentgrp in (" & SubGroupName & " -1 ) )  "
        ElseIf ReportFilters(0) = "SELECTED" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (" & TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") "
        End If
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(9) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(117)"
            End If
        End If
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(10) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(116)"
            End If
        End If
        ' As with the other lists, the trailing -1 keeps the IN list valid when PassString is
        ' empty.
        MastFetchQuery = MastFetchQuery & " and parentgrp  in (" & PassString & "-1) "

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''Closing Stock'''''''''''''''''''''''''''''
        MastFetchQuery = MastFetchQuery & " union all select  "
        ' Accounts in GrpNms get their v12 opening only when getFinFromDt() returns the books-from
        ' date as a dd-MM-yyyy string; otherwise their opening is 0. This is a string comparison,
        ' so both sides must use the same format.
        If getFinFromDt() = Format(Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
            MastFetchQuery = MastFetchQuery & "  v12 as opening "
        Else
            MastFetchQuery = MastFetchQuery & " 0 as opening "
        End If
        ' For these accounts, bal is the amount of the most recent ClosingStockValuenew row for
        ' the account dated before the books-from date. If no such row exists, bal is NULL and is
        ' treated as 0 below.
        MastFetchQuery = MastFetchQuery & " ,(select top 1 amount from ClosingStockValuenew  where "
        MastFetchQuery = MastFetchQuery & "  dated < " & SqlFormatter.FormatDateLiteral(Comp_BooksFrom_Roman, 0, False) & "   "
        MastFetchQuery = MastFetchQuery & " and mastercode=master1.code  order by dated desc) as bal "
        ' Debit and credit are fixed at 0 here, so the closing balance of these accounts is just
        ' opening plus bal.
        MastFetchQuery = MastFetchQuery & ", 0 as debit "
        MastFetchQuery = MastFetchQuery & ", 0 as credit "
        MastFetchQuery = MastFetchQuery & " ,code," & ReportFilters(5) & " as partname,(select name from master1 as m where m.code=master1.parentgrp) as parentgrp"
        MastFetchQuery = MastFetchQuery & "  from master1   "
        If ReportFilters(0) = "ALL" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  "
        ElseIf ReportFilters(0) = "ONE" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2 and code in (select code from master1 where mastertype=2 and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "')) "
        ElseIf ReportFilters(0) = "GROUP" Then
            MastFetchQuery = MastFetchQuery & "  where mastertype=2 and code in (select code from master1 where mastertype=2 and parentgrp in (" & SubGroupName & " -1 ) )  "
        ElseIf ReportFilters(0) = "SELECTED" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (" & TempSelectedAccount & ") "
        ElseIf ReportFilters(0) = "CATEGORY" Then
            MastFetchQuery = MastFetchQuery & " where mastertype=2  and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(CStr(ReportFilters(2)), 101, 0) & ") "
        End If
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(9) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(117)"
            End If
        End If
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(10) = "Y" Then
                MastFetchQuery = MastFetchQuery & ""
            Else
                MastFetchQuery = MastFetchQuery & " and parentgrp not in(116)"
            End If
        End If
        ' This is the last branch; the closing parenthesis and the alias v follow, so the whole
        ' union can be sorted by partname.
        MastFetchQuery = MastFetchQuery & " and parentgrp  in (" & GrpNms & "-1) "

        MastFetchQuery = MastFetchQuery & " ) as v  order by  partname  "

        MastFetchRst = New ADODB.Recordset
        ' The recordset comes from the shared query executor. Its RecordCount is used below as the
        ' denominator for the progress bar.
        MastFetchRst = AppGlobals.QueryExecutor.RunSqlQueryReturn(MastFetchQuery, 1)
        ' The counter starts at 1 and goes up after it is used, so the last row sets the bar to
        ' 100.
        ProgressCounter = 1

        While Not MastFetchRst.EOF
            ' The loop stops on any row where reportAbort is True. The early guard and the end of
            ' this routine both set it to True, so it must be False on entry for any row to be
            ' read.
            If reportAbort Then MastList.EndUpdate() : Exit Sub
            ' The percentage is rounded by CInt. For 250 records, row 1 gives 0.4, which rounds to
            ' 0, and row 125 gives 50.
            PrgressBar.Value = CInt(ProgressCounter / MastFetchRst.RecordCount * 100)
            ProgressCounter += 1

            ' Cells are cleared for each row because split Dr/Cr columns fill only one side.
            ' Without this, the unused side would keep the previous account's amount.
            TempArr(0) = ""
            TempArr(1) = ""
            TempArr(2) = ""
            TempArr(3) = ""
            TempArr(4) = ""
            TempArr(5) = ""
            TempArr(6) = ""
            TempArr(7) = ""
            TempArr(8) = ""
            TempArr(9) = ""

            Dim DrTem As Object
            Dim CrTem As Object
            Dim BalTem As Object
            ' A NULL sum means the account had no qualifying transactions, and it is treated as 0.
            ' Non-NULL sums are rounded to the currency's decimal places before any arithmetic.
            If Not IsDBNull(MastFetchRst.Fields("debit").Value) Then
                DrTem = NumberToWords.FormatAmount(MastFetchRst.Fields("debit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                DrTem = 0
            End If
            If Not IsDBNull(MastFetchRst.Fields("credit").Value) Then
                CrTem = NumberToWords.FormatAmount(MastFetchRst.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                CrTem = 0
            End If
            If Not IsDBNull(MastFetchRst.Fields("bal").Value) Then
                BalTem = NumberToWords.FormatAmount(MastFetchRst.Fields("bal").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                BalTem = 0
            End If
            ' The opening shown is the earlier-transactions figure plus v12. For example, v12 of
            ' -1000 plus a bal of 200 gives -800.
            OpeingBalance = BalTem + MastFetchRst.Fields("opening").Value
            ' Debit is already negative, so all three terms are added together. For example, an
            ' opening of -800, debit of -400 and credit of 150 gives a closing balance of -1050.
            ClosingBalance = OpeingBalance + CrTem + DrTem
            ' When filter 12 is "N", a row whose closing balance formats to 0 at two decimals is
            ' skipped. That happens before any cell or footer total is touched.
            If (ReportFilters(12) = "N" And NumberToWords.FormatAmount(ClosingBalance, 2) = 0) Then
            Else

                ' The three row modes differ only in which rows pass. "ALL" keeps every row that
                ' got past the zero check. The filling code is then the same in each mode.
                If ReportFilters(6) = "ALL" Then
                    TempArr(0) = MastFetchRst.Fields("partname").Value
                    ' ColCounter walks the columns in the order they were added, starting at 1 and
                    ' moving past the optional parent group cell.
                    ColCounter = 1

                    If ReportFilters(8) = "Y" Then
                        TempArr(ColCounter) = MastFetchRst.Fields("parentgrp").Value
                        ColCounter = ColCounter + 1
                    End If

                    ' In split mode, negative values go to the Dr column at ColCounter and
                    ' positive values to the Cr column at ColCounter+1. Either way, ColCounter
                    ' moves by one, so it then points at the Cr opening column.
                    If ReportFilters(7) = "Y" Then
                        ' An opening of -800 shows as 800 under Opening Bal(Dr), and the same 800
                        ' is added to that column's footer total. A zero opening leaves both cells
                        ' blank.
                        If OpeingBalance < 0 Then
                            TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot is seeded with 0 before the first addition. Each
                            ' total is kept as a formatted string and converted back with CDbl on
                            ' every update.
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        ElseIf OpeingBalance > 0 Then
                            TempArr(ColCounter + 1) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                            Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        Else
                            ColCounter = ColCounter + 1
                        End If
                    Else
                        ' In single-column mode, the opening is shown with its sign, and
                        ' ColCounter moves straight on to the Debit column.
                        TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCounter = ColCounter + 1
                    End If

                    ' In split mode, ColCounter still points at the Cr opening column, so Debit is
                    ' written one further along. Adding 2 then lands on the Credit column. For
                    ' example, with no parent column, Debit goes to index 3 and Credit to index 4.
                    If ReportFilters(7) = "Y" Then
                        ' Debit sums are negative, so multiplying by -1 shows them as positive. A
                        ' debit of -400 appears as 400 and adds 400 to the footer.
                        TempArr(ColCounter + 1) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                        Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCounter = ColCounter + 2
                    Else
                        TempArr(ColCounter) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCounter = ColCounter + 1
                    End If
                    ' Credit sums are already positive and are shown and totaled as they are.
                    TempArr(ColCounter) = NumberToWords.FormatAmount(CrTem, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(CrTem), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ColCounter = ColCounter + 1

                    ' Closing balances are split the same way as the opening, with negatives under
                    ' Dr and positives under Cr. A closing of -1050 shows 1050 under Closing
                    ' Bal(Dr).
                    If ReportFilters(7) = "Y" Then
                        If ClosingBalance < 0 Then
                            TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        ElseIf ClosingBalance > 0 Then
                            TempArr(ColCounter + 1) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                            Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        Else
                            ColCounter = ColCounter + 1
                        End If
                    Else
                        ' In single-column mode, ColCounter is not advanced after the closing
                        ' cell; the step that follows moves it to Balance Difference.
                        TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    ' ColCounter sits on the last closing column, so one more step is the Balance
                    ' Difference column, which takes the signed closing balance.
                    ColCounter = ColCounter + 1
                    TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                    Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                    ' Called once the row's cells are filled and before the ListViewItem is built,
                    ' so the item is created from TempArr as it stands after this call.
                    Call DrillDown_Field_Removal(MastList, TempArr, 0, 1, 1, 1, MastFetchRst.Fields("code").Value)

                    ' The item is built from all 13 array slots. Slots beyond the column count are
                    ' simply not shown as columns.
                    TempLViewItem = New ListViewItem(TempArr)

                    ' The tag is a semicolon-separated drill-down request that starts with
                    ' "Rep5026". It carries the account name looked up from its code, two dates,
                    ' the partname expression and filter 9.
                    If ReportFilters(11) = "Opening Balance" Then
                        ' In "Opening Balance" mode, both dates in the tag are moved back one day.
                        ' A range ending on day D is therefore passed on as ending on D minus one.
                        TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))), "dd-MM-yyyy") & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))), "dd-MM-yyyy") & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N;"
                    Else
                        TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N;"
                    End If
                    ' Items are added while updates are paused, so the list only redraws at
                    ' EndUpdate.
                    MastList.Items.Add(TempLViewItem)
                ElseIf ReportFilters(6) = "MOVED ONLY" Then
                    ' "MOVED ONLY" keeps an account only if its debit or credit sum is non-NULL,
                    ' meaning it had at least one qualifying transaction in the period. A zero sum
                    ' from transactions that cancel out still counts as movement.
                    If IsDBNull(MastFetchRst.Fields("debit").Value) = False Or IsDBNull(MastFetchRst.Fields("credit").Value) = False Then

                        TempArr(0) = MastFetchRst.Fields("partname").Value
                        ColCounter = 1

                        If ReportFilters(8) = "Y" Then
                            TempArr(ColCounter) = MastFetchRst.Fields("parentgrp").Value
                            ColCounter = ColCounter + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If OpeingBalance < 0 Then
                                TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                                Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            ElseIf OpeingBalance > 0 Then
                                TempArr(ColCounter + 1) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                                Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            Else
                                ColCounter = ColCounter + 1
                            End If
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            ' Apart from the row test, this block repeats the "ALL" layout and the
                            ' same footer updates, so any column change must be made in all three
                            ' branches.
                            TempArr(ColCounter + 1) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                            Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 2
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        End If
                        TempArr(ColCounter) = NumberToWords.FormatAmount(CrTem, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(CrTem), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCounter = ColCounter + 1

                        If ReportFilters(7) = "Y" Then
                            If ClosingBalance < 0 Then
                                TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                                Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            ElseIf ClosingBalance > 0 Then
                                TempArr(ColCounter + 1) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                                Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            Else
                                ColCounter = ColCounter + 1
                            End If
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ColCounter = ColCounter + 1
                        TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                        Call DrillDown_Field_Removal(MastList, TempArr, 0, 1, 1, 1, MastFetchRst.Fields("code").Value)

                        TempLViewItem = New ListViewItem(TempArr)

                        If ReportFilters(11) = "Opening Balance" Then
                            TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))), "dd-MM-yyyy") & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))), "dd-MM-yyyy") & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        Else
                            TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(TempLViewItem)
                    End If

                ElseIf ReportFilters(6) = "MOVED/CLOSING BAL" Then
                    ' "MOVED/CLOSING BAL" tests the raw v12 opening rather than the combined
                    ' opening balance. An account whose only earlier figure comes from bal still
                    ' passes if its closing balance is non-zero.
                    If MastFetchRst.Fields("opening").Value <> 0 Or ClosingBalance <> 0 Then

                        TempArr(0) = MastFetchRst.Fields("partname").Value
                        ColCounter = 1

                        If ReportFilters(8) = "Y" Then
                            TempArr(ColCounter) = MastFetchRst.Fields("parentgrp").Value
                            ColCounter = ColCounter + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            If OpeingBalance < 0 Then
                                TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                                Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            ElseIf OpeingBalance > 0 Then
                                TempArr(ColCounter + 1) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                                Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            Else
                                ColCounter = ColCounter + 1
                            End If
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(OpeingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(OpeingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        End If

                        If ReportFilters(7) = "Y" Then
                            TempArr(ColCounter + 1) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                            Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 2
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(DrTem * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(DrTem * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            ColCounter = ColCounter + 1
                        End If
                        TempArr(ColCounter) = NumberToWords.FormatAmount(CrTem, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(CrTem), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        ColCounter = ColCounter + 1

                        If ReportFilters(7) = "Y" Then
                            If ClosingBalance < 0 Then
                                TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                                Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            ElseIf ClosingBalance > 0 Then
                                TempArr(ColCounter + 1) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(ColCounter + 1))) = 0 Then Throw_Total_Footer(ColCounter + 1) = 0
                                Throw_Total_Footer(ColCounter + 1) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter + 1)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                                ColCounter = ColCounter + 1
                            Else
                                ColCounter = ColCounter + 1
                            End If
                        Else
                            TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                            Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        End If

                        ColCounter = ColCounter + 1
                        TempArr(ColCounter) = NumberToWords.FormatAmount(ClosingBalance, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(ColCounter))) = 0 Then Throw_Total_Footer(ColCounter) = 0
                        Throw_Total_Footer(ColCounter) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(ColCounter)) + CDbl(ClosingBalance), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

                        ' Drill-down handling and the tag follow the same pattern as the other two
                        ' modes.
                        Call DrillDown_Field_Removal(MastList, TempArr, 0, 1, 1, 1, MastFetchRst.Fields("code").Value)
                        TempLViewItem = New ListViewItem(TempArr)

                        If ReportFilters(11) = "Opening Balance" Then
                            TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(3))), "dd-MM-yyyy") & ";" & Format(DateAdd(DateInterval.Day, -1, CDate(ReportFilters(4))), "dd-MM-yyyy") & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        Else
                            TempLViewItem.Tag = "Rep5026;" & AppGlobals.MasterData.MasterCode2Name(MastFetchRst.Fields("code").Value) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(9) & ";All Entries;" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(TempLViewItem)
                    End If
                End If
            End If
            ' MoveNext is reached for every row, including skipped ones, so the loop always
            ' advances.
            MastFetchRst.MoveNext()
        End While
        ' EndUpdate is called here when the loop runs to the end, and at the abort check above.
        MastList.EndUpdate()

        ' The flags are set to True when the run finishes. A later call therefore needs
        ' reportAbort cleared before its loop will read any rows.
        tmpentercnt = True
        reportAbort = True
        PrgressBar.Visible = False
        ' Yields to the message loop so the hidden progress bar and the finished list repaint
        ' before the routine returns.
        Application.DoEvents()
    End Sub


End Class
