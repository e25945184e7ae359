' Builds a quarterly purchase report by account group in a WinForms ListView. When it is called
' again with the refresh box ticked after a load, it only raises the shared abort flags instead.
' For each account group it finds the ledgers under that group that appear in purchase
' transactions, then runs one month-grouped SQL query per ledger over the twelve months from the
' books start date. It folds those monthly sums into four quarter buckets and a total, writes them
' as one formatted row per group, and adds the same figures into Throw_Total_Footer as running
' column totals. AppGlobals.reportAbort is polled between groups and between result rows, so
' raising it stops the load partway.
Imports VB = Microsoft.VisualBasic
Imports ADODB
Imports System.Data.SQLite
Partial Public Class PurAnalysRepModule


    ''' <summary>
    ''' ReportFilters is read by index. Item 0 ("Y") turns on the MC filter and item 1 holds the MC
    ''' name. Item 3 chooses quantity plus amount ("Y") or amount only ("N"). Item 4 is "ALL" or a
    ''' single group, and item 5 holds that group's name. Item 2 is only copied into the row Tag.
    ''' ReportReload is ByRef, so the caller keeps the flag this method sets.
    ''' </summary>
    Public Sub loadPurchasePartyGroupWiseStandardQuarterly(ByRef LableHading As System.Windows.Forms.Label _
                                                    , ByRef PrgressBar As System.Windows.Forms.ProgressBar _
                                                    , ByRef MastList As System.Windows.Forms.ListView _
                                                    , ByRef ReportFilters As System.Collections.ArrayList _
                                                    , ByRef Throw_Total_Footer() As String _
                                                    , ByRef Lbl_Header2 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Header3 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Header4 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Header5 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Footer1 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Footer2 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Footer3 As System.Windows.Forms.Label _
                                                    , ByRef Lbl_Footer4 As System.Windows.Forms.Label _
                                                    , ByRef SelectedMaster() As String _
                                                    , ByRef RefreshReport As System.Windows.Forms.CheckBox _
                                                    , ByRef ReportReload As Boolean)
        Dim tmpReportRowCounter As Long

        ' A second call after a load, with the refresh box ticked, takes this branch and only
        ' signals the running load to stop. It adds no rows and clears none.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        Else
            ' Set before anything is built, so the next call with the box ticked goes to the abort
            ' branch above rather than starting another load.
            ReportReload = True
            LableHading.Text = "Standard - Quarterly"
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            LoadReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Index 0 is the first month of the books year. Only slots 0 to 11 are filled, even
            ' though each array has 13.
            Dim monthNames(12) As Object
            Dim quaters(12) As Object
            Dim mdate As Date = AppGlobals.Comp_BooksFrom
            Dim i As Integer = 0
            Do
                ' Mid keeps the first three letters of the month name, so "April" becomes "Apr".
                monthNames(i) = Mid(MonthName(Month(DateAdd(DateInterval.Month, i, mdate))), 1, 3)
                ' If Comp_BooksFrom falls in April, quaters holds 4,5,…,12,1,2,3. The bucketing
                ' below then treats April–June as Q1 and January–March as Q4.
                quaters(i) = Month(DateAdd(DateInterval.Month, i, mdate))
                i = i + 1
            Loop While i <= 11

            Dim rs As New Recordset
            MastList.Columns.Add("Account Name", 200, HorizontalAlignment.Left)
            ' The column layout must match the RowData indices filled later: indices 1 to 10 for
            ' "Y" and 1 to 5 for "N". Any other value leaves only the Account Name column.
            If ReportFilters(3) = "Y" Then
                MastList.Columns.Add("Q1 Qty.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Q2 Qty.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Q3 Qty.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Q4 Qty.", 90, HorizontalAlignment.Right)
                MastList.Columns.Add("Amt.", 90, HorizontalAlignment.Right)

                MastList.Columns.Add("Total Qty", 120, HorizontalAlignment.Right)
                MastList.Columns.Add("Total Amt", 120, HorizontalAlignment.Right)

            ElseIf ReportFilters(3) = "N" Then
                MastList.Columns.Add("Q1", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Q2", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Q3", 140, HorizontalAlignment.Right)
                MastList.Columns.Add("Q4", 140, HorizontalAlignment.Right)

                MastList.Columns.Add("Total Amt", 160, HorizontalAlignment.Right)
            End If
            MainModule.SetListViewColumns(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            MainModule.CreateReportSettingEntry("PurchasePartyGroupWiseStandardQuarterly", MastList)
            ' RowData has 101 slots, but each new group clears only slots 0 to 13.
            Dim RowData(100) As String


            MastList.BeginUpdate()
            Dim ListItm As New System.Windows.Forms.ListViewItem
            LoadReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

            ' Header 4 shows which group and MC the report is limited to, built from the same
            ' filter items that later shape the SQL.
            If ReportFilters(4) = "ALL" Then
                If ReportFilters(0) = "Y" Then
                    'groups=On, mc = on
                    Lbl_Header4.Text = "ALL Account Groups , MC : " & ReportFilters(1)
                Else
                    'groups=On, mc = Off
                    Lbl_Header4.Text = "ALL Account Groups , ALL MCs"
                End If
            Else
                If ReportFilters(0) = "Y" Then
                    'groups=On, mc = on
                    Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , MC : " & ReportFilters(1)
                Else
                    'groups=On, mc = Off
                    Lbl_Header4.Text = "Group : " & ReportFilters(5) & " , ALL MCs"
                End If
            End If

            Lbl_Header5.Text = "Quaterly"
            Dim AccountGroup As String
            If ReportFilters(4) = "ALL" Then
                ' Only master1 entries of type 1 with a non-zero parentgrp are listed as groups,
                ' so entries whose parentgrp is 0 never get a row.
                AccountGroup = "select code, name from master1 where mastertype=1 and parentgrp<>0"
            Else
                ' The group name from the filters is turned into its code and concatenated
                ' directly into the SQL text.
                AccountGroup = "select code, name from master1 where mastertype=1 and parentgrp<>0 and code=" & MasterData.MasterName2Code(ReportFilters(5), 1, 0) & ""
            End If

            Dim rs_pgrp As New Recordset
            rs_pgrp = QueryExecutor.RunSqlQueryReturn(AccountGroup, 1)
            ' The counter starts at 1 and is bumped after each update, so with 4 groups the bar
            ' reads 25, 50, 75 and then 100.
            tmpReportRowCounter = 1

            ' LedgerCode holds the code of the last group written, or the marker value set after
            ' each ledger query. It starts at 0.
            Dim LedgerCode As Long
            LedgerCode = 0

            While Not rs_pgrp.EOF

                ' This method never sets reportAbort back to False; finishing sets it True. If the
                ' flag is already True on entry, the loop stops at the first group.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    Exit Sub
                End If
                PrgressBar.Value = (tmpReportRowCounter / rs_pgrp.RecordCount) * 100
                tmpReportRowCounter = tmpReportRowCounter + 1

                ' In VB, a local declared inside a loop body without an initializer keeps its
                ' value between iterations. The reset block below is what zeroes these totals for
                ' each group.
                Dim Q1_AMT, Q2_AMT, Q3_AMT, Q4_AMT, Q1_QTY, Q2_QTY, Q3_QTY, Q4_QTY, Total_AMT, Total_QTY As Double
                ' The previous group's code, or the marker value, differs from the current group's
                ' code. So the cells and quarter totals are cleared before this group's figures
                ' are added.
                If LedgerCode = 999999999999999999 Or LedgerCode <> rs_pgrp.Fields("code").Value Then

                    RowData(0) = ""
                    RowData(1) = ""
                    RowData(2) = ""
                    RowData(3) = ""
                    RowData(4) = ""
                    RowData(5) = ""
                    RowData(6) = ""
                    RowData(7) = ""
                    RowData(8) = ""
                    RowData(9) = ""
                    RowData(10) = ""
                    RowData(11) = ""
                    RowData(12) = ""
                    RowData(13) = ""
                    Q1_AMT = 0
                    Q2_AMT = 0
                    Q3_AMT = 0
                    Q4_AMT = 0
                    Q1_QTY = 0
                    Q2_QTY = 0
                    Q3_QTY = 0
                    Q4_QTY = 0
                    Total_AMT = 0
                    Total_QTY = 0
                End If

                If LedgerCode <> rs_pgrp.Fields("code").Value Then
                    RowData(0) = rs_pgrp.Fields("name").Value
                End If
                ' This picks type-2 ledgers whose parentgrp is the current group and whose code
                ' appears as v150 in purchase rows (trantype 1, vchtype 2 or 10).
                Dim vouchercode As String = "select code from master1 where mastertype=2 and code in" & _
                                    "(select v150 from tran2 as t where t.trantype=1 and t.vchtype in (2,10)) and parentgrp in (" & rs_pgrp.Fields("code").Value & ")"

                Dim rs_vouchercode As New Recordset
                rs_vouchercode = QueryExecutor.RunSqlQueryReturn(vouchercode, 1)
                Dim sqlstr As String
                ' A group with no such ledger gets no row and adds nothing to the footer totals.
                If rs_vouchercode.RecordCount > 0 Then
                    While Not rs_vouchercode.EOF
                        sqlstr = " select * from(select "
                        ' Under "Acc_Model" the month column has no alias. The bucketing reads it
                        ' by position, Fields(0), so it works either way.
                        If AppModel = "Acc_Model" Then
                            sqlstr = sqlstr & " month(tran2.dated)"
                        Else
                            sqlstr = sqlstr & " month(tran2.dated) as m"
                        End If
                        ' The party name and code columns come from subqueries on the same ledger
                        ' code. They are returned with each month but are not read below.
                        sqlstr = sqlstr & ", sum(v151) as amt, sum(v145) as qty, (select name from master1 as m where m.code in (" & rs_vouchercode.Fields("code").Value & "))as party, "
                        sqlstr = sqlstr & " (select code from master1 as m where m.code in (" & rs_vouchercode.Fields("code").Value & "))as partycode "
                        ' The ledger code is matched against v80 here, while the ledger list above
                        ' was chosen through v150.
                        sqlstr = sqlstr & " from tran2 where vchtype in (2,10) and trantype=1  and v80 = " & rs_vouchercode.Fields("code").Value

                        ' With the MC filter on, rows are further limited to the MC whose code is
                        ' looked up from ReportFilters(1).
                        If ReportFilters(0) = "Y" Then
                            'groups=On, mc = on
                            sqlstr = sqlstr & "  and mastercode2 in (" & _
                                 MasterData.MasterName2Code(ReportFilters(1), 11, 0) & ") "
                        End If
                        ' The date range is half-open: from mdate up to, but not including, the
                        ' same day twelve months later. The outer filter on v.qty drops any month
                        ' whose quantity sums to zero, even if its amount does not.
                        sqlstr = sqlstr & " and tran2.dated >= ? and tran2.dated < ? group by month(tran2.dated)) as v where v.qty<>0"
                        ' The two values bind to the two ? placeholders in order: the start date,
                        ' then the end date.
                        rs = AccountingVoucherUDT.RunParamQuery(sqlstr, New Object() {mdate, DateAdd(DateInterval.Month, 12, mdate)})
                        ' LedgerCode is set to the marker value after each ledger query,
                        ' overwriting the previous group's code.
                        LedgerCode = 999999999999999999
                        If rs.RecordCount <> 0 Then
                            While Not rs.EOF
                                ' Checked for every month row, so an abort takes effect even
                                ' inside a group with many ledgers.
                                If AppGlobals.reportAbort = True Then
                                    MastList.EndUpdate()
                                    Exit Sub
                                End If

                                ' The query keeps to the twelve months from mdate, so each month
                                ' number stands for one month of the books year. Month numbers that
                                ' match none of the twelve entries are ignored.
                                If rs.Fields(0).Value = quaters(0) Or rs.Fields(0).Value = quaters(1) Or rs.Fields(0).Value = quaters(2) Then
                                    Q1_QTY = Q1_QTY + rs.Fields("qty").Value
                                    Q1_AMT = Q1_AMT + rs.Fields("amt").Value
                                    Total_QTY = Total_QTY + rs.Fields("qty").Value
                                    Total_AMT += rs.Fields("amt").Value

                                ElseIf rs.Fields(0).Value = quaters(3) Or rs.Fields(0).Value = quaters(4) Or rs.Fields(0).Value = quaters(5) Then
                                    Q2_QTY = Q2_QTY + rs.Fields("qty").Value
                                    Q2_AMT = Q2_AMT + rs.Fields("amt").Value
                                    Total_QTY = Total_QTY + rs.Fields("qty").Value
                                    Total_AMT += rs.Fields("amt").Value

                                ElseIf rs.Fields(0).Value = quaters(6) Or rs.Fields(0).Value = quaters(7) Or rs.Fields(0).Value = quaters(8) Then
                                    Q3_QTY = Q3_QTY + rs.Fields("qty").Value
                                    Q3_AMT = Q3_AMT + rs.Fields("amt").Value
                                    Total_QTY = Total_QTY + rs.Fields("qty").Value
                                    Total_AMT += rs.Fields("amt").Value

                                ElseIf rs.Fields(0).Value = quaters(9) Or rs.Fields(0).Value = quaters(10) Or rs.Fields(0).Value = quaters(11) Then
                                    Q4_QTY = Q4_QTY + rs.Fields("qty").Value
                                    Q4_AMT = Q4_AMT + rs.Fields("amt").Value
                                    Total_QTY = Total_QTY + rs.Fields("qty").Value
                                    Total_AMT += rs.Fields("amt").Value
                                End If
                                rs.MoveNext()

                            End While
                        End If
                        ' Each ledger's month result is closed before moving to the next ledger,
                        ' because rs is reused for every query.
                        rs.Close()

                        rs_vouchercode.MoveNext()
                    End While

                    ' Amount-only layout: cells 1 to 4 hold Q1 to Q4, and cell 5 holds the total.
                    If ReportFilters(3) = "N" Then

                        ' A zero quarter leaves its cell blank, as cleared above, and leaves the
                        ' footer total untouched.
                        If Q1_AMT <> 0 Then
                            RowData(1) = FormatAmount(Q1_AMT, 2)
                            ' The footer is kept as text. A blank slot becomes 0 first so CDbl can
                            ' read it. Each addition then reads the previous FormatAmount text
                            ' back with CDbl, so that text must stay something CDbl can parse.
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = FormatAmount((CDbl(Throw_Total_Footer(1)) + Q1_AMT), 2)
                        End If

                        If Q2_AMT <> 0 Then
                            RowData(2) = FormatAmount(Q2_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + Q2_AMT), 2)
                        End If

                        If Q3_AMT <> 0 Then
                            RowData(3) = FormatAmount(Q3_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount((CDbl(Throw_Total_Footer(3)) + Q3_AMT), 2)
                        End If

                        If Q4_AMT <> 0 Then
                            RowData(4) = FormatAmount(Q4_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(((CDbl(Throw_Total_Footer(4)) + Q4_AMT)), 2)
                        End If

                        If Total_AMT <> 0 Then
                            RowData(5) = FormatAmount(Total_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + Total_AMT, 2)
                        End If
                    ElseIf ReportFilters(3) = "Y" Then

                        ' Quantity-and-amount layout: odd cells 1, 3, 5 and 7 hold quarter
                        ' quantities, even cells 2, 4, 6 and 8 hold amounts, and cells 9 and 10
                        ' hold the totals. Footer slots use the same indices.
                        If Q1_QTY <> 0 Then
                            RowData(1) = FormatAmount(Q1_QTY, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(1))) = 0 Then
                                Throw_Total_Footer(1) = 0
                            End If
                            Throw_Total_Footer(1) = FormatAmount(((CDbl(Throw_Total_Footer(1)) + Q1_QTY)), 2)
                        End If

                        If Q1_AMT <> 0 Then
                            RowData(2) = FormatAmount(Q1_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(2))) = 0 Then
                                Throw_Total_Footer(2) = 0
                            End If
                            Throw_Total_Footer(2) = FormatAmount((CDbl(Throw_Total_Footer(2)) + Q1_AMT), 2)
                        End If

                        If Q2_QTY <> 0 Then
                            RowData(3) = FormatAmount(Q2_QTY, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(3))) = 0 Then
                                Throw_Total_Footer(3) = 0
                            End If
                            Throw_Total_Footer(3) = FormatAmount((CDbl(Throw_Total_Footer(3)) + Q2_QTY), 2)
                        End If

                        If Q2_AMT <> 0 Then
                            RowData(4) = FormatAmount(Q2_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(4))) = 0 Then
                                Throw_Total_Footer(4) = 0
                            End If
                            Throw_Total_Footer(4) = FormatAmount(((CDbl(Throw_Total_Footer(4)) + Q2_AMT)), 2)
                        End If

                        If Q3_QTY <> 0 Then
                            RowData(5) = FormatAmount(Q3_QTY, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(5))) = 0 Then
                                Throw_Total_Footer(5) = 0
                            End If
                            Throw_Total_Footer(5) = FormatAmount(CDbl(Throw_Total_Footer(5)) + Q3_QTY, 2)
                        End If

                        If Q3_AMT <> 0 Then
                            RowData(6) = FormatAmount(Q3_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(6))) = 0 Then
                                Throw_Total_Footer(6) = 0
                            End If
                            Throw_Total_Footer(6) = FormatAmount(CDbl(Throw_Total_Footer(6)) + Q3_AMT, 2)
                        End If

                        If Q4_QTY <> 0 Then
                            RowData(7) = FormatAmount(Q4_QTY, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(7))) = 0 Then
                                Throw_Total_Footer(7) = 0
                            End If
                            Throw_Total_Footer(7) = FormatAmount(CDbl(Throw_Total_Footer(7)) + Q4_QTY, 2)
                        End If

                        If Q4_AMT <> 0 Then
                            RowData(8) = FormatAmount(Q4_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(8))) = 0 Then
                                Throw_Total_Footer(8) = 0
                            End If
                            Throw_Total_Footer(8) = FormatAmount(CDbl(Throw_Total_Footer(8)) + Q4_AMT, 2)
                        End If

                        If Total_QTY <> 0 Then
                            RowData(9) = FormatAmount(Total_QTY, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(9))) = 0 Then
                                Throw_Total_Footer(9) = 0
                            End If
                            Throw_Total_Footer(9) = FormatAmount(CDbl(Throw_Total_Footer(9)) + Total_QTY, 2)
                        End If

                        If Total_AMT <> 0 Then
                            RowData(10) = FormatAmount(Total_AMT, 2)
                            If VB.Len(VB.Trim(Throw_Total_Footer(10))) = 0 Then
                                Throw_Total_Footer(10) = 0
                            End If
                            Throw_Total_Footer(10) = FormatAmount(CDbl(Throw_Total_Footer(10)) + Total_AMT, 2)
                        End If
                    End If
                    MainModule.AddDataToListView(MastList, RowData, 0, 1, 1, 1, rs_pgrp.Fields("code").Value)
                    ListItm = New System.Windows.Forms.ListViewItem(RowData)
                    ' The Tag carries a drill-down key built from
                    ' "PurchasePartyGroupWiseStandardQuarterly2;", filters 0 to 3, the group name
                    ' and "Y", each followed by a semicolon.
                    ListItm.Tag = "PurchasePartyGroupWiseStandardQuarterly2;" & ReportFilters(0) & ";" & _
                                                ReportFilters(1) & ";" & ReportFilters(2) & ";" & _
                                                ReportFilters(3) & ";" & rs_pgrp.Fields("name").Value & ";" & "Y" & ";"
                    ' Recording the group code here makes the reset check at the top of the loop
                    ' fire for the next group.
                    LedgerCode = rs_pgrp.Fields("code").Value
                    If LedgerCode = 999999999999999999 Or LedgerCode <> rs_pgrp.Fields("code").Value Then
                        MastList.Items.Add(ListItm)
                    End If

                    MastList.Items.Add(ListItm)
                End If
                ' The ledger list belongs to this group and is closed before moving on.
                rs_vouchercode.Close()

                rs_pgrp.MoveNext()
            End While
            rs_pgrp.Close()
            ' The list redraws only after EndUpdate. The early abort exits also call it, so rows
            ' added before the abort still show.
            MastList.EndUpdate()

            ' A finished load raises the same flags and hides the bar exactly as the abort branch
            ' does.
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

End Class
