' Fills a list view with a per-date ledger for one account, chosen by name or alias, covering
' entries before the month picked in the filters. The method clears and rebuilds the columns,
' derives a date cutoff from the books-start date and the chosen month, reads the account's stored
' v12 value and a pre-cutoff total from tran2, then groups tran2 rows with trantype 0 and adds one
' list row per group with debit, credit and a running balance. When the refresh box is ticked and
' ReportReload is already True, it only sets the shared ReportState flags and returns; a normal
' run ends by setting the same flags.
Partial Public Class AccRepModule
    Public Sub LoadMonthly_Acc_Open_Bal(ByRef LableHading As System.Windows.Forms.Label, ByRef Label11 As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        ' ReportReload is set to True on every run that continues, so a later call with the
        ' refresh box ticked stops here, hides the progress bar and returns without rebuilding the
        ' list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        Dim ColumnDetails_RatioAnalysis() As String
        Dim Item As System.Windows.Forms.ListViewItem
        Dim rsMaster As ADODB.Recordset
        Dim rsTrial_day_Load_Balance As ADODB.Recordset
        Dim rsCompany As ADODB.Recordset

        Dim sql As String
        Dim sql221 As String
        Dim sql2211 As String
        Dim CurrentBalance As Double
        Dim OpenBal As Object
        Dim Counter As Integer
        Dim OpeningBal As Object

        Dim Bal_Dat As Date
        Dim i_1 As Integer
        Dim j As Integer

        Dim AccName As String
        Dim AccFilter As String

        LableHading.Text = "Trial Balance"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        makeBlank(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        rsMaster = New ADODB.Recordset
        MastList.Columns.Add("Month", 150, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit (Dr)", 330, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit (Cr)", 330, HorizontalAlignment.Right)
        MastList.Columns.Add("Balance", 300, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        SetListViewLayout("monthlyAccOpeal", MastList)

        ReDim ColumnDetails_RatioAnalysis(10)
        makeBlank(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim BalDate As String
        BalDate = ""
        Bal_Dat = ReportState.Comp_BooksFrom
        ' Each of the 12 months after Comp_BooksFrom has its month name compared with
        ' ReportFilters(1), and the first match gives the cutoff. For example, books from 1 April
        ' and a filter of "June" match at i_1 = 2, giving 1 June, so only earlier entries count.
        ' The Access model needs a #MM/dd/yyyy# literal, and the other model gets a quoted
        ' yyyyMMdd string.
        For i_1 = 0 To 11
            If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, i_1, Bal_Dat)), False) Then
                If ActiveModel = "Acc_Model" Then
                    BalDate = "dated < #" & Format(DateAdd(DateInterval.Month, i_1, Bal_Dat), "MM\/dd\/yyyy") & "# "
                    Exit For
                Else
                    BalDate = "dated < '" & Format(DateAdd(DateInterval.Month, i_1, Bal_Dat), "yyyyMMdd") & "' "
                    Exit For
                End If
            End If
        Next
        ' Single quotes are doubled so the account name or alias can sit inside the SQL string
        ' literals below.
        AccFilter = Replace(ReportFilters(0) & "", "'", "''")
        sql2211 = "Select code,v12 from master1 where code in (select code from master1 where mastertype=2 and (name='" & AccFilter & "' or alias='" & AccFilter & "' ))"
        rsMaster = QueryExecutor.RunSqlQueryReturn(sql2211, 1)

        rsCompany = New ADODB.Recordset
        ' Sums v3 per matching account code for posted entries (trantype 0) dated before the
        ' cutoff.
        sql221 = "Select mastercode1,sum(v3) as bal from tran2 where mastercode1 in (select code from master1 where mastertype=2 and (name='" & AccFilter & "' or alias='" & AccFilter & "' )) and " & BalDate & "   and trantype = 0 group by mastercode1"
        rsCompany = QueryExecutor.RunSqlQueryReturn(sql221, 1)

        If rsCompany.RecordCount > 0 Then
            If Not IsDBNull(rsCompany.Fields("bal").Value) Then
                OpenBal = rsCompany.Fields("bal").Value
            Else
                OpenBal = 0
            End If
        Else
            OpenBal = 0
        End If

        ' v12 from the first matching master row is used as the opening balance, or 0 when no
        ' account matches.
        If rsMaster.EOF Then
            OpeningBal = 0
        Else
            OpeningBal = rsMaster.Fields("v12").Value
        End If
        Lbl_Header4.Text = "AccountName : " & ReportFilters(0)
        Lbl_Header5.Text = "Opening Bal : " & DisplayDrCr((OpeningBal), Label11)

        ' Rebuilds the same cutoff, with a leading space, for the grouped query.
        BalDate = ""
        For j = 0 To 11
            If ReportFilters(1) = MonthName(Month(DateAdd(DateInterval.Month, j, Bal_Dat)), False) Then
                If ActiveModel = "Acc_Model" Then
                    BalDate = " dated < " & "#" & Format(DateAdd(DateInterval.Month, j, Bal_Dat), "MM\/dd\/yyyy") & "# "
                    Exit For
                Else
                    BalDate = " dated < " & "'" & Format(DateAdd(DateInterval.Month, j, Bal_Dat), "yyyyMMdd") & "' "
                    Exit For
                End If
            End If
        Next

        rsTrial_day_Load_Balance = New ADODB.Recordset
        ' Rows are grouped by month, account code and exact date, so each list row is one day's
        ' total even though the first column shows only the month name. The two subqueries split
        ' that day's v3 into its negative part (debitbal) and its positive part (creditbal).
        sql = " SELECT month(dated), sum(v3) as bal, mastercode1, "
        sql = sql & " (select   sum(v3) from tran2 as t where t.mastercode1=tran2.mastercode1 and v3<0 and  t.dated =tran2.dated  and trantype = 0) AS debitbal, "
        sql = sql & " (select sum(v3) from tran2 as t where t.mastercode1=tran2.mastercode1 and v3>0 and  t.dated =tran2.dated   and trantype = 0) AS creditbal "
        sql = sql & " FROM tran2 "
        sql = sql & " WHERE mastercode1 in (select code from master1 where mastertype=2 and (name='" & AccFilter & "' or alias='" & AccFilter & "' )) and " & BalDate & "  and trantype = 0 "
        sql = sql & " GROUP BY month(dated), mastercode1, dated "

        rsTrial_day_Load_Balance = QueryExecutor.RunSqlQueryReturn(sql, 1)

        ' Counter is 1 only for the first row, so the stored opening balance enters the running
        ' total once. With an opening balance of 500 and row totals of -200 and 100, the Balance
        ' column shows 300, then 400.
        Counter = 1
        CurrentBalance = 0
        ProgressCounter = 1
        Do While Not rsTrial_day_Load_Balance.EOF
            If ReportState.reportAbort Then Exit Sub
            ' Progress is the share of rows handled. With 4 rows the bar reads 25, 50, 75, then
            ' 100.
            PrgressBar.Value = ((ProgressCounter / rsTrial_day_Load_Balance.RecordCount) * 100)
            ProgressCounter = ProgressCounter + 1
            ColumnDetails_RatioAnalysis(0) = ""
            ColumnDetails_RatioAnalysis(1) = ""
            ColumnDetails_RatioAnalysis(2) = ""
            ColumnDetails_RatioAnalysis(3) = ""
            ColumnDetails_RatioAnalysis(4) = ""

            If Not IsDBNull(rsTrial_day_Load_Balance.Fields("bal").Value) Then
                OpenBal = FormatAmount2(rsTrial_day_Load_Balance.Fields("bal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                OpenBal = 0
            End If
            If Counter = 1 Then
                CurrentBalance = CurrentBalance + OpeningBal + OpenBal
            Else
                CurrentBalance = CurrentBalance + OpenBal
            End If

            ColumnDetails_RatioAnalysis(0) = MonthNameIntLatterConvert(rsTrial_day_Load_Balance.Fields(0).Value, False)

            If Not IsDBNull(rsTrial_day_Load_Balance.Fields("debitbal").Value) Then
                ' Debit amounts come back negative from the subquery, so they are negated to show
                ' as positive figures.
                ColumnDetails_RatioAnalysis(1) = FormatAmount2(rsTrial_day_Load_Balance.Fields("debitbal").Value * -1, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                ' A day with no debit or no credit shows a formatted zero.
                ColumnDetails_RatioAnalysis(1) = FormatAmount2(0, 2)
            End If

            If Not IsDBNull(rsTrial_day_Load_Balance.Fields("creditbal").Value) Then
                ColumnDetails_RatioAnalysis(2) = FormatAmount2(rsTrial_day_Load_Balance.Fields("creditbal").Value, DefaultInfoSettings.CurrencyDecimalPlace)
            Else
                ColumnDetails_RatioAnalysis(2) = FormatAmount2(0, 2)
            End If
            ColumnDetails_RatioAnalysis(3) = DisplayDrCr(CurrentBalance, Label11)

            ' This label is rewritten on every row, so once the loop ends it shows the balance of
            ' the last row.
            Lbl_Footer4.Text = "Closing Bal : " & DisplayDrCr(CurrentBalance, Label11)
            AccName = MonthNameIntLatterConvert(rsTrial_day_Load_Balance.Fields(0).Value, False)

            Item = New System.Windows.Forms.ListViewItem(ColumnDetails_RatioAnalysis)
            ' The tag is a semicolon-separated string that packs a report code, the account name
            ' looked up from the row's code, the month name twice, a fixed mode label and a run of
            ' N flags.
            Item.Tag = "Rep5026;" & MasterData.MasterCode2Name(rsTrial_day_Load_Balance.Fields("mastercode1").Value) & ";" & AccName & ";" & AccName & ";" & "Name" & ";Single Account (Auto);N;N;N;N;N;N;"
            MastList.Items.Add(Item)
            rsTrial_day_Load_Balance.MoveNext()
            Counter = 2
        Loop

        ' Sets the same flags as the early exit and hides the progress bar, marking the load as
        ' finished.
        ReportState.tmpentercnt = True
        ReportState.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
        Exit Sub

    End Sub
End Class
