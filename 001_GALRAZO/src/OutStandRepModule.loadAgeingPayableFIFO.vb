' Builds the "Ageing Payable FIFO" grid: one ListView row per filtered account whose closing
' balance up to the report end date is positive, with that balance split into configured day
' slabs. Accounts come from one master1 query. For each account, a category check against master2,
' a closing-balance sum, a newest-first walk over in-range vouchers and an oldest-first listing of
' the vouchers that walk kept decide which amount lands in which slab. Slab bounds and count, the
' branch filter and the reportAbort flag are read from AppGlobals. Column totals build up in
' Throw_Total_Footer until the shared exit label appends the footer.
Imports System.Data.OleDb
Imports DotNetProject

Partial Public Class OutStandRepModule

    ''' <summary>
    ''' Fills MastList and the header labels from ReportFilters, whose slots are read as follows: 0
    ''' is the selection mode (ALL, ONE, GROUP or SELECTED), 1 the group name, 2 the account name, 3
    ''' the from date, 4 the to date and 5 the category text. ReportReload and Throw_Total_Footer
    ''' are written back to the caller through ByRef.
    ''' </summary>
    Sub loadAgeingPayableFIFO(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' 1-based position of the account being processed; it is used only for the progress
        ' percentage.
        Dim ReportRowCounter As Long
        Dim V8Sum As Double
        Dim confirmstring As String, FromString As String
        Dim ledchk_string As String
        ' Holds the ten slab bounds as start/end pairs: slabs(2k) and slabs(2k+1) are the first
        ' and last day of slab k+1, and slot 10 is never filled. Because the array is Object,
        ' every comparison against it below is late-bound.
        Dim slabs(10) As Object, AdjustAmt As Double


        ' On a second call while the refresh box is ticked and a report is already loaded, only
        ' the abort and enter flags are raised and the progress bar is hidden, so MastList keeps
        ' its rows. This guard runs before BeginUpdate, so there is no update to end.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If

        ' Marks the report as loaded, so the guard above fires on the next call for as long as
        ' RefreshReport stays checked.
        ReportReload = True
        LableHading.Text = "Ageing Payable FIFO"
        ' Both items and columns are cleared because the column set depends on NoOfSlab, which can
        ' differ from the previous run.
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Runs before any total is added into Throw_Total_Footer; the totals code further down
        ' treats a blank slot there as zero.
        AddBlankFieldsToArray(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim SeriesCondition As String
        SeriesCondition = ""
        ' The branch filter is built once and appended only to the voucher-listing query near the
        ' end. ALL adds nothing, and a ReportBranchGroup other than ONE or GROUP also leaves it
        ' empty.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                ' The Boolean passed to SeriescodeStr is False for a single branch and True for a
                ' branch group; its result is placed inside an IN list.
                SeriesCondition = SeriesCondition & " and seriescode in (" & SeriescodeStr(AppGlobals.ReportBranchName, False) & " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                SeriesCondition = SeriesCondition & " and seriescode in (" & SeriescodeStr(AppGlobals.ReportBranchName, True) & " ) "
            End If
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        AjustScrollBarsOnListView("AgeingPayableFIFO", MastList)

        ' Column order fixes the ColArr and footer layout used below: index 0 is the account name,
        ' 1 the closing balance, then one column per slab and a last open-ended column.
        MastList.Columns.Add("Account", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Closing Amt.", 120, HorizontalAlignment.Right)
        slabs(0) = AppGlobals.StartSlab1
        slabs(1) = AppGlobals.EndSlab1
        slabs(2) = AppGlobals.StartSlab2
        slabs(3) = AppGlobals.EndSlab2
        slabs(4) = AppGlobals.StartSlab3
        slabs(5) = AppGlobals.EndSlab3
        slabs(6) = AppGlobals.StartSlab4
        slabs(7) = AppGlobals.EndSlab4
        slabs(8) = AppGlobals.StartSlab5
        slabs(9) = AppGlobals.EndSlab5

        ' NoOfSlab from 1 to 5 gives that many ranged columns plus one open-ended column. Any
        ' other value adds no age column, and further down no amount is placed in any slab.
        ' Example: NoOfSlab 2 with 0-30 and 31-60 gives "(0-30) Days", "(31-60) Days" and "(>= 61)
        ' Days".
        If AppGlobals.NoOfSlab = 1 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            ' + binds tighter than &, so the open column starts one day after the last slab end;
            ' an EndSlab1 of 30 gives "(>= 31) Days".
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 2 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 3 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 4 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf AppGlobals.NoOfSlab = 5 Then
            MastList.Columns.Add("(" & AppGlobals.StartSlab1 & "-" & AppGlobals.EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab2 & "-" & AppGlobals.EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab3 & "-" & AppGlobals.EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab4 & "-" & AppGlobals.EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & AppGlobals.StartSlab5 & "-" & AppGlobals.EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & AppGlobals.EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If
        ' Runs once the full column set for the current slab count is in place.
        AdjustListViewColumn(MastList)

        ' Header dates come from filter slots 3 and 4. CDate1 formats them when the company uses
        ' the alternate date type; otherwise the fixed dd-MM-yyyy pattern is used.
        If AppGlobals.Comp_CompanyDateType = AltDateType Then
            Lbl_Header5.Text = "From : " & CDate1(CDate(ReportFilters.Item(3))) & " To : " & CDate1(CDate(ReportFilters.Item(4)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        ' The SELECTED mode sets no account caption here.
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Account : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(1)
        End If

        ' Voucher types left out of both balance sums: EnumVoucherType Pay, Rec, Journal, Contra,
        ' OpeningBalance and the literal 36, plus the inventory types added below. The parenthesis
        ' is left open so more codes can be appended before it is closed.
        ledchk_string = " Vchtype not in (" & EnumVoucherType.Pay & "," & EnumVoucherType.Rec & "," & EnumVoucherType.Journal & "," & EnumVoucherType.Contra & "," & EnumVoucherType.OpeningBalance & ",36 "
        ' With pure-inventory vouchers enabled, MatIssue, MatRec and StockTransfer are each
        ' excluded only when their own enable flag is False. Otherwise all three are excluded.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                ledchk_string = ledchk_string & "," & EnumVoucherType.MatIssue
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                ledchk_string = ledchk_string & "," & EnumVoucherType.MatRec
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                ledchk_string = ledchk_string & "," & EnumVoucherType.StockTransfer
            End If
        Else
            ledchk_string = ledchk_string & "," & EnumVoucherType.MatIssue & "," & EnumVoucherType.MatRec & "," & EnumVoucherType.StockTransfer
        End If
        ' Closes the list. The string has no leading "and", so the queries below join it with an
        ' explicit " and ".
        ledchk_string = ledchk_string & " ) "
        ' Drawing is suspended until EndUpdate at LoadFinished. Every abort check jumps to that
        ' label, so drawing resumes on both normal and aborted runs.
        MastList.BeginUpdate()

        ' Per-account slab amounts: Age1 to Age5 follow slabs 1 to 5, and the Age right after the
        ' last used slab is the overflow bucket. All six are Double, because VB gives every name
        ' in the list the trailing As type.
        Dim Age1, Age2, Age3, Age4, Age5, Age6 As Double
        ' Row buffer shared by every account; slots 0 to 7 are rewritten before each summary row
        ' is built.
        Dim ColArr(10) As String
        Dim lvItem As ListViewItem
        ' Declared as Object because it holds a DateDiff day count that is compared late-bound
        ' with the Object slab bounds.
        Dim DateDiffCalc As Object
        Dim condstr As String

        ' Candidate accounts are mastertype 2 rows under the groups that GroupString returns for
        ' 116 and 117. "-1" is concatenated straight after GroupString's output to finish the IN
        ' list, and the GROUP filter below does the same.
        FromString = "select code,name,v12 from master1 where mastertype=2 and parentgrp in (" & GroupString("116, 117", True) & "-1) "
        If ReportFilters.Item(0) = "ALL" Then
            FromString = FromString & ""
        ElseIf ReportFilters.Item(0) = "ONE" Then
            ' The ONE mode resolves the account name in slot 2 to its code.
            FromString = FromString & " and code in(" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            FromString = FromString & " and  parentgrp in (" & GroupString(ReportFilters.Item(1), False) & "-1) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            ' The SELECTED mode uses the code list already held in AppGlobals.TempSelectedAccount.
            FromString = FromString & " and code in (" & AppGlobals.TempSelectedAccount & ") "
        End If

        ' Account rows, and so report lines, come out in name order.
        FromString = FromString & " order by name"

        Dim rs As New ADODB.Recordset
        rs = QueryExecutor.RunSqlQueryReturn(FromString, 1)

        ' Starts at 1 so the first account already moves the bar; with 4 accounts the bar reads
        ' 25, 50, 75 and 100.
        ReportRowCounter = 1

        ' Outer loop over accounts. Iterations share nothing except Throw_Total_Footer, which
        ' keeps adding up across accounts.
        While rs.EOF = False
            ' reportAbort must be False on entry for any account to be processed, because this
            ' method sets it True on every exit. Raising it mid-run jumps to LoadFinished, so the
            ' footer and EndUpdate still run.
            If AppGlobals.reportAbort Then
                GoTo LoadFinished
            End If

            If AppGlobals.reportAbort = True Then
                GoTo LoadFinished
            End If
            ' Uses rs.RecordCount as the account count, and CInt rounds the percentage; for
            ' example, account 1 of 3 gives 33.
            PrgressBar.Value = CInt((ReportRowCounter / rs.RecordCount) * 100)
            ReportRowCounter = ReportRowCounter + 1

            ' The slab amounts are reset per account, not per master2 row read below.
            Age1 = 0
            Age2 = 0
            Age3 = 0
            Age4 = 0
            Age5 = 0
            Age6 = 0
            V8Sum = 0

            ' The master2 row for the account carries the category code in v12. The account body
            ' runs once per row this query returns, so an account with no matching row produces no
            ' report line.
            condstr = " select code,v12 from master2 where mastertype=2 and code=" & rs.Fields("code").Value & ""


            ' Category filter from slot 5: Other maps to 0, MSME to 1, SME to 2 and Large to 3.
            ' Any other text keeps every category.
            If ReportFilters.Item(5) = "Other" Then
                condstr = condstr & " and v12=0 "
            ElseIf ReportFilters.Item(5) = "MSME" Then
                condstr = condstr & " and v12=1 "
            ElseIf ReportFilters.Item(5) = "SME" Then
                condstr = condstr & " and v12=2 "
            ElseIf ReportFilters.Item(5) = "Large" Then
                condstr = condstr & " and v12=3 "
            Else
                condstr = condstr & " "
            End If


            Dim record3 As New ADODB.Recordset
            record3 = QueryExecutor.RunSqlQueryReturn(condstr, 1)
            While record3.EOF = False
                ' Polled again inside the account, so a long account can still be interrupted.
                If AppGlobals.reportAbort Then
                    GoTo LoadFinished
                End If

                ' Closing balance is the account's own v12 from master1 plus every tran2 v8 for it
                ' outside the excluded voucher types. For example, a v12 of 1000 with v8 rows of
                ' 500 and -200 gives 1300.
                confirmstring = "select sum(v12) as Cls from (select v12 from master1 where code=" & rs.Fields("code").Value & " union all " & "select v8 from tran2 where mastercode1=" & rs.Fields("code").Value & " and " & ledchk_string & ""

                ' Only the upper date bound applies here, so movements before the from date are
                ' also part of the balance.
                confirmstring = confirmstring & " and dated <=" & CDate2(CDate(ReportFilters.Item(4)), 0, False) & ""
                confirmstring = confirmstring & ") as v"
                Dim Record4 As New ADODB.Recordset
                Record4 = QueryExecutor.RunSqlQueryReturn(confirmstring, 1)
                Dim Closingbal As Double
                Closingbal = 0
                ' SUM returns one row. A NULL, meaning nothing to sum, leaves Closingbal at 0.
                While Record4.EOF = False
                    If IsDBNull(Record4.Fields("Cls").Value) = False Then Closingbal = Record4.Fields("Cls").Value
                    Record4.MoveNext()
                End While

                ' Accounts whose closing balance is zero or negative get no row and add nothing to
                ' the totals.
                If Closingbal > 0 Then
                    ' Selects this account's trantype 0 vouchers with positive v8 inside the date
                    ' range, one row per date and voucher code. They come newest first, which is
                    ' the order the balance is matched against them.
                    confirmstring = " select dated,vchcode, sum(v8) as amt from tran2 where v8>0 and mastercode1 =" & rs.Fields("code").Value & " and trantype = 0 "
                    confirmstring = confirmstring & " and dated >= " & CDate2(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & CDate2(CDate(ReportFilters.Item(4)), 0, False) & ""
                    confirmstring = confirmstring & " group by dated,vchcode order by dated desc,vchcode desc "


                    Dim RecordAdvAmt As New ADODB.Recordset
                    RecordAdvAmt = QueryExecutor.RunSqlQueryReturn(confirmstring, 1)

                    ' Starts the IN list with a placeholder, so the later query stays valid when
                    ' the walk keeps no voucher.
                    Dim LastInvNo As String = "-9999"
                    Dim TRVchAmt As Double = 0
                    Dim InvAmt As Double = 0


                    ' InvAmt is the part of the closing balance not yet explained by newer
                    ' vouchers.
                    InvAmt = Closingbal
                    ' Remainder left after the previous voucher. When the walk stops, this is the
                    ' still-open share of the oldest voucher it kept; it stays 0 if the very first
                    ' voucher already covers the whole balance.
                    Dim closedInvAmt As Double = 0
                    ' Walks newest first, adding each voucher to LastInvNo until the balance is
                    ' used up. Example: a balance of 1000 against vouchers of 400, 500 and 300
                    ' leaves 600, then 100, then -200. All three are kept and closedInvAmt ends at
                    ' 100.
                    While RecordAdvAmt.EOF = False
                        If AppGlobals.reportAbort Then
                            GoTo LoadFinished
                        End If
                        TRVchAmt = 0
                        If IsDBNull(RecordAdvAmt.Fields("amt").Value) = False Then TRVchAmt = RecordAdvAmt.Fields("amt").Value
                        InvAmt = InvAmt - TRVchAmt
                        ' The voucher is kept even when it only partly covers what was left; its
                        ' open share is closedInvAmt.
                        LastInvNo = LastInvNo & ", " & RecordAdvAmt.Fields("vchcode").Value

                        ' Exits before closedInvAmt is updated, so closedInvAmt still holds the
                        ' remainder from before this voucher.
                        If InvAmt <= 0 Then
                            Exit While
                        End If
                        closedInvAmt = InvAmt
                        RecordAdvAmt.MoveNext()
                    End While

                    Dim OpenInvAmtNotSelected As Double

                    ' Sums the balance before the from date into OpenInvAmtNotSelected. Reading
                    ' its row is also what triggers aging of any InvAmt still positive after the
                    ' walk, which is balance with no voucher inside the range.
                    confirmstring = "select sum(v12) as Opn from (select v12 from master1 where code=" & rs.Fields("code").Value & " union all " & "select v8 from tran2 where mastercode1=" & rs.Fields("code").Value & " and " & ledchk_string & ""
                    confirmstring = confirmstring & " and dated < " & CDate2(CDate(ReportFilters.Item(3)), 0, False) & ""
                    confirmstring = confirmstring & ") as v"

                    Dim Record1 As New ADODB.Recordset
                    Record1 = QueryExecutor.RunSqlQueryReturn(confirmstring, 1)
                    OpenInvAmtNotSelected = 0
                    ' The SUM query yields a single row, so the aging step below runs at most once
                    ' per account.
                    If Record1.RecordCount > 0 Then
                        While Record1.EOF = False
                            If IsDBNull(Record1.Fields("Opn").Value) = False Then OpenInvAmtNotSelected = Record1.Fields("Opn").Value
                            ' Only a leftover above zero is aged here. When the walk used up the
                            ' balance, this step adds nothing.
                            If InvAmt > 0 Then
                                ' A remainder with no voucher behind it is aged from
                                ' Comp_BooksFrom to the to date. Example: books starting 1 Apr
                                ' with a to date of 30 Jun give 90 days, which falls in the ">=
                                ' 61" bucket when the slabs are 0-30 and 31-60.
                                DateDiffCalc = DateDiff(DateInterval.Day, AppGlobals.Comp_BooksFrom, CDate(ReportFilters.Item(4)))
                                If AppGlobals.NoOfSlab = 1 Then
                                    ' Each slab test is inclusive at both ends against its
                                    ' start/end pair, and the final test catches everything from
                                    ' the last end plus one. A day count in a gap between pairs,
                                    ' or below slabs(0), adds nothing.
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(1) + 1) Then
                                        Age2 = Age2 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If

                                ElseIf AppGlobals.NoOfSlab = 2 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(3) + 1) Then
                                        Age3 = Age3 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 3 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = Age3 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(5) + 1) Then
                                        Age4 = Age4 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 4 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = Age3 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                        Age4 = Age4 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(7) + 1) Then
                                        Age5 = Age5 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 5 Then
                                    ' The same checks with five slabs, with Age6 as the overflow
                                    ' bucket.
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = (Age1 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = (Age2 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = (Age3 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                        Age4 = (Age4 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(8) And DateDiffCalc <= slabs(9) Then
                                        Age5 = (Age5 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= (slabs(9) + 1) Then
                                        Age6 = (Age6 + ShowNumericValue(InvAmt, DefaultInfoSettings.CurrencyDecimalPlace))
                                    End If
                                End If
                            End If
                            Record1.MoveNext()
                        End While
                    End If


                    ' Lists only the vouchers kept by the walk, further narrowed by the branch
                    ' filter and the date range.
                    confirmstring = " select dated,mastercode1,vchcode,(select name from master1 where code=tran2.mastercode1) as pname,"
                    confirmstring = confirmstring & " sum(v8) as Vchamt from tran2 " & " where v8>0 and trantype = 0 "
                    confirmstring = confirmstring & " and mastercode1 =" & rs.Fields("code").Value & " and vchcode in (" & LastInvNo & ") " & SeriesCondition
                    confirmstring = confirmstring & " and dated >= " & CDate2(CDate(ReportFilters.Item(3)), 0, False) & " and dated <= " & CDate2(CDate(ReportFilters.Item(4)), 0, False) & ""
                    ' Oldest first, so the first row is the voucher the newest-first walk stopped
                    ' on.
                    confirmstring = confirmstring & " group by dated,mastercode1,vchcode order by dated,vchcode"
                    Dim record6 As New ADODB.Recordset
                    record6 = QueryExecutor.RunSqlQueryReturn(confirmstring, 1)
                    ' From here on, the day count is recomputed per voucher from its own date
                    ' instead of from the books start.
                    DateDiffCalc = 0
                    AdjustAmt = 0
                    ' Stays 0 until the first row takes the partial-amount branch, and is set to 1
                    ' only inside that branch.
                    Dim i As Integer = 0
                    While record6.EOF = False

                        ' Age of the voucher in days up to the to date; a voucher dated 21 Jun
                        ' with a to date of 30 Jun gives 9.
                        DateDiffCalc = DateDiff(DateInterval.Day, CDate(record6.Fields("dated").Value), CDate(ReportFilters.Item(4)))
                        If i = 0 Then
                            ' InvAmt below zero means the balance was used up partway through the
                            ' oldest kept voucher, so only its open share is aged. An InvAmt of 0
                            ' or more means every kept voucher is open in full, and the row goes
                            ' to the full-amount branch.
                            If InvAmt < 0 Then
                                i = 1
                                ' closedInvAmt 0 means the walk stopped at its first voucher, so
                                ' that single voucher carries the whole closing balance. For
                                ' example, a balance of 300 against a newest voucher of 500 ages
                                ' 300.
                                If closedInvAmt = 0 Then
                                    If AppGlobals.NoOfSlab = 1 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(1) + 1) Then
                                            Age2 = Age2 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 2 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(3) + 1) Then
                                            Age3 = Age3 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 3 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = Age3 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(5) + 1) Then
                                            Age4 = Age4 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 4 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = Age3 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                            Age4 = Age4 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(7) + 1) Then
                                            Age5 = Age5 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 5 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = (Age1 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = (Age2 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = (Age3 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                            Age4 = (Age4 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        ElseIf DateDiffCalc >= slabs(8) And DateDiffCalc <= slabs(9) Then
                                            Age5 = (Age5 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        ElseIf DateDiffCalc >= (slabs(9) + 1) Then
                                            Age6 = (Age6 + ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace))
                                        End If
                                    End If
                                Else
                                    ' Otherwise the oldest voucher adds only closedInvAmt. In the
                                    ' 1000 example, the 300 voucher adds 100 and the 500 and 400
                                    ' vouchers add in full, which sums back to 1000.
                                    If AppGlobals.NoOfSlab = 1 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(1) + 1) Then
                                            Age2 = Age2 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 2 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(3) + 1) Then
                                            Age3 = Age3 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 3 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = Age3 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(5) + 1) Then
                                            Age4 = Age4 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 4 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = Age3 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                            Age4 = Age4 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(7) + 1) Then
                                            Age5 = Age5 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf AppGlobals.NoOfSlab = 5 Then
                                        If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                            Age1 = Age1 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                            Age2 = Age2 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                            Age3 = Age3 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                            Age4 = Age4 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= slabs(8) And DateDiffCalc <= slabs(9) Then
                                            Age5 = Age5 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf DateDiffCalc >= (slabs(9) + 1) Then
                                            Age6 = Age6 + ShowNumericValue(closedInvAmt, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                End If
                            Else
                                ' InvAmt is 0 or positive here, so the oldest kept voucher is open
                                ' in full. i stays 0, so later rows return to this branch with the
                                ' same result.
                                If AppGlobals.NoOfSlab = 1 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(1) + 1) Then
                                        Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 2 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(3) + 1) Then
                                        Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 3 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(5) + 1) Then
                                        Age4 = Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 4 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                        Age4 = Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf DateDiffCalc >= (slabs(7) + 1) Then
                                        Age5 = Age5 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf AppGlobals.NoOfSlab = 5 Then
                                    If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                        Age1 = (Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                        Age2 = (Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                        Age3 = (Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                        Age4 = (Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= slabs(8) And DateDiffCalc <= slabs(9) Then
                                        Age5 = (Age5 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    ElseIf DateDiffCalc >= (slabs(9) + 1) Then
                                        Age6 = (Age6 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                    End If
                                End If
                            End If

                        Else
                            ' Every row after the split one is aged at its full amount.
                            If AppGlobals.NoOfSlab = 1 Then
                                If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                    Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= (slabs(1) + 1) Then
                                    Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf AppGlobals.NoOfSlab = 2 Then
                                If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                    Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                    Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= (slabs(3) + 1) Then
                                    Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf AppGlobals.NoOfSlab = 3 Then
                                If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                    Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                    Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                    Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= (slabs(5) + 1) Then
                                    Age4 = Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf AppGlobals.NoOfSlab = 4 Then
                                If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                    Age1 = Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                    Age2 = Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                    Age3 = Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                    Age4 = Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf DateDiffCalc >= (slabs(7) + 1) Then
                                    Age5 = Age5 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf AppGlobals.NoOfSlab = 5 Then
                                If DateDiffCalc >= slabs(0) And DateDiffCalc <= slabs(1) Then
                                    Age1 = (Age1 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                ElseIf DateDiffCalc >= slabs(2) And DateDiffCalc <= slabs(3) Then
                                    Age2 = (Age2 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                ElseIf DateDiffCalc >= slabs(4) And DateDiffCalc <= slabs(5) Then
                                    Age3 = (Age3 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                ElseIf DateDiffCalc >= slabs(6) And DateDiffCalc <= slabs(7) Then
                                    Age4 = (Age4 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                ElseIf DateDiffCalc >= slabs(8) And DateDiffCalc <= slabs(9) Then
                                    Age5 = (Age5 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                ElseIf DateDiffCalc >= (slabs(9) + 1) Then
                                    Age6 = (Age6 + ShowNumericValue(record6.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                                End If
                            End If
                        End If
                        ' Called once per listed voucher with its voucher code and account code,
                        ' after its amount is placed in a slab and before the account's summary
                        ' row is built.
                        Call InsertTransactionsInArray(MastList, ColArr, record6.Fields("Vchcode").Value, 1, 1, 1, record6.Fields("masterCode1").Value)
                        record6.MoveNext()
                    End While
                    ' ColArr is shared across accounts and passed to InsertTransactionsInArray, so
                    ' slots 0 to 7 are blanked before this account's values go in. Slots beyond
                    ' the current slab count then stay empty.
                    ColArr(0) = ""
                    ColArr(1) = ""
                    ColArr(2) = ""
                    ColArr(3) = ""
                    ColArr(4) = ""
                    ColArr(5) = ""
                    ColArr(6) = ""
                    ColArr(7) = ""
                    ColArr(0) = CStr(rs.Fields("name").Value)
                    ' The closing column shows the whole balance, regardless of how much of it
                    ' landed in a slab.
                    ColArr(1) = ShowNumericValue(Closingbal, DefaultInfoSettings.CurrencyDecimalPlace)
                    ' Footer slots are strings, so a blank one is seeded with 0 before CDbl adds
                    ' to it. Each running total is passed through ShowNumericValue again after
                    ' every account.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                        Throw_Total_Footer(1) = 0
                    End If
                    Throw_Total_Footer(1) = ShowNumericValue(CDbl(Throw_Total_Footer(1)) + CDbl(Closingbal), DefaultInfoSettings.CurrencyDecimalPlace)
                    ' ColArr and footer index 2 is slab 1, and the highest index used for a given
                    ' NoOfSlab is the open-ended column, matching the columns added at the top.
                    If AppGlobals.NoOfSlab = 1 Then
                        ColArr(2) = ShowNumericValue(Age1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = ShowNumericValue(CDbl(Throw_Total_Footer(2)) + CDbl(Age1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ' The overflow column adds Age2 to Age6, though with one slab only Age2
                        ' can be non-zero.
                        ColArr(3) = ShowNumericValue(Age2 + Age3 + Age4 + Age5 + Age6, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = ShowNumericValue(CDbl(Throw_Total_Footer(3)) + CDbl(Age2 + Age3 + Age4 + Age5 + Age6), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf AppGlobals.NoOfSlab = 2 Then
                        ColArr(2) = ShowNumericValue(Age1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = ShowNumericValue(CDbl(Throw_Total_Footer(2)) + CDbl(Age1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(3) = ShowNumericValue(Age2, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = ShowNumericValue(CDbl(Throw_Total_Footer(3)) + CDbl(Age2), DefaultInfoSettings.CurrencyDecimalPlace)
                        ' With two slabs, only Age3 among these four is ever filled.
                        ColArr(4) = ShowNumericValue(Age3 + Age4 + Age5 + Age6, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = ShowNumericValue(CDbl(Throw_Total_Footer(4)) + CDbl(Age3 + Age4 + Age5 + Age6), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf AppGlobals.NoOfSlab = 3 Then
                        ColArr(2) = ShowNumericValue(Age1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = ShowNumericValue(CDbl(Throw_Total_Footer(2)) + CDbl(Age1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(3) = ShowNumericValue(Age2, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = ShowNumericValue(CDbl(Throw_Total_Footer(3)) + CDbl(Age2), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(4) = ShowNumericValue(Age3, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = ShowNumericValue(CDbl(Throw_Total_Footer(4)) + CDbl(Age3), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(5) = ShowNumericValue(Age4 + Age5 + Age6, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = ShowNumericValue(CDbl(Throw_Total_Footer(5)) + CDbl(Age4 + Age5 + Age6), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf AppGlobals.NoOfSlab = 4 Then
                        ColArr(2) = ShowNumericValue(Age1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = ShowNumericValue(CDbl(Throw_Total_Footer(2)) + CDbl(Age1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(3) = ShowNumericValue(Age2, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = ShowNumericValue(CDbl(Throw_Total_Footer(3)) + CDbl(Age2), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(4) = ShowNumericValue(Age3, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = ShowNumericValue(CDbl(Throw_Total_Footer(4)) + CDbl(Age3), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(5) = ShowNumericValue(Age4, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = ShowNumericValue(CDbl(Throw_Total_Footer(5)) + CDbl(Age4), DefaultInfoSettings.CurrencyDecimalPlace)
                        ' Age5 and Age6 together form the overflow here; with four slabs only Age5
                        ' is filled.
                        ColArr(6) = ShowNumericValue(Age5 + Age6, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = ShowNumericValue(CDbl(Throw_Total_Footer(6)) + CDbl(Age5 + Age6), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf AppGlobals.NoOfSlab = 5 Then
                        ColArr(2) = ShowNumericValue(Age1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = ShowNumericValue(CDbl(Throw_Total_Footer(2)) + CDbl(Age1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(3) = ShowNumericValue(Age2, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = ShowNumericValue(CDbl(Throw_Total_Footer(3)) + CDbl(Age2), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(4) = ShowNumericValue(Age3, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = ShowNumericValue(CDbl(Throw_Total_Footer(4)) + CDbl(Age3), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(5) = ShowNumericValue(Age4, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = ShowNumericValue(CDbl(Throw_Total_Footer(5)) + CDbl(Age4), DefaultInfoSettings.CurrencyDecimalPlace)
                        ColArr(6) = ShowNumericValue(Age5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = ShowNumericValue(CDbl(Throw_Total_Footer(6)) + CDbl(Age5), DefaultInfoSettings.CurrencyDecimalPlace)
                        ' Five slabs use every slot up to 7, the widest row this method builds.
                        ColArr(7) = ShowNumericValue(Age6, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = ShowNumericValue(CDbl(Throw_Total_Footer(7)) + CDbl(Age6), DefaultInfoSettings.CurrencyDecimalPlace)
                    End If
                    ' One summary row per account and master2 row, added after its vouchers have
                    ' been processed.
                    lvItem = New ListViewItem(ColArr)
                    ' The tag is a semicolon-separated record. It holds "BillsPayableFIFO", the
                    ' mode ONE, an empty field, the account name, the from date, the to date, the
                    ' category text and 0, each followed by ";". Any code that splits the tag
                    ' depends on this field order.
                    lvItem.Tag = "BillsPayableFIFO" & ";" & "ONE" & ";" & "" & ";" & rs.Fields("name").Value & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & ReportFilters.Item(5) & ";" & "0;"
                    MastList.Items.Add(lvItem)
                End If
                ' Moves to the next master2 row for the same account, if there is one.
                record3.MoveNext()
            End While
            rs.MoveNext()
        End While


' Reached at the end of the loop or from any abort check, so the footer, EndUpdate and the flag
' resets run once loading has started.
LoadFinished:
        ' AddTotalFooter receives the accumulated totals, and its return value replaces the
        ' caller's array.
        Throw_Total_Footer = AddTotalFooter(MastList, Throw_Total_Footer)
        MastList.EndUpdate()

        ' Both flags are raised on every exit. With reportAbort left True, the account loop stops
        ' at once on a later call unless the flag is cleared first.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        ' Hides the bar and lets pending UI messages be processed before returning.
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
