' Builds a day-by-day summary for one account in a ListView, showing for each transaction date the
' balance brought forward, the day's debits and credits, and the resulting closing balance.
' loadDailySummary1 first decides from the refresh checkbox and ReportReload whether to skip the
' rebuild. It then resets the list, headers and footers through StockValuationReport helpers and
' runs one grouped query over tran2 to get per-date totals. For each date it runs a second union
' query to work out the balance before that date. Debit and credit totals build up in
' Throw_Total_Footer and are placed under the columns at the end. Shared flags in
' StockValuationReport.ReportOptions control branch filtering, the books-from date and early exit
' through reportAbort.
Partial Public Class AccRepModule

#Region "LOAD DAILY SUMMARY"
    Public Sub loadDailySummary1(ByRef LableHading As Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim FilterStr As String
        Dim masterOLd As Double
        Dim DailySummaryStr As String
        Dim BalanceStr As String
        Dim BalRs As ADODB.Recordset
        Dim Rs1 As ADODB.Recordset
        Dim listitem As ListViewItem
        Dim masterbal As Double
        Dim filter As String
        Dim grpFilter As String
        Dim filtrWhere As String
        Dim bsheet, PlSheet, Expense, Income, DbCrLeft, OtherGrp, ClsStockGrp, NonPlNonAssGrp As String
        Dim dr As Double, cr As Double
        Dim mnclbal As Double
        Dim columnshw As Boolean

        ' The rebuild is skipped only when the refresh box is checked and ReportReload is already
        ' True. In that case the run is marked aborted, the progress bar is hidden and the
        ' existing list stays as it is. Any other call sets ReportReload to True, so the next call
        ' with the box checked returns early.
        columnshw = (RefreshReport.Checked = True And ReportReload = True)
        If columnshw = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Daily Summary"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        StockValuationReport.HeadingFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        FilterStr = ""
        ' FilterStr limits transactions to the series codes of the selected branch. It stays
        ' empty, meaning no branch limit, when the branch is "ALL" or the branch group is neither
        ' "ONE" nor "GROUP".
        If StockValuationReport.ReportOptions.ReportBranchName <> "ALL" Then
            If StockValuationReport.ReportOptions.ReportBranchGroup = "ONE" Then
                FilterStr = FilterStr & " and seriescode in (" & StockValuationReport.ReturnSeriesName(StockValuationReport.ReportOptions.ReportBranchName, False) & " ) "
            ElseIf StockValuationReport.ReportOptions.ReportBranchGroup = "GROUP" Then
                FilterStr = FilterStr & " and seriescode in (" & StockValuationReport.ReturnSeriesName(StockValuationReport.ReportOptions.ReportBranchName, True) & " ) "
            End If
        End If
        MastList.Columns.Add("Date", 130, HorizontalAlignment.Left)
        MastList.Columns.Add("Opening Bal.", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit", 180, HorizontalAlignment.Right)
        MastList.Columns.Add("Closing Bal.", 180, HorizontalAlignment.Right)
        StockValuationReport.Set_ListWidth_HideColums("Dailysummary1", MastList)

        ' ReportFilters(0) is the account name, and ReportFilters(1) and (2) are the from and to
        ' dates. CDate throws if those dates cannot be parsed.
        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)

        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header4.Text = "From : " & StockValuationReport.Show_Formatted_Date_Common(CDate(ReportFilters(1))) & " To : " & StockValuationReport.Show_Formatted_Date_Common(CDate(ReportFilters(2)))
        Else
            Lbl_Header4.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If
        filtrWhere = ""
        ' The two exclusion lists differ only in vchtype 39, which is kept when the job-work
        ' transfer setting is on. The string uses the t1 alias, which is rewritten to tran2 for
        ' the per-date query.
        If AppGlobals.InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            filtrWhere = "and t1.vchtype not in(12,13,26,27,30,31,32,36)"
        Else
            filtrWhere = "and t1.vchtype not in(12,13,26,27,30,31,32,39,36)"
        End If
        masterOLd = 0
        cr = 0
        dr = 0
        mnclbal = 0
        Dim ROW(20) As String

        ' The inner query groups the account's tran2 rows in the date range by date and v8,
        ' sending negative v8 sums to dr and positive ones to cr. The outer query sums these per
        ' date. Example: rows of -500, -200 and 300 on one date give debit -700, credit 300 and
        ' amt -400.
        DailySummaryStr = " select Dated  ,sum(dr) as debit , sum(cr) as credit, sum(tranopn) as tranOpn ,  masteropn,sum(amt) as amt  from ("

        DailySummaryStr = DailySummaryStr & " select dated,iif (V8 <0,sum(v8) ,0) as dr,iif (V8 > 0,sum(v8) ,0) as cr,sum(v8) as amt, " & _
            " (select sum(v8) from tran2 as m where m.dated<tran2.dated and trantype=0 and mastercode1=  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " ) as tranOpn  "
        DailySummaryStr = DailySummaryStr & ", (select v12 from master1 where code=  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  )" & " as masterOpn" & _
                      " from tran2 where trantype=0 and mastercode1=  " & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & "  and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & _
                      " " & Replace(filtrWhere, "t1.", "tran2.") & " " & FilterStr & _
                      " group by dated , v8 "
        DailySummaryStr = DailySummaryStr & " ) as v   group by dated,masterOpn    order by dated"

        ' The group strings are joined with no separator before the final -1. The IN list is
        ' therefore valid only if each piece brings its own trailing comma, and it is just -1 when
        ' every piece is empty.
        bsheet = "" & StockValuationReport.GetGroupPKString(122) & ""
        PlSheet = "" & StockValuationReport.GetGroupPKString(123) & ""
        Expense = "" & StockValuationReport.GetGroupPKString(124) & ""
        Income = "" & StockValuationReport.GetGroupPKString(126) & ""
        DbCrLeft = "" & StockValuationReport.GetGroupPKString(125) & ""
        OtherGrp = "" & StockValuationReport.GetGroupPKString(127) & ""
        ClsStockGrp = "" & StockValuationReport.GetGroupPKString(115) & ""
        NonPlNonAssGrp = "" & StockValuationReport.GetGroupPKString(108) & ""

        filter = ""
        filter = filter & "" & bsheet & "" & PlSheet & "" & Expense & "" & Income & "" & DbCrLeft & "" & OtherGrp & "" & ClsStockGrp & "" & NonPlNonAssGrp & "-1"
        grpFilter = ""
        ' grpFilter leaves out the closing-stock and NonPlNonAssGrp groups, because each of those
        ' gets its own branch in the balance query.
        grpFilter = grpFilter & "" & bsheet & "" & PlSheet & "" & Expense & "" & Income & "" & DbCrLeft & "" & OtherGrp & "-1"

        BalRs = New ADODB.Recordset
        Rs1 = New ADODB.Recordset
        Rs1 = AppGlobals.QueryExecutor.RunSqlQueryReturn(DailySummaryStr, 1)
        ' ProgressCounter is not declared here, so it is shared class state. With 4 dates, the bar
        ' shows 25 on the first row and 100 on the last.
        ProgressCounter = 1
        Do While Not Rs1.EOF
            ' reportAbort is checked on every row so that another handler can stop a long build
            ' partway through.
            If StockValuationReport.ReportOptions.reportAbort = True Then
                Rs1.Close()
                Exit Sub
            End If

            PrgressBar.Value = (ProgressCounter / Rs1.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1

            ' The balance query is a union of four branches, and each returns the account row only
            ' when its parentgrp is in that branch's list. The first branch is for groups outside
            ' filter: it sums all earlier transactions with the branch filter applied and no
            ' books-from lower limit. The second and third branches cover grpFilter and
            ' NonPlNonAssGrp, summing from the books-from date onward without FilterStr. The
            ' fourth covers the closing-stock group.
            BalanceStr = " select * from (select v12 as opening "
            BalanceStr = BalanceStr & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  " & _
                        " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(Rs1.Fields("dated").Value), 0, False) & " " & _
                        " " & filtrWhere & "  " & FilterStr & _
                        "  group by  t1.mastercode1) as bal " & _
                     " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & ""
            BalanceStr = BalanceStr & " and parentgrp not in (" & filter & ") "
            BalanceStr = BalanceStr & " union all select v12 as opening "
            ' The condition dated > books-from minus one day works as dated >= books-from. For
            ' books starting 01-04, the limit becomes > 31-03.
            BalanceStr = BalanceStr & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code " & _
                        "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(Rs1.Fields("dated").Value), 0, False) & " " & _
                        " " & filtrWhere & _
                        "  group by  t1.mastercode1) as bal " & _
                     " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
            BalanceStr = BalanceStr & " and parentgrp  in (" & grpFilter & ") "
            BalanceStr = BalanceStr & " union all select v12 as opening "
            BalanceStr = BalanceStr & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code " & _
                        "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, StockValuationReport.ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(Rs1.Fields("dated").Value), 0, False) & " " & _
                        " " & filtrWhere & _
                        "  group by  t1.mastercode1) as bal " & _
                     " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
            BalanceStr = BalanceStr & " and parentgrp  in (" & NonPlNonAssGrp & "-1) "
            BalanceStr = BalanceStr & " union all select  "
            ' v12 counts as opening for the closing-stock branch only when the report's from date,
            ' compared as dd-MM-yyyy text, equals the books-from date. That branch's bal is the
            ' latest ClosingStockValuenew amount dated before the books-from date.
            If StockValuationReport.ReportFromDateText() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
                BalanceStr = BalanceStr & "  v12 as opening "
            Else
                BalanceStr = BalanceStr & " 0 as opening "
            End If
            BalanceStr = BalanceStr & " ,(select top 1 amount from ClosingStockValuenew  where "
            BalanceStr = BalanceStr & "  dated < " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
            BalanceStr = BalanceStr & " and mastercode=master1.code  order by dated desc) as bal "
            BalanceStr = BalanceStr & " ,code from master1  where mastertype=2  and code=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(0), 2, 0) & " "
            BalanceStr = BalanceStr & " and parentgrp  in (" & ClsStockGrp & "-1) "
            BalanceStr = BalanceStr & " ) as v  "

            BalRs = AppGlobals.QueryExecutor.RunSqlQueryReturn(BalanceStr, 1)
            ' masterbal adds opening and bal from every returned row and skips nulls. A date with
            ' no earlier transactions gives a null sum, which counts as zero.
            masterbal = 0
            Do While Not BalRs.EOF
                If Not IsDBNull(BalRs.Fields("opening").Value) Then masterbal = masterbal + BalRs.Fields("opening").Value
                If Not IsDBNull(BalRs.Fields("bal").Value) Then masterbal = masterbal + BalRs.Fields("bal").Value
                BalRs.MoveNext()
            Loop
            BalRs.Close()
            masterOLd = masterbal

            ROW(0) = ""
            ROW(1) = ""
            ROW(2) = ""
            ROW(3) = ""
            ROW(4) = ""
            If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
                ROW(0) = StockValuationReport.Show_Formatted_Date_Common(Rs1.Fields("dated").Value)
            Else
                ROW(0) = Format(Rs1.Fields("dated").Value, "dd-MM-yyyy")
            End If
            If masterOLd = 0 Then
                ROW(1) = NumberToWords.FormatAmount(0, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                ROW(1) = StockValuationReport.Regen_Currency(masterOLd, Label11)
            End If
            ' Debits come back negative from the query and are flipped here so they display as
            ' positive amounts.
            ROW(2) = NumberToWords.FormatAmount(Rs1.Fields("debit").Value * -1, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ' Footer totals are stored as formatted strings and read back with CDbl on every row,
            ' with a blank cell treated as 0. The formatted amount must therefore parse back
            ' cleanly.
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl(Rs1.Fields("debit").Value * -1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ROW(3) = NumberToWords.FormatAmount(Rs1.Fields("credit").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
            Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(Rs1.Fields("credit").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)

            ' The closing balance is the amount brought forward plus the day's net amt. Example:
            ' 1000 brought forward and amt -400 give 600.
            mnclbal = masterOLd + Rs1.Fields("amt").Value
            ROW(4) = StockValuationReport.Regen_Currency(mnclbal, Label11)
            listitem = New ListViewItem(ROW)

            ' The Tag carries semicolon-separated drill-down parameters for Rep5026, using this
            ' row's date as both the from and to date.
            listitem.Tag = "Rep5026;" & ReportFilters(0) & ";" & Rs1.Fields("dated").Value & ";" & Rs1.Fields("dated").Value & ";" & "Name;" & "Single Account (Auto);" & "N;" & "N;" & "N;" & "N;" & "N;" & "N;" & "All Entries;" & "N;" & "N;" & "N;" & "N;"
            MastList.Items.Add(listitem)

            Rs1.MoveNext()
        Loop
        Rs1.Close()
        MastList.View = View.Details

        ' The helper's returned array replaces the caller's Throw_Total_Footer through ByRef.
        Throw_Total_Footer = StockValuationReport.Place_ListView_ColumnTotal_With_HeadingName(MastList, Throw_Total_Footer)

        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' Column widths and hidden columns are applied again now that rows exist.
        StockValuationReport.Set_ListWidth_HideColums("Dailysummary1", MastList)

        ' Setting reportAbort at the end leaves the same finished state that the early exit at the
        ' top produces.
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

End Class
