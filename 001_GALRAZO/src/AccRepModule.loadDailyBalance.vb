' Builds a daily-balance listing for one account in the ListView: a brought-forward row for the
' start of the range, then one row per day in the range whose net movement is non-zero, each
' showing the account's closing balance on that day. Control runs from a re-entry guard, through
' header and column setup, to an opening-balance query and then a per-day movement query whose
' loop runs one closing-balance query for each listed day. Flags in ReportOptions let a second
' click or an abort stop the build, and ListviewTotal computes the footer from the finished list.
' ReportFilters must hold the account name at index 0 and the from and to dates at 1 and 2.
Partial Public Class AccRepModule

    Public Sub loadDailyBalance(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' ReportReload is ByRef, so the caller keeps the running state between clicks. When the
        ' refresh box is ticked and a build is already marked as running, this call only raises
        ' the abort flags that the day loop below polls, then leaves without touching the list.
        If RefreshReport.Checked And ReportReload = True Then
            'While Running the Report if user Clicking Again ReportNuild Button Then..
            ReportOptions.tmpentercnt = True : ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            'Report Running First Time
            ReportReload = True
        End If
        LableHading.Text = "Daily Balance"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        '---------------------------------------------

        ReportHeading(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        '---------------------------------------------------------------------------------

        Dim BranchFilter As String = ""
        ' The branch filter limits only the first opening-balance branch, the one for accounts
        ' outside the TradingStr groups. The day queries below are not branch-filtered.
        If ReportOptions.ReportBranchName <> "ALL" Then
            If ReportOptions.ReportBranchGroup = "ONE" Then
                BranchFilter = BranchFilter & " and seriescode in (" & GetSeriesCodes(ReportOptions.ReportBranchName, False) & " ) "
            ElseIf ReportOptions.ReportBranchGroup = "GROUP" Then
                BranchFilter = BranchFilter & " and seriescode in (" & GetSeriesCodes(ReportOptions.ReportBranchName, True) & " ) "
            End If
        End If

        MastList.Columns.Add("Date", 150)
        MastList.Columns.Add("Debit Balance ", 450, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance ", 450, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        '--------------------------------------

        Dim VchtypeStr As String = " Vchtype not in (" & 27 & "," & 26 & "," & 31 & ",36 "
        ' VchtypeStr always excludes types 27, 26, 31 and 36. Types 11, 4 and 5 are added unless
        ' pure-inventory vouchers are on and the matching issue, receipt or stock-transfer option
        ' is enabled. For example, pure inventory on with only material issue disabled gives "
        ' Vchtype not in (27,26,31,36 ,11 ) ". It is used only in the per-day closing query.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then VchtypeStr = VchtypeStr & "," & 11
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then VchtypeStr = VchtypeStr & "," & 4
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then VchtypeStr = VchtypeStr & "," & 5
        Else
            VchtypeStr = VchtypeStr & "," & 11 & "," & 4 & "," & 5
        End If

        VchtypeStr = VchtypeStr & " ) "
        Dim Throw_Value(2) As String
        Dim SubtractString As String

        Call LoadListCols("DailyBalances", MastList)

        SubtractString = ""

        ' SubtractString filters only the opening-balance query. It excludes 26, 27, 30, 31, 32
        ' and 36, and also 39 unless the job-work transfer-quantity option is enabled. Because it
        ' differs from VchtypeStr, the brought-forward row and the day rows leave out different
        ' voucher types.
        If InventorySettings.udtInvJobworkOutDet.EnableJobWorkOut_JobTranfQty = True Then
            SubtractString = "and t1.vchtype not in( 26,27,30,31,32,36)"
        Else
            SubtractString = "and t1.vchtype not in( 26,27,30,31,32,39,36)"
        End If


        Lbl_Header2.Text = "Account Name : " & ReportFilters(0)
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header3.Text = "From : " & FinancialYear(CDate(ReportFilters(1))) & " To : " & FinancialYear(CDate(ReportFilters(2)))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
        End If

        Dim TradingStr, ProfitLossStr As String
        Dim DirExpStr, IndirExpStr, DirIncStr, IndirIncStr, SalesStr, PurchaseStr, LoanLaibAlcStr, SecurAlcStr As String
        DirExpStr = "" & Partial_grpid(122) & ""
        IndirExpStr = "" & Partial_grpid(123) & ""
        DirIncStr = "" & Partial_grpid(124) & ""
        SalesStr = "" & Partial_grpid(126) & ""
        PurchaseStr = "" & Partial_grpid(125) & ""

        IndirIncStr = "" & Partial_grpid(127) & ""
        LoanLaibAlcStr = "" & Partial_grpid(115) & ""
        SecurAlcStr = "" & Partial_grpid(108) & ""

        TradingStr = ""
        ' The Partial_grpid pieces are joined with nothing between them and -1 is appended last,
        ' so the list is just -1 when every piece is empty. TradingStr covers all eight group
        ' lists, while ProfitLossStr takes only the first six and leaves out the loan and security
        ' ones.
        TradingStr = TradingStr & "" & DirExpStr & "" & IndirExpStr & "" & DirIncStr & "" & SalesStr & "" & PurchaseStr & "" & IndirIncStr & "" & LoanLaibAlcStr & "" & SecurAlcStr & "-1"

        ProfitLossStr = ""
        ProfitLossStr = ProfitLossStr & "" & DirExpStr & "" & IndirExpStr & "" & DirIncStr & "" & SalesStr & "" & PurchaseStr & "" & IndirIncStr & "-1"

        '===========================================================================
        'This following code added for TRAding a/c Groups for Opening should be Opening balance how much it is 
        Dim rsTmpSum As New ADODB.Recordset
        Dim SqlStr1 As String

        ' The opening query unions four branches for the chosen ledger, each giving master v12 as
        ' opening plus a bal column. An account outside the TradingStr groups takes every tran2 v8
        ' dated before the from date, with SubtractString and the branch filter applied.
        SqlStr1 = " select * from (select v12 as opening "
        SqlStr1 = SqlStr1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code  "
        SqlStr1 = SqlStr1 & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " "
        SqlStr1 = SqlStr1 & " " & SubtractString & " " & BranchFilter & " group by  t1.mastercode1) as bal "
        SqlStr1 = SqlStr1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & ""
        SqlStr1 = SqlStr1 & " and parentgrp not in (" & TradingStr & ") "

        ' Accounts in the ProfitLossStr groups count only entries from the books-start date up to
        ' the day before the from date. The condition dated greater than the books start minus one
        ' day is the same as dated on or after the books start.
        SqlStr1 = SqlStr1 & " union all select v12 as opening "
        SqlStr1 = SqlStr1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
        SqlStr1 = SqlStr1 & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " "
        SqlStr1 = SqlStr1 & " " & SubtractString & "  group by  t1.mastercode1) as bal "
        SqlStr1 = SqlStr1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & " "
        SqlStr1 = SqlStr1 & " and parentgrp  in (" & ProfitLossStr & ") "

        ' Accounts in the SecurAlcStr groups use the same books-start window as the ProfitLossStr
        ' branch, without the branch filter.
        SqlStr1 = SqlStr1 & " union all select v12 as opening "
        SqlStr1 = SqlStr1 & ", (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code "
        SqlStr1 = SqlStr1 & "and t1.dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " and t1.dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " "
        SqlStr1 = SqlStr1 & " " & SubtractString & "  group by  t1.mastercode1) as bal "
        SqlStr1 = SqlStr1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & " "
        SqlStr1 = SqlStr1 & " and parentgrp  in (" & SecurAlcStr & "-1) "

        SqlStr1 = SqlStr1 & " union all select  "

        ' For accounts in the LoanLaibAlcStr groups, v12 counts only when getPrevFinYearEndDate
        ' returns the books-start date in dd-MM-yyyy form; otherwise opening is 0. Here bal is the
        ' latest ClosingStockValuenew amount for the account dated before the books start.
        If getPrevFinYearEndDate() = Format(ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
            SqlStr1 = SqlStr1 & "  v12 as opening "
        Else
            SqlStr1 = SqlStr1 & " 0 as opening "
        End If
        SqlStr1 = SqlStr1 & " ,(select top 1 amount from ClosingStockValuenew  where "
        SqlStr1 = SqlStr1 & "  dated < " & SqlFormatter.FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
        SqlStr1 = SqlStr1 & " and mastercode=master1.code  order by dated desc) as bal "
        SqlStr1 = SqlStr1 & " ,code from master1  where mastertype=2  and code=" & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & " "
        SqlStr1 = SqlStr1 & " and parentgrp  in (" & LoanLaibAlcStr & "-1) "

        SqlStr1 = SqlStr1 & " ) as v  "

        rsTmpSum = QueryExecutor.RunSqlQueryReturn(SqlStr1, 1)

        Dim ClsStockItem As Double
        ClsStockItem = 0

        ' Opening and bal from every returned row are added, and nulls are skipped. For example,
        ' opening -2000 and bal 500 give -1500, which shows as 1500 in the Debit column.
        While rsTmpSum.EOF = False
            If IsDBNull(rsTmpSum.Fields("opening").Value) = False Then
                ClsStockItem = ClsStockItem + rsTmpSum.Fields("opening").Value
            End If

            If IsDBNull(rsTmpSum.Fields("bal").Value) = False Then
                ClsStockItem = ClsStockItem + rsTmpSum.Fields("bal").Value
            End If
            rsTmpSum.MoveNext()
        End While

        ' No brought-forward row is added when the query returns nothing or the sum is exactly
        ' zero, so the list then starts with the first day row.
        If rsTmpSum.RecordCount > 0 Then


            Throw_Value(0) = ""
            Throw_Value(1) = ""
            Throw_Value(2) = ""
            If ClsStockItem <> 0 Then

                Throw_Value(0) = ReportFilters(1)
                ' Zero and negative sums go to the Debit column as their absolute value, and
                ' positive sums go to Credit. The day rows below use the same split.
                If ClsStockItem <= 0 Then
                    Throw_Value(1) = NumberToWords.FormatAmount(ClsStockItem * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                Else
                    Throw_Value(2) = NumberToWords.FormatAmount(ClsStockItem, DefaultInfoSettings.CurrencyDecimalPlace)
                End If

                Dim Itm1 As New ListViewItem(Throw_Value)
                ' The tag is a semicolon-separated string carrying the account name and, for this
                ' row, the books-start date as both range dates. The displayed date is
                ' ReportFilters(1) as given, not formatted like the day rows.
                Itm1.Tag = "Rep5026;" & ReportFilters(0) & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                MastList.Items.Add(Itm1)

            End If


        End If


        Dim SqlStr As String

        ' This returns one row per distinct date in the inclusive from-to range, with that day's
        ' net v8 for the account across all voucher types, since no voucher-type filter is applied
        ' here.
        SqlStr = " select dated,sum(v8) as bal ,mastercode1, (select v12 from master1 where code = tran2.mastercode1) as opbal ,mastercode1 "
        SqlStr = SqlStr & " ,(select v6 from master1 where code=tran2.mastercode1) as DrCr "
        SqlStr = SqlStr & " from tran2 "
        SqlStr = SqlStr & " where mastercode1= " & MasterData.MasterName2Code(CStr(ReportFilters(0)), 2, 0) & "  "
        SqlStr = SqlStr & " and dated >= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(1)), 0, False) & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(2)), 0, False) & ""

        SqlStr = SqlStr & " group by dated,mastercode1"

        Dim rsmainstk As New ADODB.Recordset
        rsmainstk = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)


        ' ProgressCounter starts at 1 so that the first day already moves the bar. For example,
        ' with 4 days the bar reads 25, 50, 75 and 100.
        ProgressCounter = 1

        Dim Bal As Double
        Bal = 0
        While rsmainstk.EOF = False
            ' An abort exits at once. The rows added so far stay in the list, the progress bar
            ' stays visible and the footer is not recomputed.
            If ReportOptions.reportAbort = True Then Exit Sub

            PrgressBar.Value = (ProgressCounter / rsmainstk.RecordCount) * 100
            ProgressCounter = ProgressCounter + 1
            Bal = 0
            If IsDBNull(rsmainstk.Fields("bal").Value) = False Then
                Bal = rsmainstk.Fields("bal").Value
            End If
            ' Days whose entries net to zero over all voucher types get no row, so only days with
            ' a non-zero net movement are listed.
            If Bal <> 0 Then

                Dim sql As String

                ' Each day's balance is recalculated from scratch as master v12 plus every tran2
                ' v8 up to and including that date, for profit and loss accounts only from the
                ' books start, as in the brought-forward row. Voucher types in VchtypeStr are left
                ' out. This runs one query per listed day.
                sql = "select sum(v12) as Cls from (select v12 from master1 where code=" & rsmainstk.Fields("mastercode1").Value & " union all select v8 from tran2 where mastercode1=" & rsmainstk.Fields("mastercode1").Value & " and " & VchtypeStr & ""
                sql = sql & " and dated <=" & SqlFormatter.FormatDateLiteral(CDate(rsmainstk.Fields("dated").Value), 0, False) & ""
                sql = sql & " and (dated > " & SqlFormatter.FormatDateLiteral(DateAdd(DateInterval.Day, -1, ReportOptions.Comp_BooksFrom_Roman), 0, False) & " or mastercode1 not in (select code from master1 where parentgrp in (" & ProfitLossStr & ")))"
                sql = sql & ") as v"


                Dim rs As New ADODB.Recordset
                rs = QueryExecutor.RunSqlQueryReturn(sql, 1)

                Dim Bal1 As Double
                Bal1 = 0

                ' Bal1 is reset only once per day, so a null Cls leaves it at 0, which then lands
                ' in the Debit column as a zero amount.
                While rs.EOF = False
                    Throw_Value(0) = ""
                    Throw_Value(1) = ""
                    Throw_Value(2) = ""

                    If IsDBNull(rs.Fields("Cls").Value) = False Then
                        Bal1 = rs.Fields("Cls").Value
                    End If

                    If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                        Throw_Value(0) = FinancialYear(CDate(rsmainstk.Fields("dated").Value))
                    Else
                        Throw_Value(0) = Format(rsmainstk.Fields("dated").Value, "dd-MM-yyyy")
                    End If

                    If Bal1 <= 0 Then
                        Throw_Value(1) = NumberToWords.FormatAmount(Bal1 * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        Throw_Value(2) = NumberToWords.FormatAmount(Bal1, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    Dim Itm1 As New ListViewItem(Throw_Value)
                    ' Each day row's tag repeats that day's date as both range dates, in
                    ' dd-MM-yyyy form.
                    Itm1.Tag = "Rep5026;" & ReportFilters(0) & ";" & Format(rsmainstk.Fields("dated").Value, "dd-MM-yyyy") & ";" & Format(rsmainstk.Fields("dated").Value, "dd-MM-yyyy") & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
                    MastList.Items.Add(Itm1)

                    rs.MoveNext()
                End While

            End If

            rsmainstk.MoveNext()
        End While


        ' ListviewTotal receives the filled list, and its result replaces the caller's footer
        ' array through the ByRef parameter.
        Throw_Total_Footer = ListviewTotal(MastList, Throw_Total_Footer)

        ' A normal finish raises the same flags as the re-entry path and hides the progress bar.
        ' DoEvents then lets pending window messages run before the method returns.
        ReportOptions.tmpentercnt = True : ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
