' Builds the Monthly Summary report into a ListView, reading ledger rows through ADODB recordsets
' and showing each month's debit, credit and running balance. A guard first turns a repeat call
' into an abort request. Otherwise it lays out the columns, builds a half-open date filter and an
' ordered list of month names for the period, and computes the opening and end-of-period balances
' for ReportFilters(2). In ONE mode it prints one row per month with a running balance and adds
' the debit and credit totals into Throw_Total_Footer; in the other modes it loops over every
' matching account, computing each one's own opening and appending month rows followed by a total
' block. Month figures sit in twelve debit and twelve credit buckets keyed by fiscal position with
' April first, and the Nepali-calendar path reuses these buckets for its own month names.
' ReportState.reportAbort, ReportState.tmpentercnt, the caller's ReportReload flag and the outside
' ProgressCounter carry state between calls.
Imports ADODB

Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportFilters is read by index: (0) is the mode string ALL, GROUP, ONE, SELECTED or
    ''' CATEGORY, (1) the group name, (2) the account or category name, and (3) and (4) the first
    ''' and last month of the period. ReportReload is ByRef, so setting it here is seen by the
    ''' caller on the next call, and that is what the opening guard tests. In ONE mode,
    ''' Throw_Total_Footer elements 1 and 2 receive the period's debit and credit totals.
    ''' </summary>
    Public Sub loadMonthlysummary_Old(ByRef LableHading As System.Windows.Forms.Label, _
                                ByRef Label11 As System.Windows.Forms.Label, _
                                 ByVal PrgressBar As System.Windows.Forms.ProgressBar, _
                                 ByRef MastList As System.Windows.Forms.ListView, _
                                 ByRef ReportFilters As ArrayList, _
                                 ByRef Throw_Total_Footer() As String, _
                                 ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Header3 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Header4 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Footer1 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Footer2 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                 ByRef Lbl_Footer4 As System.Windows.Forms.Label, _
                                     ByRef SelectedMaster() As String, _
                                     ByRef RefreshReport As CheckBox, _
                                     ByRef ReportReload As Boolean)
        Dim Cmd As String
        Dim ImpDr As Double
        Dim DrAmt As Double
        Dim CrAmt As Double
        Dim AddDrCr As Integer
        Dim BroughtForward As String
        Dim GrandTotal As Double
        Dim tmpGrandTotal As Double
        Dim TmpClosingDr As Double
        Dim fromdate As Date
        Dim todate As Date

        ' Twelve debit buckets, one per fiscal position with April first. Debits are summed from
        ' negative v8 values, so each bucket holds zero or a negative number and is negated only
        ' for display. In Nepali-calendar mode the April bucket is shown as Shrawan, May as Bhadra
        ' and so on, through March shown as Asar.
        Dim DrAprAmt As Double
        Dim DrMayAmt As Double
        Dim DrJunAmt As Double
        Dim DrJulAmt As Double
        Dim DrAugAmt As Double
        Dim DrSepAmt As Double
        Dim DrOctAmt As Double
        Dim DrNovAmt As Double
        Dim DrDecAmt As Double
        Dim DrJanAmt As Double
        Dim DrFebAmt As Double
        Dim DrMarAmt As Double

        ' Matching credit buckets, filled from positive v8 sums, so each holds zero or a positive
        ' number and is displayed as is.
        Dim CrAprAmt As Double
        Dim CrMayAmt As Double
        Dim CrJunAmt As Double
        Dim CrJulAmt As Double
        Dim CrAugAmt As Double
        Dim CrSepAmt As Double
        Dim CrOctAmt As Double
        Dim CrNovAmt As Double
        Dim CrDecAmt As Double
        Dim CrJanAmt As Double
        Dim CrFebAmt As Double
        Dim CrMarAmt As Double
        Dim a As Integer
        Dim MonthIndex As Integer
        ' Month names of the report period in display order; slots left unfilled stay Nothing and
        ' the month loops skip them.
        Dim DurationArray() As String
        Dim DurationCount As Integer
        ' Account list for the current mode; both paths make one pass per row of it.
        Dim clsRs As Recordset
        ' Per-account month rows from the BroughtForward query, each carrying a month number with
        ' its Dr and Cr totals.
        Dim clsRs2 As Recordset
        Dim clsRs_closingbal As Recordset
        Dim Group1 As String
        Dim Group2 As String
        Dim Group3 As String
        Dim Group4 As String
        Dim Group5 As String
        Dim Group6 As String
        Dim Group7 As String
        Dim Group8 As String
        Dim AllGroups As String
        Dim BalanceGroups As String
        Dim Selectcmd As String
        ' Opening balance. In ONE mode it is the single account's balance before fromdate and is
        ' set once. In the other modes it is recomputed for each account and cleared after that
        ' account's first printed month, so later Op. Bal. cells come from the running total.
        Dim MonthClosingValue As Double
        Dim clsRs_masteramount As Recordset
        Dim contType As Integer
        Dim startdate As Date
        Dim startdate1 As Date
        Dim enddate1 As Date
        ' Code of the account whose row was written last, so the multi-account path prints an
        ' account's name only on its first month row.
        Dim LastAbortedSortedId As Long

        ' SQL condition naming the voucher types left out of the monthly debit and credit figures
        ' and of the account list.
        Dim ExclVchType As String
        Dim ExclVchType_SuppressVchType As String
        Dim clsRs_masteramount2 As Recordset

        ' Per-account sums of all twelve buckets, printed on the Total row of the multi-account
        ' layout.
        Dim TotalClosingDr As Double
        Dim TotalClosingCr As Double

        ' Balance of the single account before todate, shown as Closing Amt. in ONE mode.
        Dim TotalOpDr As Double
        Dim MonMatch As String

        ' A call made while the refresh box is ticked and an earlier run has already set
        ' ReportReload is treated as a stop request. It raises reportAbort, which the account
        ' loops test before each account, and returns without rebuilding anything.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True


            ' DoEvents lets the form process pending messages, so the hidden progress bar is
            ' repainted before control returns.
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else

            ' Marks that a build is under way before any query runs, so the guard above can
            ' recognise the next call.
            ReportReload = True
            LableHading.Text = "Monthly Summary"
            ' Both rows and columns are cleared, because the column set depends on the mode and is
            ' rebuilt below.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()

            ' Runs before any figures are added, because the ONE path adds its monthly debits and
            ' credits onto whatever Throw_Total_Footer(1) and (2) hold.
            Throw_Total_Footer_Empty_String(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            Dim mon(12) As Object
            Dim monNo(12) As Object
            startdate = ReportState.Comp_BooksFrom
            ' Build arrays of month names and numbers , depending on books start date
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                For contType = 0 To 11
                    mon(contType) = Mid(MonthName(Month(DateAdd(DateInterval.Month, contType, FromRomanNepDate(startdate))), False), 1, 3)
                    monNo(contType) = Month(DateAdd(DateInterval.Month, contType, FromRomanNepDate(startdate)))
                Next
            Else
                For contType = 0 To 11
                    mon(contType) = Mid(MonthName(Month(DateAdd(DateInterval.Month, contType, startdate)), False), 1, 3)
                    monNo(contType) = Month(DateAdd(DateInterval.Month, contType, startdate))
                Next
            End If
            'SET FILTERS ACC TO MONTH END FOR  MONTHLY SUMMARY
            Dim DateFilter As String
            Dim DateFromFilter As String
            Dim DateToFilter As String
            DateFilter = ""
            ' DateFilter is a half-open range: dated on or after the period's first day and
            ' strictly before the end bound. The drill-down tag later shows the end bound less one
            ' day, so the bound is treated as the day after the period. Under Acc_Model the date
            ' literals are wrapped in #, as Access SQL expects, while other models take quoted
            ' strings.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                If DatabaseHandles.ActiveModel = "Acc_Model" Then
                    DateFromFilter = "dated >= #" & Begining_Date(ReportFilters(3)) & "# "
                    DateToFilter = "dated < #" & Ending_Date(ReportFilters(4)) & "# "
                Else
                    DateFromFilter = "dated >= '" & Begining_Date(ReportFilters(3)) & "' "
                    DateToFilter = "dated < '" & Ending_Date(ReportFilters(4)) & "' "
                End If
                DateFilter = DateFromFilter & " and " & DateToFilter

            Else
                ' Gregorian mode takes the combined filter from Full_DateFilter; the from and to
                ' parts keep the same >= and < shape, with dates from Full_Date and Full_EndDate.
                DateFilter = Full_DateFilter(ReportFilters(3), ReportFilters(4))
                DateFromFilter = "dated >= " & Full_Date(ReportFilters(3)) & ""
                DateToFilter = "dated < " & Full_EndDate(ReportFilters(4)) & ""


            End If
            ' In ONE mode the Account and Op. Bal. columns are left out, giving Month, Debit,
            ' Credit, Balance, and the ONE path fills SubItem_Array(0) to (3) to match. The other
            ' modes get six columns, filled from SubItem_Array(0) to (5).
            If ReportFilters(0) <> "ONE" Then MastList.Columns.Add("Account", 330, HorizontalAlignment.Left)
            MastList.Columns.Add("Month", 170, HorizontalAlignment.Left)
            If ReportFilters(0) <> "ONE" Then MastList.Columns.Add("Op. Bal.", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Debit", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit", 150, HorizontalAlignment.Right)
            MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            Call ListviewColumnSetting("Monthlysummary", MastList)
            ' The array has 21 slots, of which at most the first six reach visible columns. It is
            ' reused for every row, so each row overwrites only the cells it needs.
            Dim SubItem_Array(20) As String
            Dim mainitem As New ListViewItem

            ' When the job-work transfer quantity setting is on, voucher type 39 is counted;
            ' otherwise it joins the excluded list. The condition has no alias of its own, so it
            ' is used bare or behind m. depending on the query.
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ExclVchType = "vchtype not in(26,27,30,31,32,36)"
            Else
                ExclVchType = "vchtype not in(26,27,30,31,32,39,36)"
            End If

            ' Buckets are cleared here and again for every account in both paths, since each
            ' recordset row only overwrites the bucket of its own month.
            DrAprAmt = 0
            DrMayAmt = 0
            DrJunAmt = 0
            DrJulAmt = 0
            DrAugAmt = 0
            DrSepAmt = 0
            DrOctAmt = 0
            DrNovAmt = 0
            DrDecAmt = 0
            DrJanAmt = 0
            DrFebAmt = 0
            DrMarAmt = 0

            CrAprAmt = 0
            CrMayAmt = 0
            CrJunAmt = 0
            CrJulAmt = 0
            CrAugAmt = 0
            CrSepAmt = 0
            CrOctAmt = 0
            CrNovAmt = 0
            CrDecAmt = 0
            CrJanAmt = 0
            CrFebAmt = 0
            CrMarAmt = 0

            a = 0
            DurationCount = 0
            ' ReDim gives indexes 0 to 12, thirteen slots, while at most twelve months are written
            ' and the display loops read only indexes 0 to 11.
            ReDim DurationArray(12)


            ' Builds the ordered month list from the month numbers of ReportFilters(3) and (4).
            ' Months 4 to 12 form the first part of the year and 1 to 3 the last, so a start after
            ' March with an end before April has to wrap around the year end.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                ' Start and end both in the April-to-December part, e.g. 5 to 9, which gives 5, 6,
                ' 7, 8, 9 in order.
                If Val_Month(ReportFilters(3)) > 3 And Val_Month(ReportFilters(4)) > 4 Then
                    For a = Val_Month(ReportFilters(3)) To Val_Month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_Month(a)
                        DurationCount = DurationCount + 1
                    Next
                ElseIf Val_Month(ReportFilters(3)) < 4 And Val_Month(ReportFilters(4)) < 4 Then
                    ' Start and end both in January to March, e.g. 1 to 3, which gives three
                    ' entries in order.
                    For a = Val_Month(ReportFilters(3)) To Val_Month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_Month(a)
                        DurationCount = DurationCount + 1
                    Next
                ElseIf Val_Month(ReportFilters(3)) > 3 And Val_Month(ReportFilters(4)) < 4 Then
                    ' Wrap case: start 10 and end 2 gives 10, 11, 12 and then 1, 2, five entries
                    ' in fiscal order.
                    For a = Val_Month(ReportFilters(3)) To 12
                        DurationArray(DurationCount) = Full_Month(a)
                        DurationCount = DurationCount + 1
                    Next
                    For a = 1 To Val_Month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_Month(a)
                        DurationCount = DurationCount + 1
                    Next
                Else

                    ' Every remaining combination walks upward from start to end; when the start
                    ' exceeds the end, the For loop runs zero times and nothing is added.
                    For a = Val_Month(ReportFilters(3)) To Val_Month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_Month(a)
                        DurationCount = DurationCount + 1
                    Next
                End If
            Else

                ' Gregorian mode applies the same four cases, reading month numbers with
                ' Val_date_month and names with Full_date_month.
                If Val_date_month(ReportFilters(3)) > 3 And Val_date_month(ReportFilters(4)) > 4 Then
                    For a = Val_date_month(ReportFilters(3)) To Val_date_month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_date_month(a, False)
                        DurationCount = DurationCount + 1
                    Next
                ElseIf Val_date_month(ReportFilters(3)) < 4 And Val_date_month(ReportFilters(4)) < 4 Then
                    For a = Val_date_month(ReportFilters(3)) To Val_date_month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_date_month(a, False)
                        DurationCount = DurationCount + 1
                    Next
                ElseIf Val_date_month(ReportFilters(3)) > 3 And Val_date_month(ReportFilters(4)) < 4 Then
                    For a = Val_date_month(ReportFilters(3)) To 12
                        DurationArray(DurationCount) = Full_date_month(a, False)
                        DurationCount = DurationCount + 1
                    Next
                    For a = 1 To Val_date_month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_date_month(a, False)
                        DurationCount = DurationCount + 1
                    Next
                Else
                    For a = Val_date_month(ReportFilters(3)) To Val_date_month(ReportFilters(4))
                        DurationArray(DurationCount) = Full_date_month(a, False)
                        DurationCount = DurationCount + 1
                    Next

                End If

            End If


            ' Date values of the period bounds for the opening and closing balance queries; todate
            ' is the exclusive end, as in DateFilter.
            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                fromdate = Begining_Date(ReportFilters(3))
                todate = Ending_Date(ReportFilters(4))
            Else
                fromdate = Full_Date(ReportFilters(3))
                todate = Full_EndDate(ReportFilters(4))
            End If


            ' The balance queries also leave out voucher types 12 and 13, besides those excluded
            ' from the month figures. The condition carries its own leading "and" and the t1
            ' alias, so it can be appended directly.
            ExclVchType_SuppressVchType = ""
            If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
                ExclVchType_SuppressVchType = "and t1.vchtype not in(12,13,26,27,30,31,32,36)"
            Else
                ExclVchType_SuppressVchType = "and t1.vchtype not in(12,13,26,27,30,31,32,39,36)"
            End If

            ' Group lists come from Full_Group for fixed group codes. They are concatenated
            ' without separators, so each returned string must end with its own comma for the IN
            ' lists to parse.
            Group1 = "" & Full_Group(122) & ""
            Group2 = "" & Full_Group(123) & ""
            Group3 = "" & Full_Group(124) & ""
            Group4 = "" & Full_Group(126) & ""
            Group5 = "" & Full_Group(125) & ""
            Group6 = "" & Full_Group(127) & ""
            Group7 = "" & Full_Group(115) & ""
            Group8 = "" & Full_Group(108) & ""

            AllGroups = ""
            ' AllGroups covers all eight groups; the closing -1 keeps the IN list from ending in a
            ' comma or being empty.
            AllGroups = AllGroups & "" & Group1 & "" & Group2 & "" & Group3 & "" & Group4 & "" & Group5 & "" & Group6 & "" & Group7 & "" & Group8 & "-1"

            BalanceGroups = ""
            ' BalanceGroups covers only the first six groups; groups 7 and 8 get their own union
            ' parts below.
            BalanceGroups = BalanceGroups & "" & Group1 & "" & Group2 & "" & Group3 & "" & Group4 & "" & Group5 & "" & Group6 & "-1"

            clsRs_masteramount = New Recordset
            clsRs_masteramount2 = New Recordset

            Dim str As String

            ' Opening-balance query for the account code that MasterName2Code gives for
            ' ReportFilters(2). It is a union of four parts keyed on the account's parent group,
            ' and the loop below adds up opening (v12) and bal from whichever parts return a row.
            ' This first part is for accounts outside all eight groups and takes v12 plus the v8
            ' total of every qualifying posting before fromdate, with no lower date bound.
            str = " select * from (select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
            str = str & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
            str = str & " and parentgrp not in (" & AllGroups & ") "
            ' Second part, for the six balance groups: v12 plus postings from the books start
            ' onward and before fromdate. With whole-day dates, "dated greater than the day before
            ' books start" admits the books start day itself.
            str = str & " union all select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            str = str & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & BalanceGroups & ") "
            ' Third part applies the same books-start window to group 8.
            str = str & " union all select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            str = str & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & Group8 & "-1) "
            ' Fourth part, for group 7, sums no postings. Its bal is the ClosingStockValuenew
            ' amount with the latest date before the books start, picked by ordering dates
            ' descending and taking the top row.
            str = str & " union all select  "
            ' For group 7, v12 is counted only when Books_From_Date() equals the books start
            ' written as dd-MM-yyyy. The comparison is textual, so both sides must use that
            ' layout; otherwise this part contributes a literal 0.
            If Books_From_Date() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                str = str & "  v12 as opening "
            Else
                str = str & " 0 as opening "
            End If
            str = str & " ,(select top 1 amount from ClosingStockValuenew  where "
            str = str & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
            str = str & " and mastercode=master1.code  order by dated desc) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & Group7 & "-1) "
            str = str & " ) as v  "

            ' Result columns are opening, bal and code; either amount can be NULL, for example bal
            ' when the account has no qualifying postings.
            clsRs_masteramount = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)

            ' Only the ONE path uses this figure; the multi-account path resets MonthClosingValue
            ' for each account.
            MonthClosingValue = 0

            ' NULL values are skipped rather than added. For example, opening 5000 and bal -1200
            ' give MonthClosingValue 3800.
            While Not clsRs_masteramount.EOF

                If Not IsDBNull(clsRs_masteramount.Fields("opening").Value) Then MonthClosingValue = MonthClosingValue + clsRs_masteramount.Fields("opening").Value
                If Not IsDBNull(clsRs_masteramount.Fields("bal").Value) Then MonthClosingValue = MonthClosingValue + clsRs_masteramount.Fields("bal").Value

                clsRs_masteramount.MoveNext()
            End While

            TotalOpDr = 0

            ' Same four-part query with todate in place of fromdate, so TotalOpDr is the balance
            ' at the end of the period rather than at its start. The group 7 part is identical,
            ' since it depends on neither date.
            str = " select * from (select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
            str = str & " and t1.dated < " & SqlFormatter.FormatDate(todate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ""
            str = str & " and parentgrp not in (" & AllGroups & ") "
            str = str & " union all select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            str = str & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(todate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & BalanceGroups & ") "
            str = str & " union all select v12 as opening "
            str = str & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
            str = str & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(todate, 0, False) & " "
            str = str & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & Group8 & "-1) "
            str = str & " union all select  "
            If Books_From_Date() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                str = str & "  v12 as opening "
            Else
                str = str & " 0 as opening "
            End If
            str = str & " ,(select top 1 amount from ClosingStockValuenew  where "
            str = str & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
            str = str & " and mastercode=master1.code  order by dated desc) as bal "
            str = str & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " "
            str = str & " and parentgrp  in (" & Group7 & "-1) "
            str = str & " ) as v  "

            clsRs_closingbal = New Recordset
            clsRs_closingbal = AppGlobals.QueryExecutor.RunSqlQueryReturn(str, 1)
            ' Guarded by RecordCount, so an empty result skips the loop and TotalOpDr stays 0.
            If clsRs_closingbal.RecordCount > 0 Then
                While Not clsRs_closingbal.EOF
                    If Not IsDBNull(clsRs_closingbal.Fields("opening").Value) Then TotalOpDr = TotalOpDr + clsRs_closingbal.Fields("opening").Value
                    If Not IsDBNull(clsRs_closingbal.Fields("bal").Value) Then TotalOpDr = TotalOpDr + clsRs_closingbal.Fields("bal").Value

                    clsRs_closingbal.MoveNext()
                End While
            End If


            ' Only ONE mode shows these two balances in the labels; the other modes show an
            ' opening per account in the Op. Bal. column.
            If ReportFilters(0) = "ONE" Then

                Lbl_Header5.Text = "Opening Balance : " & ToCurrentFormat2(MonthClosingValue, Label11)
                Lbl_Footer4.Text = "Closing Amt. : " & ToCurrentFormat2(TotalOpDr, Label11)

            End If

            ' Header text chosen by mode; SELECTED has no branch, so Lbl_Header4 keeps the text it
            ' already had.
            If ReportFilters(0) = "ALL" Then
                Lbl_Header4.Text = "All Accounts"

            ElseIf ReportFilters(0) = "GROUP" Then
                Lbl_Header4.Text = "Group Name : " & ReportFilters(1)

            ElseIf ReportFilters(0) = "ONE" Then
                Lbl_Header4.Text = "Account Name : " & ReportFilters(2)


            ElseIf ReportFilters(0) = "CATEGORY" Then
                Lbl_Header4.Text = "Category Name : " & ReportFilters(2)

            End If


            AddDrCr = 0
            DrAmt = 0
            CrAmt = 0
            GrandTotal = 0
            ImpDr = 0
            tmpGrandTotal = 0
            ' Sentinel compared with each account code, so the first account row prints its name
            ' unless a code equals -9999.
            LastAbortedSortedId = -9999

            clsRs2 = New Recordset
            clsRs = New Recordset

            ' ONE path: a single block of month rows whose running balance starts from the
            ' MonthClosingValue computed above.
            If ReportFilters(0) = "ONE" Then
                ' Lists each distinct account with ordinary postings (trantype 0) in the period,
                ' with its name looked up as pname. It uses the same DateFilter and exclusions as
                ' the month figures, so an account with an opening balance but no postings in the
                ' period gets no rows.
                Selectcmd = " select * from (select mastercode1,(select name from master1 as v where v.code=m.mastercode1) as pname "
                Selectcmd = Selectcmd & " from tran2 as m where m.trantype=0 and m." & ExclVchType & "  and " & DateFilter & "  "
                If ReportFilters(0) = "ALL" Then
                    Selectcmd = Selectcmd & ""

                ElseIf ReportFilters(0) = "GROUP" Then
                    Selectcmd = Selectcmd & " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & Full_GroupByName(ReportFilters(1), False) & "-1))   "

                ElseIf ReportFilters(0) = "ONE" Then
                    ' Matches on either name or alias, with single quotes doubled so the text
                    ' stays inside the SQL literal; several accounts sharing that name or alias
                    ' each get their own block.
                    Selectcmd = Selectcmd & " and mastercode1 in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "') )   "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    Selectcmd = Selectcmd & " and mastercode1 in (" & ReportState.TempSelectedAccount & ")   "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    Selectcmd = Selectcmd & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "

                End If

                ' Grouping by mastercode1 inside the derived table gives one row per account, and
                ' the outer query orders the blocks by pname.
                Selectcmd = Selectcmd & " group by mastercode1 ) as v1 order by pname  "
                clsRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Selectcmd, 1)

                ' ProgressCounter is declared outside this method and restarts at 1 for each run.
                ProgressCounter = 1

                While Not clsRs.EOF

                    ' Stops before the next account when reportAbort is set, leaving the rows
                    ' already added in the list. This method only ever sets the flag to True, so
                    ' it must be cleared elsewhere before a new run, or the loop ends before the
                    ' first account.
                    If ReportState.reportAbort = True Then

                        Exit Sub

                    End If
                    ' Percentage of accounts reached. With 8 accounts, the third gives 3 / 8 * 100
                    ' = 37.5, which Visual Basic rounds to 38 when storing it into the integer
                    ' Value.
                    PrgressBar.Value = (ProgressCounter / clsRs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1


                    ' Every per-account total and all twenty-four buckets are cleared, so a month
                    ' with no rows for this account shows zero rather than the previous account's
                    ' figure.
                    AddDrCr = 0
                    ImpDr = 0
                    DrAmt = 0
                    CrAmt = 0
                    GrandTotal = 0
                    DrAprAmt = 0
                    DrMayAmt = 0
                    DrJunAmt = 0
                    DrJulAmt = 0
                    DrAugAmt = 0
                    DrSepAmt = 0
                    DrOctAmt = 0
                    DrNovAmt = 0
                    DrDecAmt = 0
                    DrJanAmt = 0
                    DrFebAmt = 0
                    DrMarAmt = 0
                    CrAprAmt = 0
                    CrMayAmt = 0
                    CrJunAmt = 0
                    CrJulAmt = 0
                    CrAugAmt = 0
                    CrSepAmt = 0
                    CrOctAmt = 0
                    CrNovAmt = 0
                    CrDecAmt = 0
                    CrJanAmt = 0
                    CrFebAmt = 0
                    CrMarAmt = 0

                    If ReportState.Comp_CompanyDateType = DateFormatTag Then
                        ' In Nepali mode, postings on days 1 to 15 count toward the previous
                        ' calendar month number. For example, day 10 of month 5 gives mon 4, while
                        ' day 20 of month 5 gives 5. MonMatch applies the same rule on both sides
                        ' of the correlated subqueries.
                        BroughtForward = " select  iif( day(dated) <= 15,month(dated) -1,month(dated) )  as mon,  "
                        MonMatch = "iif( day(m.dated) <= 15,month(m.dated) -1,month(m.dated) ) = iif( day(tran2.dated) <= 15,month(tran2.dated) -1,month(tran2.dated) )"

                    Else
                        ' Gregorian mode uses the calendar month number directly, on both sides.
                        BroughtForward = " select month(dated) as mon, "
                        MonMatch = "month(m.dated) = month(tran2.dated)"

                    End If


                    ' Debits are stored as negative v8 and credits as positive, so this subquery
                    ' returns a negative or NULL sum and the next one returns a positive or NULL
                    ' sum. A zero v8 falls in neither. Both subqueries match on the same month number
                    ' as the mon column (with the day-15 split in Nepali mode) alone within
                    ' DateFilter, so the period must not cover the same month number in two years.
                    BroughtForward = BroughtForward & " (select sum(v8) from tran2 as m where  m.v8<0 and m.trantype=0 and " & MonMatch & " and " & DateFilter & " and m." & ExclVchType & " and m.mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") ) as Dr,"
                    BroughtForward = BroughtForward & " (select sum(v8) from tran2 as m where  m.v8>0 and m.trantype=0 and " & MonMatch & " and " & DateFilter & " and m." & ExclVchType & " and m.mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") ) as Cr"

                    ' The outer rows come from this account's qualifying postings in the period;
                    ' with none, the recordset is empty and every bucket stays zero.
                    BroughtForward = BroughtForward & " from tran2 where trantype=0  and " & DateFilter & "  and " & ExclVchType & " and mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") "

                    BroughtForward = BroughtForward & " group by month(dated)"
                    ' Grouping by day as well gives one row per posting day. Each row still
                    ' carries its whole report month's Dr and Cr from the subqueries. The day grouping is
                    ' what the day-15 rule above works on.
                    BroughtForward = BroughtForward & ",day(dated)"
                    ' Order does not change the buckets, since each row is written to the bucket
                    ' its own month number selects.
                    BroughtForward = BroughtForward & " order by month(dated) "

                    clsRs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(BroughtForward, 1)

                    If clsRs2.RecordCount > 0 Then

                        While Not clsRs2.EOF
                            SubItem_Array(0) = ""
                            SubItem_Array(1) = ""
                            SubItem_Array(2) = ""
                            SubItem_Array(3) = ""
                            SubItem_Array(4) = ""
                            SubItem_Array(5) = ""
                            SubItem_Array(6) = ""
                            SubItem_Array(7) = ""
                            SubItem_Array(8) = ""
                            SubItem_Array(9) = ""
                            SubItem_Array(10) = ""

                            DrAmt = 0
                            CrAmt = 0

                            ' A NULL sum becomes zero; for example, a month with only credits
                            ' returns NULL for Dr.
                            If Not IsDBNull(clsRs2.Fields("dr").Value) Then DrAmt = clsRs2.Fields("dr").Value
                            If Not IsDBNull(clsRs2.Fields("cr").Value) Then CrAmt = clsRs2.Fields("cr").Value


                            ' Each row writes its month's totals into one bucket by assignment,
                            ' not addition, which holds because every day row of the same month
                            ' carries the same whole-month Dr and Cr. Nep_Month_No turns the mon
                            ' value into a bucket number, where 4 is the April bucket displayed as
                            ' Shrawan. A value outside 1 to 12 matches no branch and is dropped.
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                If Nep_Month_No(clsRs2.Fields(0).Value) = 4 Then
                                    DrAprAmt = DrAmt
                                    CrAprAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 5 Then
                                    DrMayAmt = DrAmt
                                    CrMayAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 6 Then
                                    DrJunAmt = DrAmt
                                    CrJunAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 7 Then
                                    DrJulAmt = DrAmt
                                    CrJulAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 8 Then
                                    DrAugAmt = DrAmt
                                    CrAugAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 9 Then
                                    DrSepAmt = DrAmt
                                    CrSepAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 10 Then
                                    DrOctAmt = DrAmt
                                    CrOctAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 11 Then
                                    DrNovAmt = DrAmt
                                    CrNovAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 12 Then
                                    DrDecAmt = DrAmt
                                    CrDecAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 1 Then
                                    DrJanAmt = DrAmt
                                    CrJanAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 2 Then
                                    DrFebAmt = DrAmt
                                    CrFebAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 3 Then
                                    DrMarAmt = DrAmt
                                    CrMarAmt = CrAmt

                                End If

                            Else

                                ' Gregorian mode uses the month number as the bucket number: 4 is
                                ' April and 1 is January.
                                If clsRs2.Fields(0).Value = 4 Then
                                    DrAprAmt = DrAmt
                                    CrAprAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 5 Then
                                    DrMayAmt = DrAmt
                                    CrMayAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 6 Then
                                    DrJunAmt = DrAmt
                                    CrJunAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 7 Then
                                    DrJulAmt = DrAmt
                                    CrJulAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 8 Then
                                    DrAugAmt = DrAmt
                                    CrAugAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 9 Then
                                    DrSepAmt = DrAmt
                                    CrSepAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 10 Then
                                    DrOctAmt = DrAmt
                                    CrOctAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 11 Then
                                    DrNovAmt = DrAmt
                                    CrNovAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 12 Then
                                    DrDecAmt = DrAmt
                                    CrDecAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 1 Then
                                    DrJanAmt = DrAmt
                                    CrJanAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 2 Then
                                    DrFebAmt = DrAmt
                                    CrFebAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 3 Then
                                    DrMarAmt = DrAmt
                                    CrMarAmt = CrAmt

                                End If

                            End If
                            clsRs2.MoveNext()
                        End While

                    End If

                    ' The running balance starts from the opening balance before fromdate.
                    GrandTotal = MonthClosingValue

                    ' Walks the months in DurationArray order, so the balance accumulates in
                    ' fiscal sequence.
                    For MonthIndex = 0 To 11
                        ' Comparing a String with Nothing is also true for an empty string, so
                        ' both unfilled and blank slots are skipped.
                        If DurationArray(MonthIndex) <> Nothing Then

                            If ReportState.Comp_CompanyDateType = DateFormatTag Then
                                ' This month's bounds, used only in the drill-down tag.
                                startdate1 = Begining_Date(DurationArray(MonthIndex))
                                enddate1 = Ending_Date(DurationArray(MonthIndex))

                                SubItem_Array(0) = DurationArray(MonthIndex)

                                ' Month names are matched literally, so they must be spelled
                                ' exactly as Full_Month returns them. Debit shows the negated
                                ' bucket and Credit shows its bucket as is, while the balance adds
                                ' both signed values. For example, opening 1000 with Dr -300 and
                                ' Cr 200 gives Debit 300, Credit 200 and balance 1000 - 300 + 200
                                ' = 900.
                                If DurationArray(MonthIndex) = "Shrawan" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrAprAmt * -1, 2)
                                    ' Footer totals are kept as formatted text. A blank one is
                                    ' seeded with 0, and each month's amount is added after CDbl
                                    ' reads the stored text back, so FormatAmount2 output must
                                    ' stay readable by CDbl. Debits of 300 and 450 in two months
                                    ' leave Throw_Total_Footer(1) at 750.
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrAprAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrAprAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrAprAmt, 2)
                                    ' GrandTotal carries over to the next listed month, so each
                                    ' Balance cell is the closing balance after all earlier months
                                    ' of the period.
                                    GrandTotal = GrandTotal + DrAprAmt + CrAprAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Bhadra" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrMayAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrMayAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrMayAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrMayAmt, 2)
                                    GrandTotal = GrandTotal + DrMayAmt + CrMayAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Aswin" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJunAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJunAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJunAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJunAmt, 2)
                                    GrandTotal = GrandTotal + DrJunAmt + CrJunAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Kartik" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJulAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJulAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJulAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJulAmt, 2)
                                    GrandTotal = GrandTotal + DrJulAmt + CrJulAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Mansir" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrAugAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrAugAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrAugAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrAugAmt, 2)
                                    GrandTotal = GrandTotal + DrAugAmt + CrAugAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Paush" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrSepAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrSepAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrSepAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrSepAmt, 2)
                                    GrandTotal = GrandTotal + DrSepAmt + CrSepAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Magh" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrOctAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrOctAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrOctAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrOctAmt, 2)
                                    GrandTotal = GrandTotal + DrOctAmt + CrOctAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Falgun" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrNovAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrNovAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrNovAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrNovAmt, 2)
                                    GrandTotal = GrandTotal + DrNovAmt + CrNovAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Chaitra" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrDecAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrDecAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrDecAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrDecAmt, 2)
                                    GrandTotal = GrandTotal + DrDecAmt + CrDecAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Baishakh" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJanAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJanAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJanAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJanAmt, 2)
                                    GrandTotal = GrandTotal + DrJanAmt + CrJanAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Jestha" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrFebAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrFebAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrFebAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrFebAmt, 2)
                                    GrandTotal = GrandTotal + DrFebAmt + CrFebAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "Asar" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrMarAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrMarAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrMarAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrMarAmt, 2)
                                    GrandTotal = GrandTotal + DrMarAmt + CrMarAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                End If

                            Else

                                startdate1 = Full_Date(DurationArray(MonthIndex))
                                enddate1 = Full_EndDate(DurationArray(MonthIndex))

                                SubItem_Array(0) = DurationArray(MonthIndex)

                                ' Gregorian month names follow the same steps, each reading the
                                ' bucket of its calendar month.
                                If DurationArray(MonthIndex) = "April" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrAprAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrAprAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrAprAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrAprAmt, 2)
                                    GrandTotal = GrandTotal + DrAprAmt + CrAprAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "May" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrMayAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrMayAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrMayAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrMayAmt, 2)
                                    GrandTotal = GrandTotal + DrMayAmt + CrMayAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "June" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJunAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJunAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJunAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJunAmt, 2)
                                    GrandTotal = GrandTotal + DrJunAmt + CrJunAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "July" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJulAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJulAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJulAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJulAmt, 2)
                                    GrandTotal = GrandTotal + DrJulAmt + CrJulAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "August" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrAugAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrAugAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrAugAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrAugAmt, 2)
                                    GrandTotal = GrandTotal + DrAugAmt + CrAugAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "September" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrSepAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrSepAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrSepAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrSepAmt, 2)
                                    GrandTotal = GrandTotal + DrSepAmt + CrSepAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "October" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrOctAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrOctAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrOctAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrOctAmt, 2)
                                    GrandTotal = GrandTotal + DrOctAmt + CrOctAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "November" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrNovAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrNovAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrNovAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrNovAmt, 2)
                                    GrandTotal = GrandTotal + DrNovAmt + CrNovAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "December" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrDecAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrDecAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrDecAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrDecAmt, 2)
                                    GrandTotal = GrandTotal + DrDecAmt + CrDecAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "January" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrJanAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrJanAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrJanAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrJanAmt, 2)
                                    GrandTotal = GrandTotal + DrJanAmt + CrJanAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "February" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrFebAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrFebAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrFebAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrFebAmt, 2)
                                    GrandTotal = GrandTotal + DrFebAmt + CrFebAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                ElseIf DurationArray(MonthIndex) = "March" Then
                                    SubItem_Array(1) = NumberToWords.FormatAmount2(DrMarAmt * -1, 2)
                                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                                    Throw_Total_Footer(1) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(1)) + (DrMarAmt * -1), 2)
                                    SubItem_Array(2) = NumberToWords.FormatAmount2(CrMarAmt, 2)
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount2(CDbl(Throw_Total_Footer(2)) + CrMarAmt, 2)
                                    GrandTotal = GrandTotal + DrMarAmt + CrMarAmt
                                    SubItem_Array(3) = ToCurrentFormat2(GrandTotal, Label11)

                                End If
                            End If

                            ' A new ListViewItem is built from the array for each month, so later
                            ' writes to SubItem_Array leave rows already added unchanged.
                            mainitem = New ListViewItem(SubItem_Array)
                            If ReportFilters(0) = "ONE" Then
                                ' The tag is a semicolon-delimited descriptor: report code
                                ' Rep5026, the account name, the month start, the month end less
                                ' one day (the stored end is exclusive), then fixed option fields.
                                ' Fields are positional. Here the name is the filter text from
                                ' ReportFilters(2), not the pname column.
                                mainitem.Tag = "Rep5026;" & ReportFilters(2) & ";" & startdate1 & ";" & DateAdd(DateInterval.Day, -1, enddate1) & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"
                            Else
                                mainitem.Tag = "Rep5026;" & clsRs.Fields("pname").Value & ";" & startdate1 & ";" & DateAdd(DateInterval.Day, -1, enddate1) & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N;"

                            End If
                            MastList.Items.Add(mainitem)

                        End If
                    Next

                    clsRs.MoveNext()

                End While


            Else

                ' Multi-account path: each matching account gets its own opening balance, month
                ' rows and a closing total block.
                Selectcmd = " select * from (select mastercode1,(select name from master1 as v where v.code=m.mastercode1) as pname "
                Selectcmd = Selectcmd & " from tran2 as m where m.trantype=0 and m." & ExclVchType & "  and " & DateFilter & "  "
                If ReportFilters(0) = "ALL" Then
                    Selectcmd = Selectcmd & ""

                ElseIf ReportFilters(0) = "GROUP" Then
                    ' Full_GroupByName supplies the group list for ReportFilters(1), closed with
                    ' -1 like the lists above.
                    Selectcmd = Selectcmd & " and mastercode1 in (select code from master1 where mastertype=2 and parentgrp in (" & Full_GroupByName(ReportFilters(1), False) & "-1))   "

                ElseIf ReportFilters(0) = "ONE" Then
                    Selectcmd = Selectcmd & " and mastercode1 in (select code from master1 where  mastertype=2  and (name='" & Replace(ReportFilters(2) & "", "'", "''") & "' or alias='" & Replace(ReportFilters(2) & "", "'", "''") & "') )   "
                ElseIf ReportFilters(0) = "SELECTED" Then
                    ' TempSelectedAccount goes into the IN list as is, so it must already be a
                    ' comma-separated list of account codes.
                    Selectcmd = Selectcmd & " and mastercode1 in (" & ReportState.TempSelectedAccount & ")   "
                ElseIf ReportFilters(0) = "CATEGORY" Then
                    ' Category mode keeps the accounts linked in mastercategory to the category
                    ' code for ReportFilters(2).
                    Selectcmd = Selectcmd & " and mastercode1 in(select mastercode from mastercategory where catecode in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & "))   "

                End If

                ' Same one-row-per-account grouping and name order as in the ONE path.
                Selectcmd = Selectcmd & " group by mastercode1 ) as v1 order by pname  "

                clsRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(Selectcmd, 1)


                ProgressCounter = 1
                TmpClosingDr = 0

                While Not clsRs.EOF

                    If ReportState.reportAbort = True Then

                        Exit Sub

                    End If
                    PrgressBar.Value = (ProgressCounter / clsRs.RecordCount) * 100
                    ProgressCounter = ProgressCounter + 1


                    ' MonthClosingValue is the per-account opening in this path, so it is cleared
                    ' here before the query below refills it.
                    AddDrCr = 0
                    ImpDr = 0
                    DrAmt = 0
                    CrAmt = 0
                    GrandTotal = 0
                    MonthClosingValue = 0
                    TmpClosingDr = 0

                    ' Same four-part opening-balance query as before the branch, keyed on this
                    ' account's mastercode1 instead of the name lookup and still bounded by
                    ' fromdate.
                    Cmd = " select * from (select v12 as opening "
                    Cmd = Cmd & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
                    Cmd = Cmd & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
                    Cmd = Cmd & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
                    Cmd = Cmd & " ,code from master1  where mastertype=2  and code=" & clsRs.Fields("mastercode1").Value & ""
                    Cmd = Cmd & " and parentgrp not in (" & AllGroups & ") "
                    Cmd = Cmd & " union all select v12 as opening "
                    Cmd = Cmd & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                    Cmd = Cmd & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
                    Cmd = Cmd & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
                    Cmd = Cmd & " ,code from master1  where mastertype=2  and code=" & clsRs.Fields("mastercode1").Value & " "
                    Cmd = Cmd & " and parentgrp  in (" & BalanceGroups & ") "
                    Cmd = Cmd & " union all select v12 as opening "
                    Cmd = Cmd & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
                    Cmd = Cmd & "and t1.dated > " & SqlFormatter.FormatDate(DateAdd(DateInterval.Day, -1, ReportState.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDate(fromdate, 0, False) & " "
                    Cmd = Cmd & " " & ExclVchType_SuppressVchType & "  group by  t1.mastercode1) as bal "
                    Cmd = Cmd & " ,code from master1  where mastertype=2  and code=" & clsRs.Fields("mastercode1").Value & " "
                    Cmd = Cmd & " and parentgrp  in (" & Group8 & "-1) "
                    Cmd = Cmd & " union all select  "
                    If Books_From_Date() = Format(ReportState.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                        Cmd = Cmd & "  v12 as opening "
                    Else
                        Cmd = Cmd & " 0 as opening "
                    End If
                    Cmd = Cmd & " ,(select top 1 amount from ClosingStockValuenew  where "
                    Cmd = Cmd & "  dated < " & SqlFormatter.FormatDate(ReportState.Comp_BooksFrom_Roman, 0, False) & "   "
                    Cmd = Cmd & " and mastercode=master1.code  order by dated desc) as bal "
                    Cmd = Cmd & " ,code from master1  where mastertype=2  and code=" & clsRs.Fields("mastercode1").Value & " "
                    Cmd = Cmd & " and parentgrp  in (" & Group7 & "-1) "
                    Cmd = Cmd & " ) as v  "

                    clsRs_masteramount2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(Cmd, 1)

                    ' Adds the non-NULL opening and bal values over the returned parts, as for the
                    ' single account.
                    While Not clsRs_masteramount2.EOF
                        If Not IsDBNull(clsRs_masteramount2.Fields("opening").Value) Then MonthClosingValue = MonthClosingValue + clsRs_masteramount2.Fields("opening").Value
                        If Not IsDBNull(clsRs_masteramount2.Fields("bal").Value) Then MonthClosingValue = MonthClosingValue + clsRs_masteramount2.Fields("bal").Value

                        clsRs_masteramount2.MoveNext()
                    End While

                    ' Buckets are cleared per account after the opening query, for the same reason
                    ' as in the ONE path.
                    DrAprAmt = 0
                    DrMayAmt = 0
                    DrJunAmt = 0
                    DrJulAmt = 0
                    DrAugAmt = 0
                    DrSepAmt = 0
                    DrOctAmt = 0
                    DrNovAmt = 0
                    DrDecAmt = 0
                    DrJanAmt = 0
                    DrFebAmt = 0
                    DrMarAmt = 0
                    CrAprAmt = 0
                    CrMayAmt = 0
                    CrJunAmt = 0
                    CrJulAmt = 0
                    CrAugAmt = 0
                    CrSepAmt = 0
                    CrOctAmt = 0
                    CrNovAmt = 0
                    CrDecAmt = 0
                    CrJanAmt = 0
                    CrFebAmt = 0
                    CrMarAmt = 0

                    ' Unlike the ONE path, this query uses calendar months with no day-15 split,
                    ' even in Nepali mode. It groups by month alone, so there is one row per
                    ' calendar month.
                    BroughtForward = " select month(dated) as mon, "

                    ' Dr and Cr match postings by calendar month number within DateFilter, so the
                    ' rule of the ONE path holds here too: the period must not cover the same
                    ' month number in two years.
                    BroughtForward = BroughtForward & " (select sum(v8) from tran2 as m where  m.v8<0 and m.trantype=0 and month(m.dated) = month(tran2.dated) and " & DateFilter & " and m." & ExclVchType & " and m.mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") ) as Dr,"
                    BroughtForward = BroughtForward & " (select sum(v8) from tran2 as m where  m.v8>0 and m.trantype=0 and month(m.dated) = month(tran2.dated) and " & DateFilter & " and m." & ExclVchType & " and m.mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") ) as Cr"

                    BroughtForward = BroughtForward & " from tran2 where trantype=0  and " & DateFilter & "  and " & ExclVchType & " and mastercode1 in (" & clsRs.Fields("mastercode1").Value & ") "

                    BroughtForward = BroughtForward & " group by month(dated) order by month(dated) "

                    clsRs2 = AppGlobals.QueryExecutor.RunSqlQueryReturn(BroughtForward, 1)

                    If clsRs2.RecordCount > 0 Then
                        While Not clsRs2.EOF
                            SubItem_Array(0) = ""
                            SubItem_Array(1) = ""
                            SubItem_Array(2) = ""
                            SubItem_Array(3) = ""
                            SubItem_Array(4) = ""
                            SubItem_Array(5) = ""
                            SubItem_Array(6) = ""
                            SubItem_Array(7) = ""
                            SubItem_Array(8) = ""
                            SubItem_Array(9) = ""
                            SubItem_Array(10) = ""

                            AddDrCr = 0
                            DrAmt = 0
                            CrAmt = 0

                            TmpClosingDr = GrandTotal

                            If Not IsDBNull(clsRs2.Fields("dr").Value) Then DrAmt = clsRs2.Fields("dr").Value
                            If Not IsDBNull(clsRs2.Fields("cr").Value) Then CrAmt = clsRs2.Fields("cr").Value

                            ' Mapping to buckets follows the ONE path: Nep_Month_No in Nepali mode
                            ' and the raw month number otherwise, with numbers outside 1 to 12
                            ' dropped.
                            If ReportState.Comp_CompanyDateType = DateFormatTag Then

                                If Nep_Month_No(clsRs2.Fields(0).Value) = 4 Then
                                    DrAprAmt = DrAmt
                                    CrAprAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 5 Then
                                    DrMayAmt = DrAmt
                                    CrMayAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 6 Then
                                    DrJunAmt = DrAmt
                                    CrJunAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 7 Then
                                    DrJulAmt = DrAmt
                                    CrJulAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 8 Then
                                    DrAugAmt = DrAmt
                                    CrAugAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 9 Then
                                    DrSepAmt = DrAmt
                                    CrSepAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 10 Then
                                    DrOctAmt = DrAmt
                                    CrOctAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 11 Then
                                    DrNovAmt = DrAmt
                                    CrNovAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 12 Then
                                    DrDecAmt = DrAmt
                                    CrDecAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 1 Then
                                    DrJanAmt = DrAmt
                                    CrJanAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 2 Then
                                    DrFebAmt = DrAmt
                                    CrFebAmt = CrAmt

                                ElseIf Nep_Month_No(clsRs2.Fields(0).Value) = 3 Then
                                    DrMarAmt = DrAmt
                                    CrMarAmt = CrAmt

                                End If

                            Else

                                If clsRs2.Fields(0).Value = 4 Then
                                    DrAprAmt = DrAmt
                                    CrAprAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 5 Then
                                    DrMayAmt = DrAmt
                                    CrMayAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 6 Then
                                    DrJunAmt = DrAmt
                                    CrJunAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 7 Then
                                    DrJulAmt = DrAmt
                                    CrJulAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 8 Then
                                    DrAugAmt = DrAmt
                                    CrAugAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 9 Then
                                    DrSepAmt = DrAmt
                                    CrSepAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 10 Then
                                    DrOctAmt = DrAmt
                                    CrOctAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 11 Then
                                    DrNovAmt = DrAmt
                                    CrNovAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 12 Then
                                    DrDecAmt = DrAmt
                                    CrDecAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 1 Then
                                    DrJanAmt = DrAmt
                                    CrJanAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 2 Then
                                    DrFebAmt = DrAmt
                                    CrFebAmt = CrAmt

                                ElseIf clsRs2.Fields(0).Value = 3 Then
                                    DrMarAmt = DrAmt
                                    CrMarAmt = CrAmt

                                End If

                            End If
                            clsRs2.MoveNext()
                        End While

                    End If


                    TotalClosingDr = 0
                    TotalClosingCr = 0


                    ' Buckets hold only postings inside DateFilter, so these sums are the period's
                    ' debit and credit totals; the debit sum stays negative until it is displayed.
                    TotalClosingDr = DrAprAmt + DrMayAmt + DrJunAmt + DrJulAmt + DrAugAmt + DrSepAmt + DrOctAmt + DrNovAmt + DrDecAmt + DrJanAmt + DrFebAmt + DrMarAmt
                    TotalClosingCr = CrAprAmt + CrMayAmt + CrJunAmt + CrJulAmt + CrAugAmt + CrSepAmt + CrOctAmt + CrNovAmt + CrDecAmt + CrJanAmt + CrFebAmt + CrMarAmt


                    ' One row per period month, where each row's Op. Bal. equals the previous
                    ' row's Balance.
                    For MonthIndex = 0 To 11
                        If DurationArray(MonthIndex) <> Nothing Then

                            If ReportState.Comp_CompanyDateType = DateFormatTag Then

                                startdate1 = Begining_Date(DurationArray(MonthIndex))
                                enddate1 = Ending_Date(DurationArray(MonthIndex))


                                ' The account name appears on the first month row only; later rows
                                ' of the same account leave column 0 blank, because
                                ' LastAbortedSortedId, set just after this test, already holds its
                                ' code.
                                If LastAbortedSortedId <> clsRs.Fields("mastercode1").Value Then
                                    If Not IsDBNull(clsRs.Fields("pname").Value) Then SubItem_Array(0) = clsRs.Fields("pname").Value
                                Else
                                    SubItem_Array(0) = ""

                                End If

                                LastAbortedSortedId = clsRs.Fields("mastercode1").Value


                                SubItem_Array(1) = DurationArray(MonthIndex)

                                ' TmpClosingDr keeps the balance before this month, and GrandTotal
                                ' is rebuilt from it below.
                                TmpClosingDr = GrandTotal

                                If DurationArray(MonthIndex) = "Shrawan" Then

                                    ' Op. Bal. is MonthClosingValue plus GrandTotal. On an
                                    ' account's first listed month, GrandTotal is 0 and the cell
                                    ' shows the opening; afterwards MonthClosingValue is 0 and the
                                    ' cell shows the previous closing. For example, opening 500
                                    ' with Dr -200 and Cr 50 closes at 350; the next month opens
                                    ' at 0 + 350 and, with Dr -100, closes at 250.
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    ' Debit and Credit cells here use toamount with the QtyDecimal
                                    ' setting for the number of decimals, whereas the Total row
                                    ' uses FormatAmount2 with two.
                                    SubItem_Array(3) = toamount(DrAprAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrAprAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    ' Closing = opening (non-zero on the first month only) +
                                    ' signed debit + signed credit + previous closing.
                                    GrandTotal = MonthClosingValue + DrAprAmt + CrAprAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    ' Zeroing after first use keeps the opening from being added
                                    ' again in later months.
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Bhadra" Then

                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrMayAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrMayAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrMayAmt + CrMayAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Aswin" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJunAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJunAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJunAmt + CrJunAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Kartik" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJulAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJulAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJulAmt + CrJulAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Mansir" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrAugAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrAugAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrAugAmt + CrAugAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Paush" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrSepAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrSepAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrSepAmt + CrSepAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Magh" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrOctAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrOctAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrOctAmt + CrOctAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Falgun" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrNovAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrNovAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrNovAmt + CrNovAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Chaitra" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrDecAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrDecAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrDecAmt + CrDecAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Baishakh" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJanAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJanAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJanAmt + CrJanAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Jestha" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrFebAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrFebAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrFebAmt + CrFebAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "Asar" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrMarAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrMarAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrMarAmt + CrMarAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                End If

                            Else

                                ' Gregorian mode repeats the naming, running-balance and reset
                                ' steps using calendar month names.
                                startdate1 = Full_Date(DurationArray(MonthIndex))
                                enddate1 = Full_EndDate(DurationArray(MonthIndex))

                                If LastAbortedSortedId <> clsRs.Fields("mastercode1").Value Then
                                    If Not IsDBNull(clsRs.Fields("pname").Value) Then SubItem_Array(0) = clsRs.Fields("pname").Value
                                Else
                                    SubItem_Array(0) = ""

                                End If

                                LastAbortedSortedId = clsRs.Fields("mastercode1").Value

                                SubItem_Array(1) = DurationArray(MonthIndex)

                                TmpClosingDr = GrandTotal

                                If DurationArray(MonthIndex) = "April" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrAprAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrAprAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrAprAmt + CrAprAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "May" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrMayAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrMayAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrMayAmt + CrMayAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "June" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJunAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJunAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJunAmt + CrJunAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "July" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJulAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJulAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJulAmt + CrJulAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "August" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrAugAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrAugAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrAugAmt + CrAugAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "September" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrSepAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrSepAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrSepAmt + CrSepAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "October" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrOctAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrOctAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrOctAmt + CrOctAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "November" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrNovAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrNovAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrNovAmt + CrNovAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "December" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrDecAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrDecAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrDecAmt + CrDecAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                ElseIf DurationArray(MonthIndex) = "January" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrJanAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrJanAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrJanAmt + CrJanAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "February" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrFebAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrFebAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrFebAmt + CrFebAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0
                                ElseIf DurationArray(MonthIndex) = "March" Then
                                    SubItem_Array(2) = ToCurrentFormat2(MonthClosingValue + GrandTotal, Label11)
                                    SubItem_Array(3) = toamount(DrMarAmt * -1, AppGlobals.InventorySettings.QtyDecimal)
                                    SubItem_Array(4) = toamount(CrMarAmt, AppGlobals.InventorySettings.QtyDecimal)
                                    GrandTotal = MonthClosingValue + DrMarAmt + CrMarAmt + TmpClosingDr
                                    SubItem_Array(5) = ToCurrentFormat2(GrandTotal, Label11)
                                    MonthClosingValue = 0

                                End If
                            End If

                            mainitem = New ListViewItem(SubItem_Array)
                            If ReportFilters(0) = "ONE" Then
                                mainitem.Tag = "Rep5026;" & ReportFilters(2) & ";" & startdate1 & ";" & DateAdd(DateInterval.Day, -1, enddate1) & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;"
                            Else
                                ' The tag uses the same layout as in the ONE path, naming the
                                ' account by its pname and spanning this month with the end date
                                ' less one day.
                                mainitem.Tag = "Rep5026;" & clsRs.Fields("pname").Value & ";" & startdate1 & ";" & DateAdd(DateInterval.Day, -1, enddate1) & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;"

                            End If
                            MastList.Items.Add(mainitem)


                        End If
                    Next

                    tmpGrandTotal = ImpDr + DrAmt + CrAmt

                    ' Each account's block ends with four rows: a rule under Debit and Credit, the
                    ' Total row, another rule, and a blank spacer.
                    SubItem_Array(0) = ""
                    SubItem_Array(1) = ""
                    SubItem_Array(2) = ""
                    SubItem_Array(3) = "---------------"
                    SubItem_Array(4) = "---------------"
                    SubItem_Array(5) = ""
                    mainitem = New ListViewItem(SubItem_Array)
                    MastList.Items.Add(mainitem)

                    ' Total row: the debit sum is negated for display and the credit sum shown as
                    ' is, both with two decimals, while Op. Bal. and Balance stay blank.
                    SubItem_Array(0) = ""
                    SubItem_Array(1) = "Total"
                    SubItem_Array(2) = ""
                    SubItem_Array(3) = NumberToWords.FormatAmount2(TotalClosingDr * -1, 2)
                    SubItem_Array(4) = NumberToWords.FormatAmount2(TotalClosingCr, 2)
                    SubItem_Array(5) = ""
                    mainitem = New ListViewItem(SubItem_Array)
                    MastList.Items.Add(mainitem)

                    SubItem_Array(0) = ""
                    SubItem_Array(1) = ""
                    SubItem_Array(2) = ""
                    SubItem_Array(3) = "---------------"
                    SubItem_Array(4) = "---------------"
                    SubItem_Array(5) = ""
                    mainitem = New ListViewItem(SubItem_Array)
                    MastList.Items.Add(mainitem)

                    SubItem_Array(0) = ""
                    SubItem_Array(1) = ""
                    SubItem_Array(2) = ""
                    SubItem_Array(3) = ""
                    SubItem_Array(4) = ""
                    SubItem_Array(5) = ""
                    mainitem = New ListViewItem(SubItem_Array)
                    MastList.Items.Add(mainitem)

                    ' Moves to the next account; its opening, buckets and totals are all
                    ' recomputed from scratch.
                    clsRs.MoveNext()
                End While
            End If

            ' View settings are applied again once all rows are in.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            ' Both flags are raised on normal completion as well as in the guard, so the next
            ' caller sees the same state either way.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True


            ' The progress bar is hidden, and DoEvents lets the list and labels repaint before
            ' returning.
            PrgressBar.Visible = False
            Application.DoEvents()


        End If
    End Sub



End Class
