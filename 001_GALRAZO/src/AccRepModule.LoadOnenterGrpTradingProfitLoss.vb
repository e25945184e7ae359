' Fills a ListView with the balance of every group and account directly under the group named in
' ReportFilters(0), putting each negative balance in the Debit column and each positive one in the
' Credit column. One query lists the children of that group; a subgroup (mastertype 1) gets a
' second query that totals the accounts beneath it, while an account (mastertype 2) uses the sum
' already joined into the first query. The master's v12 value is included only when the From date
' is not later than ReportOptions.Comp_BooksFrom. Running totals go into Throw_Total_Footer(2) and
' (3), and ReportOptions.reportAbort and tmpentercnt are set on finishing so that an abort request
' or another load can see the report is done.
Option Strict Off
Option Explicit On
Imports ADODB
Partial Public Class AccRepModule
    Public Sub LoadOnenterGrpTradingProfitLoss(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim rstMast As ADODB.Recordset
        Dim ItmX As System.Windows.Forms.ListViewItem
        Dim sagCmd As String
        Dim Month1 As Object
        Dim Month2 As Object
        Dim Days As Integer
        Dim TrnDt As ADODB.Recordset
        Dim opbalstr As String
        Dim openingBalance As Double
        Dim ProcessList() As String
        ' When the refresh box is ticked and an earlier call has already set ReportReload, the
        ' call only marks the report finished, hides the progress bar and returns without
        ' rebuilding the list.
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Group Detail"
        MastList.Items.Clear()
        MastList.Refresh()
        MastList.Columns.Clear()
        Call ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Particular", 350, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 200, HorizontalAlignment.Left)
        MastList.Columns.Add("Debit Balance", 250, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 250, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call LoadSettings("OnenterGrpTradingProfitLoss", MastList)
        ' Eleven slots are allocated, but only the first four are filled, one for each column;
        ' they are blanked before each row so that a debit row does not keep a credit value from
        ' the previous row.
        ReDim ProcessList(10)
        Call ResetHeaderFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        ' ReportFilters holds the group name at index 0 and the From and To dates at indexes 1 and
        ' 2.
        Lbl_Header4.Text = "Group Name : " & ReportFilters.Item(0)
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            Lbl_Header5.Text = "From : " & DateToString(CDate(ReportFilters.Item(1))) & " To : " & DateToString(CDate(ReportFilters.Item(2)))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        Days = 0
        ' Days is the gap from the books start to the From date. With books from 1 April and From
        ' 15 April, Days is 14, so v12 is left out of every balance below; when From equals the
        ' books start, Days is 0 and v12 is included.
        Days = DateDiff(DateInterval.Day, ReportOptions.Comp_BooksFrom, CDate(ReportFilters.Item(1)))
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            ' The two month names are used only in the drill-down tag of account rows.
            Month1 = (NepaliMonthName(MonthToNepali(Month(CDate(ReportFilters.Item(1))))))
            Month2 = (NepaliMonthName(MonthToNepali(Month(CDate(ReportFilters.Item(2))))))
        Else
            Month1 = MonthName(Month(CDate(ReportFilters.Item(1))))
            Month2 = MonthName(Month(CDate(ReportFilters.Item(2))))
        End If
        ' The correlated subquery t totals v8 over all tran2 rows of each child master. Sorting by
        ' mastertype lists the subgroups (type 1) ahead of the accounts (type 2).
        sagCmd = "select code,name,mastertype,v12,(select sum(v8) from tran2 where mastercode1=master1.code) as t from master1 where parentgrp in (" & MasterData.MasterName2Code(ReportFilters.Item(0), 1, 0) & ") order by mastertype,name"
        rstMast = New ADODB.Recordset
        rstMast = QueryExecutor.RunSqlQueryReturn(sagCmd, 1)
        ' ProgressCounter is shared state that starts at 1, so with 4 records the bar reads 25,
        ' 50, 75 and then 100.
        ProgressCounter = 1
        While rstMast.EOF = False
            ' The abort flag is checked once per row, and the recordset is closed before the early
            ' exit. The progress bar stays visible on this path.
            If ReportOptions.reportAbort = True Then
                rstMast.Close()
                Exit Sub
            Else
                PrgressBar.Value = (ProgressCounter / rstMast.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1
                ProcessList(0) = ""
                ProcessList(1) = ""
                ProcessList(2) = ""
                ProcessList(3) = ""
                If rstMast.Fields("mastertype").Value = 1 Then
                    If Days > 0 Then
                        ' The "-1" after the code list closes the IN clause. When Days is above 0,
                        ' only the v8 totals of the accounts under the subgroup are summed;
                        ' otherwise a UNION ALL adds their v12 totals, and the outer sum combines
                        ' both parts.
                        opbalstr = "select sum(v) as v1 from (select sum(v8) as v from  tran2 where mastercode1 in (select code from master1 where  parentgrp in (" & MasterNameToCode(rstMast.Fields("code").Value) & "-1))) as v"
                    Else
                        opbalstr = "select sum(v) as v1 from (select sum(v12) as v  from master1 where parentgrp in (" & MasterNameToCode(rstMast.Fields("code").Value) & "-1) union all  select sum(v8) as v from  tran2 where mastercode1 in (select code from master1 where  parentgrp in (" & MasterNameToCode(rstMast.Fields("code").Value) & "-1))) as v"

                    End If
                    TrnDt = New ADODB.Recordset
                    TrnDt = QueryExecutor.RunSqlQueryReturn(opbalstr, 1)
                    While TrnDt.EOF = False
                        ProcessList(0) = ""
                        ProcessList(1) = ""
                        ProcessList(2) = ""
                        ProcessList(3) = ""
                        ' A sum over no rows returns NULL, so a subgroup with no rows, or with a
                        ' net of zero, adds no row.
                        If Not IsDBNull(TrnDt.Fields("v1").Value) Then
                            If TrnDt.Fields("v1").Value <> 0 Then
                                ProcessList(0) = rstMast.Fields("name").Value
                                ProcessList(1) = "Group"
                                ' If v1 is -1500, the Debit column shows 1500 and footer slot 2
                                ' grows by 1500.
                                If TrnDt.Fields("v1").Value < 0 Then
                                    ProcessList(2) = NumberToWords.FormatAmount(TrnDt.Fields("v1").Value * -1, 2)
                                    ' An empty footer slot is seeded with 0 before the first
                                    ' addition. Each total is kept as a formatted string and read
                                    ' back with CDbl on every add.
                                    If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                        Throw_Total_Footer(2) = 0
                                    End If
                                    Throw_Total_Footer(2) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(2)) + CDbl((TrnDt.Fields("v1").Value) * -1), 2)
                                Else
                                    ProcessList(3) = NumberToWords.FormatAmount(TrnDt.Fields("v1").Value, 2)
                                    If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                        Throw_Total_Footer(3) = 0
                                    End If
                                    Throw_Total_Footer(3) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(3)) + CDbl(TrnDt.Fields("v1").Value), 2)
                                End If
                                ' Group rows are shown in blue. Their tag repeats this report's
                                ' key with the subgroup name and the same dates, so opening the
                                ' row runs this report again one level down.
                                ItmX = New System.Windows.Forms.ListViewItem(ProcessList)
                                ItmX.ForeColor = Color.Blue
                                ItmX.Tag = "OnenterGrpTradingProfitLoss;" & rstMast.Fields("name").Value & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";"
                                MastList.Items.Add(ItmX)
                            End If
                        End If
                        TrnDt.MoveNext()
                    End While
                    TrnDt.Close()
                ElseIf rstMast.Fields("mastertype").Value = 2 Then
                    ' For an account, t already holds its transaction total, so no second query is
                    ' needed.
                    openingBalance = 0
                    If Days > 0 Then
                        If Not IsDBNull(rstMast.Fields("t").Value) Then
                            openingBalance = rstMast.Fields("t").Value
                        Else
                            openingBalance = 0
                        End If
                    Else
                        If Not IsDBNull(rstMast.Fields("t").Value) Then
                            openingBalance = rstMast.Fields("v12").Value + rstMast.Fields("t").Value
                        Else
                            openingBalance = rstMast.Fields("v12").Value
                        End If
                    End If
                    If openingBalance <> 0 Then
                        ProcessList(0) = rstMast.Fields("name").Value
                        ProcessList(1) = "Account"

                        If CDbl(openingBalance) < 0 Then
                            ProcessList(2) = NumberToWords.FormatAmount(openingBalance * -1, 2)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            ' Here the footer string is added to a Double without CDbl; Option
                            ' Strict Off lets Visual Basic convert the string implicitly.
                            Throw_Total_Footer(2) = NumberToWords.FormatAmount(Throw_Total_Footer(2) + (CDbl(openingBalance) * -1), 2)
                        Else
                            ProcessList(3) = NumberToWords.FormatAmount(CDbl(openingBalance), 2)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = NumberToWords.FormatAmount(Throw_Total_Footer(3) + CDbl(openingBalance), 2)
                        End If
                        ItmX = New System.Windows.Forms.ListViewItem(ProcessList)
                        ' Account rows point instead to a "Monthlysummary" drill-down for the
                        ' account across Month1 to Month2.
                        ItmX.Tag = "Monthlysummary;ONE;;" & rstMast.Fields("name").Value & ";" & Month1 & ";" & Month2 & ";" & "N" & " "
                        MastList.Items.Add(ItmX)
                    End If
                End If

            End If
            ' Rows whose mastertype is neither 1 nor 2 are skipped, but the cursor still advances
            ' past them.
            rstMast.MoveNext()
        End While
        rstMast.Close()
        ' These flags are the same ones set by the early-return guard, so the next entry sees that
        ' the load has finished.
        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()

    End Sub
End Class
