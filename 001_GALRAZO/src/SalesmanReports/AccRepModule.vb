' Builds a monthly ledger summary in a ListView: for each account in scope it lists each month of
' the chosen range with opening, debit, credit and closing balance. Report options arrive in
' ReportFilters: index 0 is the scope (ONE, GROUP, SELECTED, ALL or CATEGORY), 1 the group, 2 the
' account, and 3 and 4 the from and to dates. Shared settings come from ReportState,
' InventorySettings and DefaultInfoSettings. Balances come from master1 and tran2 queries through
' QueryExecutor. A month's opening is the sum of earlier entries, or the previous month's closing
' when the month has no entries. Debit and credit totals build up in Throw_Total_Footer by column
' index, and scope ONE also fills the opening and closing labels.
Imports GALRAZO

    Partial Public Class AccRepModule


        ''' <summary>
        ''' The routine fills the passed controls and arrays in place. Throw_Total_Footer is read as
        ''' running column totals and replaced at the end, and ReportReload is a flag that persists
        ''' across calls and works with the Refresh check box.
        ''' </summary>
        Public Sub loadMonthlysummary(ByRef LableHading As Label, ByRef Label11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
            Dim AllFilters() As Object
            Dim SingleMultiFilter() As Object
            Dim ArrForEachAccount() As String
            Dim TmpBillAdjusted As Double
            Dim TmpQuery As String
            Dim TmpDtmApplyFromFilter As String
            Dim TmpDtmApplyToFilter As String
            Dim TmpFromToFilter As String
            Dim TmpFromDtMastery As Date
            Dim TmpWhereDtMastery As Date
            Dim TmpWheredtwiseDmastery As Double
            Dim TmpAccount As String
            Dim TmpItem As ListViewItem

            Dim NoDecPlaces As Integer
            Dim TmpMonthArr() As Integer
            Dim TmpMonthNames() As String
            Dim RowCounter As Integer

            Dim TmpOpening As Double
            Dim TmpMasterOpening As Double      '//SELECT V12 FROM MASTER1 WHERE CODE = account code
            Dim TmpFromMonth As Integer
            Dim TmpToMonth As Integer
            Dim TmpLoopMth As Integer
            Dim TmpRunningBal As Double     '//Variable for storing running bal later on for next month OPbal
            Dim TmpCrAmt As Double
            Dim TmpMterTotDrbeg As Double
            Dim RowCount As Integer
            Dim TmpMterTotCrbeg As Double
            Dim TmpDebitAmount As Double
            Dim TmpCreditAmount As Double
            Dim TmpQOpening As Double
            Dim TmpQryCloseAmt As Double
            Dim TmpOldClBal As Double
            Dim tmpdtbooks As Date

            Dim TmpQueryWhere As String
            Dim SingleOrMultiGrp As Double
            Dim SingleOrMultiSel As Double
            Dim TmpPrevOpening As Double
            Dim TmpPrevDebit As Double
            Dim TmpPrevCredit As Long
            Dim RsFORMatst2 As ADODB.Recordset
            Dim RsFORMAST1 As ADODB.Recordset

            Dim TmpQueryWhere1 As String
            Dim TmpSubQuery As String

            Dim RSFORMain As ADODB.Recordset
            Dim RSFORMAIN1 As ADODB.Recordset

            ' When Refresh is checked and ReportReload is already True, nothing is rebuilt. The
            ' routine sets the same completion flags as the normal end, hides the progress bar and
            ' returns, leaving the list as it was.
            If RefreshReport.Checked = True And ReportReload = True Then       '//This flag is Used For Refreshing the Query
                ReportState.tmpentercnt = True
                ReportState.reportAbort = True
                PrgressBar.Visible = False
                Application.DoEvents()
                Exit Sub
            Else
                ' Setting the flag here makes the next call with Refresh checked take the early
                ' exit above.
                ReportReload = True         '//If Refresh button is not pressed (New Report Called) set this Flag to TRUE
            End If

            LableHading.Text = "Monthly Summary"
            ' Items and columns are both cleared because the column set depends on the scope and
            ' is rebuilt below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            Call ClearHeaderFooterLables(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)


            ' TmpQuery holds an optional seriescode restriction from the branch selection. With
            ' branch ALL it stays empty, and it is spliced only into the first branch of the
            ' opening query.
            TmpQuery = ""
            If ReportState.ReportBranchName <> "ALL" Then
                If ReportState.ReportBranchGroup = "ONE" Then
                    TmpQuery = TmpQuery & " and seriescode in (" & BranchMultiSelect(ReportState.ReportBranchName, False) & " ) "
                ElseIf ReportState.ReportBranchGroup = "GROUP" Then
                    '//if it contains more than one branch name then this would be used
                    TmpQuery = TmpQuery & " and seriescode in (" & BranchMultiSelect(ReportState.ReportBranchName, True) & " ) "
                End If
            End If

            ReDim AllFilters(12)
            ReDim SingleMultiFilter(12)


            tmpdtbooks = ReportState.Comp_BooksFrom

            Dim TmpDateFilterDtMaster As String
            Dim TmpDateFilterDtMasterFrom As String
            Dim TmpDateFilterDtMasterTo As String

            Dim TmpDateFilterdtwisemasterFrom As String
            Dim TmpDateFilterdtwisemasterTo As String
            TmpDateFilterDtMaster = ""

            ' The date-range strings depend on the company's date type. With DateFormatTag and
            ' Acc_Model the dates are wrapped in # literals, otherwise in quotes. Other date types
            ' use GetDateRangeFilter and the text converters.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                If ActiveModel = "Acc_Model" Then
                    TmpDateFilterDtMasterFrom = "dated >= #" & ConvertOpposte_CharToDate_DDMMYY(ReportFilters(3)) & "# "
                    TmpDateFilterDtMasterTo = "dated <= #" & ConvertOpposte_CharToDateOther(ReportFilters(4)) & "# "
                Else
                    TmpDateFilterDtMasterFrom = "dated >= '" & ConvertOpposte_CharToDate_DDMMYY(ReportFilters(3)) & "' "
                    TmpDateFilterDtMasterTo = "dated <= '" & ConvertOpposte_CharToDateOther(ReportFilters(4)) & "' "
                End If

                TmpDateFilterDtMaster = TmpDateFilterDtMasterFrom & " and " & TmpDateFilterDtMasterTo
            Else
                TmpDateFilterDtMaster = GetDateRangeFilter(ReportFilters(3), ReportFilters(4))
                TmpDateFilterDtMasterFrom = "dated >= " & ConvertCharToDate_FromText(ReportFilters(3)) & ""
                TmpDateFilterDtMasterTo = "dated <= " & ConvertCharToDate_ToText(ReportFilters(4)) & ""
            End If

            ' With scope ONE the columns are Month, Debit, Credit and Balance at indices 0 to 3.
            ' Otherwise they are Account, Month, Op. Bal., Debit, Credit and Balance at 0 to 5.
            ' The row arrays and Throw_Total_Footer below are indexed to match this layout.
            If ReportFilters(0) <> "ONE" Then
                MastList.Columns.Add("Account", 330, HorizontalAlignment.Left)
            End If

            MastList.Columns.Add("Month", 170, HorizontalAlignment.Left)

            If ReportFilters(0) <> "ONE" Then
                MastList.Columns.Add("Op. Bal.", 150, HorizontalAlignment.Right)
            End If

            MastList.Columns.Add("Debit", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            Call CFOpenRecordReportColumns("Monthlysummary", MastList)

            ' Twenty-one slots are allocated, but only slots 0 to 6 are reset and filled per row,
            ' since the widest layout has six columns.
            ReDim ArrForEachAccount(20)
            TmpItem = New ListViewItem

            ' The two vchtype exclusion lists differ only in 39, which is also excluded when the
            ' job-work transfer quantity setting is off.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                TmpFromToFilter = "vchtype not in(26,27,30,31,32,36)"
            Else
                TmpFromToFilter = "vchtype not in(26,27,30,31,32,39,36)"
            End If

            RowCounter = 0      '//Month Row Counter (1 to 12)

            RowCount = 0        '//Variable for alternate color

            ReDim TmpMonthNames(12)

            ' TmpFromDtMastery is the report start date and TmpWhereDtMastery is the report end
            ' date moved back one day. The start bounds the opening query, and both dates go into
            ' the tags of account-level rows.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                TmpFromDtMastery = DateAdd(DateInterval.Day, 0, ConvertOpposte_CharToDate_DDMMYY(ReportFilters(3)))
                TmpWhereDtMastery = DateAdd(DateInterval.Day, -1, ConvertOpposte_CharToDateOther(ReportFilters(4)))
            Else
                TmpFromDtMastery = DateAdd(DateInterval.Day, 0, CDate(ConvertCharToDate_FromText(ReportFilters(3))))
                TmpWhereDtMastery = DateAdd(DateInterval.Day, -1, CDate(ConvertCharToDate_ToText(ReportFilters(4))))

            End If

            TmpSubQuery = ""

            ' TmpSubQuery is the t1-qualified exclusion used inside the opening query. It also
            ' excludes 12 and 13, and it follows the same rule for 39 as TmpFromToFilter.
            If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                TmpSubQuery = "and t1.vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                TmpSubQuery = "and t1.vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            '//YOU MUST ADD COMMA IN THE FRONT "," OF THE Susmstrings
            Dim TmpSundryCr As String, TmpSundryDr As String
            Dim TmpDirectCR As String, TmpDirectDr As String
            Dim TmpInDirectCR As String, TmpInDirectDr As String
            Dim TmpBalancingGrp As String, TmpOtherGrp As String

            TmpSundryCr = "" & GetGroupCodes(122) & ""
            TmpSundryDr = "" & GetGroupCodes(123) & ""
            TmpDirectCR = "" & GetGroupCodes(124) & ""
            TmpDirectDr = "" & GetGroupCodes(126) & ""
            TmpInDirectCR = "" & GetGroupCodes(125) & ""
            TmpInDirectDr = "" & GetGroupCodes(127) & ""
            TmpBalancingGrp = "" & GetGroupCodes(115) & ""
            TmpOtherGrp = "" & GetGroupCodes(108) & ""

            Dim TmpParentGrp As String
            TmpParentGrp = ""
            ' The trailing -1 closes each code list, so the IN clause is never empty and the last
            ' comma is absorbed. For example, group strings "5," and "9," give "5,9,-1".
            TmpParentGrp = TmpParentGrp & "" & TmpSundryCr & "" & TmpSundryDr & "" & TmpDirectCR & "" & TmpDirectDr & "" & TmpInDirectCR & "" & TmpInDirectDr & "" & TmpBalancingGrp & "" & TmpOtherGrp & "-1"

            Dim TmpBillWiseGrp As String
            TmpBillWiseGrp = ""
            ' This list drops the balancing and other groups, which get their own branches in the
            ' opening query.
            TmpBillWiseGrp = TmpBillWiseGrp & "" & TmpSundryCr & "" & TmpSundryDr & "" & TmpDirectCR & "" & TmpDirectDr & "" & TmpInDirectCR & "" & TmpInDirectDr & "-1"

            RsFORMatst2 = New ADODB.Recordset
            RSFORMain = New ADODB.Recordset

            ' The opening query is a UNION ALL of four branches, all for the account named in
            ' ReportFilters(2). Each branch returns v12 as opening and a tran2 sum or stock amount
            ' as bal, and its parentgrp test decides whether it yields a row. PDC-marked rows are
            ' left out of every tran2 sum.
            TmpQueryWhere1 = " select * from (select v12 as opening "
            TmpQueryWhere1 = TmpQueryWhere1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "

            TmpQueryWhere1 = TmpQueryWhere1 & " and  ( t1.t3 not like  'PDC'  or t1.t3 is null ) " & TmpQuery

            ' For accounts outside every listed group, bal is the net v8 of all entries dated
            ' before the report start.
            TmpQueryWhere1 = TmpQueryWhere1 & " and t1.dated < " & FormatDate(TmpFromDtMastery) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " " & TmpSubQuery & "  group by  t1.mastercode1) as bal "
            TmpQueryWhere1 = TmpQueryWhere1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
            TmpQueryWhere1 = TmpQueryWhere1 & " and parentgrp not in (" & TmpParentGrp & ") "

            TmpQueryWhere1 = TmpQueryWhere1 & " union all select v12 as opening "
            TmpQueryWhere1 = TmpQueryWhere1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            TmpQueryWhere1 = TmpQueryWhere1 & " and  ( t1.t3 not like  'PDC'  or t1.t3 is null ) "

            ' For the bill-wise group list the sum only covers entries from the books start date
            ' up to the report start.
            TmpQueryWhere1 = TmpQueryWhere1 & "and t1.dated >= " & FormatDate(DateAdd(DateInterval.Day, 0, ReportState.Comp_BooksFrom_Roman)) & " and t1.dated < " & FormatDate(TmpFromDtMastery) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " " & TmpSubQuery & "  group by  t1.mastercode1) as bal "


            TmpQueryWhere1 = TmpQueryWhere1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " and parentgrp  in (" & TmpBillWiseGrp & ") "

            TmpQueryWhere1 = TmpQueryWhere1 & " union all select v12 as opening "
            TmpQueryWhere1 = TmpQueryWhere1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            TmpQueryWhere1 = TmpQueryWhere1 & " and  ( t1.t3 not like  'PDC'  or t1.t3 is null ) "
            ' The other-group branch uses the same books-start window as the bill-wise branch.
            TmpQueryWhere1 = TmpQueryWhere1 & "and t1.dated >= " & FormatDate(DateAdd(DateInterval.Day, 0, ReportState.Comp_BooksFrom_Roman)) & " and t1.dated < " & FormatDate(TmpFromDtMastery) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " " & TmpSubQuery & "  group by  t1.mastercode1) as bal "


            TmpQueryWhere1 = TmpQueryWhere1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " and parentgrp  in (" & TmpOtherGrp & "-1) "

            '//For direct/indirect incomes and sales accounts (both self balancing and normal)
            TmpQueryWhere1 = TmpQueryWhere1 & " union all select  "
            ' For the balancing groups, v12 counts only when today is the books start date. Bal is
            ' the latest ClosingStockValuenew amount dated before the books start, picked by top 1
            ' with descending date.
            If GetTodayDate() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                TmpQueryWhere1 = TmpQueryWhere1 & "  v12 as opening "
            Else
                TmpQueryWhere1 = TmpQueryWhere1 & " 0 as opening "
            End If
            TmpQueryWhere1 = TmpQueryWhere1 & " ,(select top 1 amount from ClosingStockValuenew  where "
            TmpQueryWhere1 = TmpQueryWhere1 & "  dated < " & FormatDate(ReportState.Comp_BooksFrom_Roman) & "   "
            TmpQueryWhere1 = TmpQueryWhere1 & " and mastercode=master1.code  order by dated desc) as bal "
            TmpQueryWhere1 = TmpQueryWhere1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            TmpQueryWhere1 = TmpQueryWhere1 & " and parentgrp  in (" & TmpBalancingGrp & "-1) "
            TmpQueryWhere1 = TmpQueryWhere1 & " ) as v  "
            RsFORMatst2 = QueryExecutor.RunSqlQueryReturn(TmpQueryWhere1, 1)

            TmpOpening = 0

            ' Opening and bal from every returned row are added, with NULLs skipped. For example,
            ' opening 1000 and bal -300 give TmpOpening 700. If no branch matches, TmpOpening
            ' stays 0.
            Do While RsFORMatst2.EOF = False
                If IsDBNull(RsFORMatst2.Fields("opening").Value) = False Then
                    TmpOpening = TmpOpening + RsFORMatst2.Fields("opening").Value
                End If
                If IsDBNull(RsFORMatst2.Fields("bal").Value) = False Then
                    TmpOpening = TmpOpening + RsFORMatst2.Fields("bal").Value
                End If
                RsFORMatst2.MoveNext()
            Loop

            TmpCrAmt = 0
            TmpQryCloseAmt = 0

            ' The combined opening is shown only for scope ONE. There it also seeds
            ' TmpQryCloseAmt, so months without entries carry it forward.
            If ReportFilters(0) = "ONE" Then
                Lbl_Header5.Text = "Opening Balance : " & CheckForNegativeBalance(TmpOpening, Label11)
                TmpQryCloseAmt = TmpOpening
            End If

            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"
            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)
            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)
            End If


            NoDecPlaces = 0
            SingleOrMultiGrp = 0
            SingleOrMultiSel = 0
            TmpWheredtwiseDmastery = 0
            TmpPrevOpening = 0
            TmpPrevDebit = 0
            TmpPrevCredit = -9999


            RSFORMAIN1 = New ADODB.Recordset
            RsFORMAST1 = New ADODB.Recordset

            ' The account list is every mastertype 2 record, narrowed by scope: one code, the
            ' children of one group, or the code list in ReportState.TempSelectedAccount. ALL and
            ' CATEGORY add no condition, and rows come back ordered by name.
            TmpQueryWhere = " select code,name,v55 from master1 where mastertype = 2"

            If ReportFilters(0) = "ONE" Then
                TmpQueryWhere = TmpQueryWhere & " and code = " & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""

            ElseIf ReportFilters(0) = "GROUP" Then
                TmpQueryWhere = TmpQueryWhere & " and code in ( select code from master1 where parentgrp = " & MasterData.MasterName2Code(ReportFilters(1), 1, 0) & ")"

            ElseIf ReportFilters(0) = "SELECTED" Then
                TmpQueryWhere = TmpQueryWhere & " and code in (" & ReportState.TempSelectedAccount & ")"
            End If

            TmpQueryWhere = TmpQueryWhere & " order by name"

            RSFORMAIN1 = QueryExecutor.RunSqlQueryReturn(TmpQueryWhere, 1)

            '//Array for Storing the Month Numbers in accounting year order
            TmpMonthArr = New Integer() {4, 5, 6, 7, 8, 9, 10, 11, 12, 1, 2, 3}

            TmpLoopMth = 0
            TmpFromMonth = 0


            TmpToMonth = 12             '//To know the Chosen ToMonth from report filter


            If ReportState.Comp_CompanyDateType = DateFormatTag Then

                ' Month positions are indexes into TmpMonthArr, so April is 0 and March is 11. For
                ' example, a June to December range gives TmpFromMonth 2 and TmpToMonth 8, and the
                ' month loop runs seven times.
                TmpFromMonth = Array.IndexOf(TmpMonthArr, ConvertCharDateToMonth_Numerical_DDMMYY(ReportFilters(3)))
                TmpLoopMth = TmpFromMonth

                TmpToMonth = Array.IndexOf(TmpMonthArr, ConvertCharDateToMonth_Numerical_DDMMYY(ReportFilters(4)))

            Else
                TmpFromMonth = Array.IndexOf(TmpMonthArr, ConvertCharDatToMonth_Numerical_YYYYMMDD(ReportFilters(3)))
                TmpLoopMth = TmpFromMonth
                TmpToMonth = Array.IndexOf(TmpMonthArr, ConvertCharDatToMonth_Numerical_YYYYMMDD(ReportFilters(4)))


            End If

            Dim tmpmasterdtwise As String

            TmpDateFilterdtwisemasterFrom = ""
            TmpDtmApplyFromFilter = ""
            TmpDtmApplyToFilter = ""
            TmpDateFilterdtwisemasterTo = ""
            TmpAccount = ""
            TmpRunningBal = 0
            TmpMterTotDrbeg = 0
            TmpMterTotCrbeg = 0
            TmpQOpening = 0
            TmpDebitAmount = 0
            TmpCreditAmount = 0
            TmpOldClBal = -99999
            TmpMasterOpening = 0
            tmpmasterdtwise = ""
            TmpBillAdjusted = 0


            ' The counter starts at 1 so the bar reads 100 on the last account. BeginUpdate holds
            ' back list repaints until EndUpdate after the loop.
            ProgressCounter = 1
            MastList.BeginUpdate()

            Do While RSFORMAIN1.EOF = False

                ' The abort flag is checked once per account, so an abort takes effect before the
                ' next account's queries run.
                If ReportState.reportAbort = True Then      '// If the report is aborted, exit this sub 
                    Exit Sub
                End If
                PrgressBar.Value = (ProgressCounter / RSFORMAIN1.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                ArrForEachAccount(0) = ""
                ArrForEachAccount(1) = ""
                ArrForEachAccount(2) = ""
                ArrForEachAccount(3) = ""
                ArrForEachAccount(4) = ""
                ArrForEachAccount(5) = ""
                ArrForEachAccount(6) = ""
                ' Per-account totals and balances are reset here. For scopes other than ONE the
                ' closing is reset too, so each account starts from its own figures.
                TmpRunningBal = 0
                TmpDebitAmount = 0
                TmpCreditAmount = 0
                TmpQOpening = 0
                TmpMasterOpening = 0

                If ReportFilters(0) <> "ONE" Then
                    TmpQryCloseAmt = 0
                End If
                ' TmpOldClBal holds the current account's code and is the key for every
                ' per-account query below.
                TmpOldClBal = RSFORMAIN1.Fields("code").Value
                '//This query is for fetching the data of the master1 table (v12 field) only
                RsFORMAST1 = QueryExecutor.RunSqlQueryReturn("SELECT V12 FROM MASTER1 WHERE CODE = " & TmpOldClBal, 1)
                ' TmpMasterOpening is this account's v12, used for the opening when the first
                ' month has no entries.
                If IsDBNull(RsFORMAST1.Fields(0).Value) = False Then
                    TmpMasterOpening = RsFORMAST1.Fields(0).Value
                End If

                If ReportFilters(0) <> "ONE" Then
                    '//For all, group, selected option
                    ArrForEachAccount(0) = RSFORMAIN1.Fields("Name").Value  '//Setting the account name

                    ' This header row holds only the account name, drawn in blue.
                    TmpItem = New ListViewItem(ArrForEachAccount)

                    ' The tag is a semicolon-separated string holding the account name and a date
                    ' range. Here the range is the whole report period, while month rows use the
                    ' same layout with their own month bounds.
                    TmpItem.Tag = "Rep5026;" & RSFORMAIN1.Fields("name").Value & ";" & TmpFromDtMastery & ";" & TmpWhereDtMastery & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                    TmpItem.ForeColor = Color.Blue
                    MastList.Items.Add(TmpItem)
                End If

                TmpLoopMth = TmpFromMonth

                tmpmasterdtwise = ""

                ' For accounts whose v55 is 109, earlier-entry sums are limited to entries from
                ' the books start date onward.
                If RSFORMAIN1.Fields("v55").Value = 109 Then
                    tmpmasterdtwise = " and Dated >= " & FormatDate(ReportState.Comp_BooksFrom_Roman) & " "

                End If

                ' The loop runs from TmpFromMonth to TmpToMonth inclusive and adds one list row
                ' per month.
                Do While TmpLoopMth <> TmpToMonth + 1
                    ArrForEachAccount(0) = ""
                    ArrForEachAccount(1) = ""
                    ArrForEachAccount(2) = ""
                    ArrForEachAccount(3) = ""
                    ArrForEachAccount(4) = ""
                    ArrForEachAccount(5) = ""
                    ArrForEachAccount(6) = ""

                    ' Month bounds come from the month number through DtmToCharMonthfiltr and the
                    ' same converters used for the report range. The day offsets differ by date
                    ' type, and in the second branch the end is moved back one day, as with
                    ' TmpWhereDtMastery.
                    If ReportState.Comp_CompanyDateType = DateFormatTag Then        '//CHANGED AS PER DATE TYPE COMPANY HAS CHOSEN
                        TmpDtmApplyFromFilter = DateAdd(DateInterval.Day, 1, ConvertOpposte_CharToDate_DDMMYY(DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth))))
                        TmpDtmApplyToFilter = DateAdd(DateInterval.Day, 0, ConvertOpposte_CharToDateOther(DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth))))
                    Else
                        TmpDtmApplyFromFilter = DateAdd(DateInterval.Day, 0, CDate(ConvertCharToDate_FromText(DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth), False))))
                        TmpDtmApplyToFilter = DateAdd(DateInterval.Day, -1, CDate(ConvertCharToDate_ToText(DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth), False))))
                    End If

                    TmpDateFilterdtwisemasterFrom = " and dated >= " & FormatDate(CDate(TmpDtmApplyFromFilter)) & " "
                    TmpDateFilterdtwisemasterTo = " and dated <= " & FormatDate(CDate(TmpDtmApplyToFilter)) & " "

                    ' NoDecPlaces is the column cursor for this row. It starts at 0 for ONE and at
                    ' 1 otherwise, which leaves the Account cell empty, and it moves forward as
                    ' each cell is filled.
                    If ReportFilters(0) = "ONE" Then
                        NoDecPlaces = 0
                    Else
                        NoDecPlaces = 1
                    End If

                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        ArrForEachAccount(NoDecPlaces) = DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth))
                        NoDecPlaces = NoDecPlaces + 1
                    Else    '//For Dtmo Model to show like jan,feb,mar
                        ArrForEachAccount(NoDecPlaces) = DtmToCharMonthfiltr(GetMonthFromArray(TmpMonthArr, TmpLoopMth), False)
                        NoDecPlaces = NoDecPlaces + 1
                    End If

                    TmpMterTotDrbeg = 0
                    TmpMterTotCrbeg = 0
                    TmpQOpening = 0

                    ' This query returns, for this account and month, dr1 and cr1, cl as the net
                    ' v8, opn2 as master v12, and opn as the net v8 before the month start. Each
                    ' inner row splits v8 by sign: a negative v8 becomes a debit of its absolute
                    ' value and a positive v8 a credit. Grouping on mastercode1, v8, vchcode and
                    ' srno folds identical rows into one.
                    TmpQueryWhere = " select sum(dr) as dr1,sum(cr) as cr1,Mastercode1, sum(cl1)  as cl ,(select v12 from master1 where code = " & TmpOldClBal & " )   as opn2  "
                    TmpQueryWhere = TmpQueryWhere & "      ,(select sum(v8)  from tran2 where trantype = 0  and  Mastercode1 =  " & TmpOldClBal & " " & tmpmasterdtwise & "  and dated <  " & FormatDate(CDate(TmpDtmApplyFromFilter)) & "  and  (  t3 not like  'PDC'  or  t3 is null ) ) as opn "

                    TmpQueryWhere = TmpQueryWhere & " from  (select   "
                    TmpQueryWhere = TmpQueryWhere & "  iif(v8 < 0 ,v8* -1,0) as dr,iif(v8 > 0 ,v8,0) as cr,v8 as cl1,mastercode1"

                    TmpQueryWhere = TmpQueryWhere & "  from tran2  where trantype = 0 " & TmpDateFilterdtwisemasterFrom & TmpDateFilterdtwisemasterTo & " "
                    TmpQueryWhere = TmpQueryWhere & "  and mastercode1 = " & TmpOldClBal
                    TmpQueryWhere = TmpQueryWhere & "  and  (  t3 not like  'PDC'  or  t3 is null ) group by mastercode1,v8,vchcode,srno  ) as v group by Mastercode1"

                    RsFORMAST1 = QueryExecutor.RunSqlQueryReturn(TmpQueryWhere, 1)

                    ' A row comes back only when the month has entries, because the outer query
                    ' groups by Mastercode1. For example, entries -500 and 200 give dr1 500, cr1
                    ' 200 and cl -300; with opn 1000 and opn2 0 the closing is 700, shown as 700
                    ' Cr.
                    If RsFORMAST1.RecordCount > 0 Then
                        TmpQryCloseAmt = 0
                        TmpQOpening = 0
                        ' must be first
                        If IsDBNull(RsFORMAST1.Fields("dr1").Value) = False Then
                            TmpMterTotDrbeg = RsFORMAST1.Fields("dr1").Value
                        End If
                        If IsDBNull(RsFORMAST1.Fields("cr1").Value) = False Then
                            TmpMterTotCrbeg = RsFORMAST1.Fields("cr1").Value
                        End If
                        ' must be second
                        If IsDBNull(RsFORMAST1.Fields("opn").Value) = False Then
                            TmpQOpening = RsFORMAST1.Fields("opn").Value
                        End If
                        ' Ordinary accounts always add opn2. Accounts with the books-start
                        ' restriction add it only when the books start date is today.
                        If Len(Trim(tmpmasterdtwise)) > 0 Then
                            If ReportState.Comp_BooksFrom_Roman = CDate(GetTodayDate()) Then
                                If IsDBNull(RsFORMAST1.Fields("opn2").Value) = False Then
                                    TmpQOpening = TmpQOpening + RsFORMAST1.Fields("opn2").Value
                                End If
                            End If
                        Else
                            If IsDBNull(RsFORMAST1.Fields("opn2").Value) = False Then
                                TmpQOpening = TmpQOpening + RsFORMAST1.Fields("opn2").Value
                            End If
                        End If

                        ' must be third
                        If IsDBNull(RsFORMAST1.Fields("cl").Value) = False Then
                            TmpQryCloseAmt = RsFORMAST1.Fields("cl").Value
                        End If
                        ' The closing is the month's net movement plus its opening.
                        TmpQryCloseAmt = TmpQryCloseAmt + TmpQOpening
                    Else
                        ' With no transactions in the month, the opening is master v12 plus the
                        ' earlier transactions for the first month and the previous closing for later months.
                        If TmpLoopMth = TmpFromMonth Then
                            ' This parameterised query repeats the opn calculation, and the master
                            ' opening is added under the same rule as opn2 above. Debit and credit
                            ' stay 0 from the reset at the top of the month.
                            RsFORMAST1 = AccountingVoucherUDT.RunParamQuery("select sum(v8) as opn from tran2 where trantype = 0 and Mastercode1 = ? " & tmpmasterdtwise & " and dated < ? and (t3 not like 'PDC' or t3 is null)", New Object() {TmpOldClBal, CDate(TmpDtmApplyFromFilter)})
                            TmpQOpening = 0
                            If RsFORMAST1.EOF = False Then
                                If IsDBNull(RsFORMAST1.Fields("opn").Value) = False Then
                                    TmpQOpening = RsFORMAST1.Fields("opn").Value
                                End If
                            End If
                            If Len(Trim(tmpmasterdtwise)) = 0 OrElse ReportState.Comp_BooksFrom_Roman = CDate(GetTodayDate()) Then
                                TmpQOpening = TmpQOpening + TmpMasterOpening
                            End If
                        Else
                            ' Later months take the previous closing, which TmpRunningBal received
                            ' at the end of the prior iteration.
                            TmpQOpening = TmpRunningBal
                        End If

                        ' For scope ONE, TmpQryCloseAmt is left as it was. It therefore keeps the
                        ' last closing or, before any month with entries, the opening from the
                        ' union query.
                        If ReportFilters(0) <> "ONE" Then
                            TmpQryCloseAmt = TmpQOpening
                        End If
                    End If

                    If ReportFilters(0) <> "ONE" Then

                        ' Positive balances get Cr and zero or negative balances get Dr, both
                        ' shown as absolute values. The Balance column below follows the same
                        ' rule.
                        If TmpQOpening > 0 Then     '//'Assign the bal for next op bal
                            ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpQOpening, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                            NoDecPlaces = NoDecPlaces + 1
                        Else
                            ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpQOpening * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                            NoDecPlaces = NoDecPlaces + 1
                        End If
                    End If

                    ' TmpRunningBal carries this closing into the next month for the no-entry
                    ' case.
                    TmpRunningBal = TmpQryCloseAmt

                    ' These per-account totals feed the Total row after the month loop.
                    TmpDebitAmount = TmpDebitAmount + TmpMterTotDrbeg
                    TmpCreditAmount = TmpCreditAmount + TmpMterTotCrbeg


                    ' dr1 and cr1 are sums of non-negative values, so the else branches only meet
                    ' zero. Each cell is also added into Throw_Total_Footer at the same column
                    ' index; a blank entry is first set to 0, and the sum is stored back as
                    ' formatted text.
                    If TmpMterTotDrbeg > 0 Then
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpMterTotDrbeg, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(NoDecPlaces))) = 0 Then
                            Throw_Total_Footer(NoDecPlaces) = 0
                        End If
                        Throw_Total_Footer(NoDecPlaces) = FormatAmount2(Throw_Total_Footer(NoDecPlaces) + TmpMterTotDrbeg, DefaultInfoSettings.CurrencyDecimalPlace)
                        NoDecPlaces = NoDecPlaces + 1
                    Else
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpMterTotDrbeg * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(NoDecPlaces))) = 0 Then
                            Throw_Total_Footer(NoDecPlaces) = 0
                        End If
                        Throw_Total_Footer(NoDecPlaces) = FormatAmount2(Throw_Total_Footer(NoDecPlaces) + TmpMterTotDrbeg * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        NoDecPlaces = NoDecPlaces + 1
                    End If

                    If TmpMterTotCrbeg > 0 Then
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpMterTotCrbeg, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(NoDecPlaces))) = 0 Then
                            Throw_Total_Footer(NoDecPlaces) = 0
                        End If
                        Throw_Total_Footer(NoDecPlaces) = FormatAmount2(Throw_Total_Footer(NoDecPlaces) + TmpMterTotCrbeg, DefaultInfoSettings.CurrencyDecimalPlace)
                        NoDecPlaces = NoDecPlaces + 1
                    Else
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpMterTotCrbeg * -1, DefaultInfoSettings.CurrencyDecimalPlace)

                        If Len(Trim(Throw_Total_Footer(NoDecPlaces))) = 0 Then
                            Throw_Total_Footer(NoDecPlaces) = 0
                        End If
                        Throw_Total_Footer(NoDecPlaces) = FormatAmount2(Throw_Total_Footer(NoDecPlaces) + TmpMterTotCrbeg * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        NoDecPlaces = NoDecPlaces + 1
                    End If


                    If TmpRunningBal > 0 Then
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpRunningBal, DefaultInfoSettings.CurrencyDecimalPlace) & " Cr"
                        NoDecPlaces = NoDecPlaces + 1
                    Else
                        ArrForEachAccount(NoDecPlaces) = FormatAmount2(TmpRunningBal * -1, DefaultInfoSettings.CurrencyDecimalPlace) & " Dr"
                        NoDecPlaces = NoDecPlaces + 1
                    End If

                    TmpItem = New ListViewItem(ArrForEachAccount)

                    ' Month rows carry that month's own from and to bounds in the tag.
                    TmpItem.Tag = "Rep5026;" & RSFORMAIN1.Fields("name").Value & ";" & TmpDtmApplyFromFilter & ";" & TmpDtmApplyToFilter & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                    MastList.Items.Add(TmpItem)

                    TmpLoopMth = TmpLoopMth + 1
                Loop

                ' Each account in a multi-account scope ends with a dashed rule under Debit and
                ' Credit (indices 3 and 4). Then come a Total row with the account's summed debit
                ' and credit, a second rule and a blank spacer row.
                If ReportFilters(0) <> "ONE" Then

                    ArrForEachAccount(0) = ""
                    ArrForEachAccount(1) = ""
                    ArrForEachAccount(2) = ""
                    ArrForEachAccount(3) = "---------------"
                    ArrForEachAccount(4) = "---------------"
                    ArrForEachAccount(5) = ""

                    TmpItem = New ListViewItem(ArrForEachAccount)
                    MastList.Items.Add(TmpItem)

                    ArrForEachAccount(0) = ""
                    ArrForEachAccount(1) = "Total"
                    ArrForEachAccount(2) = ""
                    ArrForEachAccount(3) = FormatAmount2(TmpDebitAmount, DefaultInfoSettings.CurrencyDecimalPlace)
                    ArrForEachAccount(4) = FormatAmount2(TmpCreditAmount, DefaultInfoSettings.CurrencyDecimalPlace)
                    ArrForEachAccount(5) = ""

                    TmpItem = New ListViewItem(ArrForEachAccount)

                    ' The Total row tag spans the whole report range, like the account header row.
                    TmpItem.Tag = "Rep5026;" & RSFORMAIN1.Fields("name").Value & ";" & TmpFromDtMastery & ";" & TmpWhereDtMastery & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                    MastList.Items.Add(TmpItem)

                    ArrForEachAccount(0) = ""
                    ArrForEachAccount(1) = ""
                    ArrForEachAccount(2) = ""
                    ArrForEachAccount(3) = "---------------"
                    ArrForEachAccount(4) = "---------------"
                    ArrForEachAccount(5) = ""

                    TmpItem = New ListViewItem(ArrForEachAccount)
                    MastList.Items.Add(TmpItem)

                    ArrForEachAccount(0) = ""
                    ArrForEachAccount(1) = ""
                    ArrForEachAccount(2) = ""
                    ArrForEachAccount(3) = ""
                    ArrForEachAccount(4) = ""
                    ArrForEachAccount(5) = ""

                    TmpItem = New ListViewItem(ArrForEachAccount)
                    MastList.Items.Add(TmpItem)

                End If

                RSFORMAIN1.MoveNext()
            Loop

            ' EndUpdate pairs with BeginUpdate before the loop, so the list repaints once.
            MastList.EndUpdate()

            'Setting datapage wise total footer

            If ReportFilters(0) = "ONE" Then
                ' For scope ONE, the closing label shows the closing balance left after the last
                ' month.
                Lbl_Footer4.Text = "Closing Amt. : " & CheckForNegativeBalance(TmpQryCloseAmt, Label11)
            End If

            ' CF_TotalFooter gets the list and the column totals built above, and its result
            ' replaces Throw_Total_Footer.
            Throw_Total_Footer = CF_TotalFooter(MastList, Throw_Total_Footer)

            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            ' The same completion flags as the early-exit path are set, and the progress bar is
            ' hidden.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End Sub

    End Class
