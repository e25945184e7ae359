' Fills a ListView with a grouped trial balance, or cancels one that is loading. When
' RefreshReport is ticked and ReportReload is already set, it only raises the abort flags.
' Otherwise it resets the columns and sets the header labels from ReportFilters. It works out a
' cut-off date, then reads account groups one by one and gets each group's balance from one of
' several helpers chosen by group code and scope. It writes the balance as a debit or credit row
' and keeps running totals in Throw_Total_Footer. ReportOptions.reportAbort is shared between
' calls: one call can set it and stop the loop in a build that is still running.
Partial Public Class AccRepModule

    Public Sub LoadBal_Grp_trial(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As System.Collections.ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' This branch runs only when a build has already set ReportReload. It raises reportAbort,
        ' which the row loop of a running build checks, and DoEvents lets that loop see the flag.
        If RefreshReport.Checked And ReportReload = True Then
            ReportOptions.TmpEnterCnt = True ''TO Check the user Control Or Mouse Leaves the Report Windos
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
        Else
            ' Set before building, so the next call with RefreshReport ticked cancels this build
            ' instead of starting another.
            ReportReload = True
            LableHading.Text = "Trial Balance (Grouped)"
            ' Items and columns are cleared together so rows from an earlier report never sit
            ' under these new headings.
            MastList.Items.Clear()
            MastList.Columns.Clear()
            MastList.Refresh()
            AccReport_ShowHide_Footer_Headers_MainForm(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Dim Rs As ADODB.Recordset : Dim Rs1 As ADODB.Recordset
            Rs = New ADODB.Recordset : Rs1 = New ADODB.Recordset
            ' Three columns give name, debit and credit. Each row array below fills at most slots
            ' 0 to 2.
            MastList.Columns.Add("Account/Group Detail", 510, HorizontalAlignment.Left)
            MastList.Columns.Add("Debit Balance", 300, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 300, HorizontalAlignment.Right)

            CheckBoxAdd(MastList)
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True

            AccReportView("ClosingTrialGrpBalance", MastList)
            Dim row(4) As String
            Dim Str As String : Dim strDr As String : Dim strCR As String : Dim strLnk As String
            Dim strName As String
            Dim strOBal As String : Dim strGrp127 As String : Dim strGrp115 As String : Dim strGrp108 As String

            AccReport_ShowHide_Footer_Headers_MainForm(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            Lbl_Header2.Text = "All Groups "

            ' Slot 0 picks the date mode: "As On Date" reads the date in slot 2, and any other
            ' value reads the month text in slot 1. The company date type picks ConvDateToMN1 over
            ' plain dd-MM-yyyy.
            If ReportFilters(0) = "As On Date" Then
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    Lbl_Header3.Text = "Report as on Date : " & ConvDateToMN1(CDate(ReportFilters(2)))
                Else
                    Lbl_Header3.Text = "Report as on Date : " & Format(CDate(ReportFilters(2)), "dd-MM-yyyy")
                End If
            Else
                Lbl_Header3.Text = "Report as of Month : " & ReportFilters(1)
            End If

            ' Slot 7 picks opening or closing balance. The same value also moves the cut-off date
            ' back one day further down.
            If ReportFilters(7) = "Opening Balance" Then
                Lbl_Header5.Text = "Balance To Be Shown  :  Opening Bal."
            Else
                Lbl_Header5.Text = "Balance To Be Shown  :  Closing Bal."
            End If

            Dim strExcludeAdjustmentVch As String

            ' The list is left open so more voucher codes can be appended, and a later step closes
            ' it with ") ". With pure-inventory accounting off, the result is " and Vchtype not in
            ' (27,26,36 ,11,4,5 ) ".
            strExcludeAdjustmentVch = " and Vchtype not in (" & 27 & "," & 26 & ",36 "

            ' With pure-inventory accounting on, each of 11, 4 and 5 is excluded only when its
            ' matching pure-inventory option is disabled. With it off, all three are excluded.
            If InventorySettings.AccountingPureInventoryVch = True Then
                If Not (InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue) Then strExcludeAdjustmentVch = strExcludeAdjustmentVch & "," & 11
                If Not (InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece) Then strExcludeAdjustmentVch = strExcludeAdjustmentVch & "," & 4
                If Not (InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans) Then strExcludeAdjustmentVch = strExcludeAdjustmentVch & "," & 5
            Else
                strExcludeAdjustmentVch = strExcludeAdjustmentVch & "," & 11 & "," & 4 & "," & 5

            End If

            strExcludeAdjustmentVch = strExcludeAdjustmentVch & " ) "

            ''Debit Note 27 'Credit Note 26 'Opening Balance 36

            strDr = "" & GrpCloseGrpBal(122) & ""
            ' Concatenating with "" turns each GrpCloseGrpBal result into a String before it is
            ' stored.
            strCR = "" & GrpCloseGrpBal(123) & ""
            strLnk = "" & GrpCloseGrpBal(124) & ""
            strOBal = "" & GrpCloseGrpBal(126) & ""
            strName = "" & GrpCloseGrpBal(125) & ""
            strGrp127 = "" & GrpCloseGrpBal(127) & ""
            strGrp115 = "" & GrpCloseGrpBal(115) & ""
            strGrp108 = "" & GrpCloseGrpBal(108) & ""

            Dim strInit1, strInit2 As String

            strInit1 = ""
            strInit1 = strInit1 & "" & strDr & "" & strCR & "" & strLnk & "" & strOBal & "" & strName & "" & strGrp127 & "" & strGrp115 & "" & strGrp108 & "-1"
            strInit2 = ""
            strInit2 = strInit2 & "" & strDr & "" & strCR & "" & strLnk & "" & strOBal & "" & strName & "" & strGrp127 & "-1"

            Dim strFinal As String

            ' "Only Primary Group" lists only top-level groups (parentgrp=0). Any other value
            ' lists every group (mastertype=1). Both order by name.
            If ReportFilters(3) = "Only Primary Group" Then
                strFinal = " select code, name,v55,parentgrp from master1 where mastertype=1 and parentgrp=0 order by name"
            Else
                strFinal = " select code, name,v55,parentgrp from master1 where mastertype=1    order by name"
            End If

            Rs = QueryExecutor.RunSqlQueryReturn(strFinal, 1)

            Dim dblClosBal As Object : dblClosBal = 0
            Dim rsAdj As ADODB.Recordset : Dim rsAdjDD As ADODB.Recordset
            ' The counter starts at 1 and rises after each use. With 4 groups, the bar shows 25,
            ' 50, 75 and then 100.
            ProgressCounter = 1
            rsAdj = New ADODB.Recordset : rsAdjDD = New ADODB.Recordset
            MastList.BeginUpdate()
            Dim strEmpty As String = "" : Dim strEmpty2 As String = ""
            Dim dtDate As Date : Dim dtAsOnDate As Date
            dtAsOnDate = ReportOptions.Comp_BooksFrom
            Dim OpPosition As Integer : OpPosition = 0

            ' An opening balance on a date equals the closing balance one day earlier. So with an
            ' as-on date of 01-04-2024 and "Opening Balance", dtDate becomes 31-03-2024.
            If (ReportFilters(7) = "Opening Balance") Then
                OpPosition = -1
            End If
            If ReportFilters(0) = "As On Date" Then
                dtDate = DateAdd(DateInterval.Day, OpPosition, ReportFilters(2))
            Else
                ' In month mode with the company date type, opening takes the day before
                ' Mn1ToDate, and closing takes Mn1ToClosingDate. Otherwise the month text is
                ' parsed as dd-mm-yyyy for opening or mm-dd-yyyy for closing, and both step back
                ' one day.
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    If ReportFilters(7) = "Opening Balance" Then
                        dtDate = DateAdd(DateInterval.Day, -1, Mn1ToDate(ReportFilters(1)))
                    Else
                        dtDate = Mn1ToClosingDate(ReportFilters(1))
                    End If
                Else
                    If ReportFilters(7) = "Opening Balance" Then
                        dtDate = DateAdd(DateInterval.Day, -1, CDate(DD_MM_YYYY(ReportFilters(1))))
                    Else
                        dtDate = DateAdd(DateInterval.Day, -1, CDate(MM_DD_YYYY(ReportFilters(1))))
                    End If
                End If
            End If

            Do While Not Rs.EOF

                ' The flag is checked once per group, so a cancel stops within one row. EndUpdate
                ' runs before the exit so the rows added so far are drawn.
                If ReportOptions.reportAbort Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                PrgressBar.Value = CInt((ProgressCounter / Rs.RecordCount) * 100)
                ProgressCounter = ProgressCounter + 1

                ' The row array is reused for every group, so its cells are blanked here. Without
                ' this, a debit figure could carry into a later credit row.
                row(0) = "" : row(1) = "" : row(2) = "" : row(3) = ""
                dblClosBal = 0

                ' For groups 108 and 109, matched by v55 or by code, the balance runs from
                ' books start to dtDate. Subgroups are included only in a primary group's
                ' balance; when all groups are listed, each shows its own accounts.
                If (Rs.Fields("v55").Value = 109 Or Rs.Fields("v55").Value = 108) Or (Rs.Fields("code").Value = 109 Or Rs.Fields("code").Value = 108) Then
                    If ReportFilters(3) = "Only Primary Group" Then
                        ' Both range helpers get the same start: DateAdd of 0 days leaves
                        ' Comp_BooksFrom_Roman unchanged, and the range ends at dtDate.
                        dblClosBal = GetGrpTotalBal(Rs.Fields("code").Value, DateAdd(DateInterval.Day, 0, ReportOptions.Comp_BooksFrom_Roman), dtDate)
                    Else
                        dblClosBal = GetGrpTotalBalWithSubGrp(Rs.Fields("code").Value, DateAdd(DateInterval.Day, 0, ReportOptions.Comp_BooksFrom_Roman), dtDate)
                    End If
                Else
                    If ReportFilters(3) = "Only Primary Group" Then
                        ' In primary-group mode, groups other than 108 and 109 take
                        ' GetAsOnBalGroups up to dtDate. Group 102 then adds stock value on top of
                        ' that.
                        dblClosBal = GetAsOnBalGroups(Rs.Fields("code").Value, dtDate)
                        'Added for the GST Purchase Grouped Report 

                        If Rs.Fields("code").Value = 102 Then

                            ' For each account (mastertype=2) under the groups GrpCloseGrpBal(115)
                            ' lists, the query takes the amount on the latest ClosingStockValuenew
                            ' date before books start and sums them. Accounts with no such row
                            ' give NULL, which SUM skips. An all-NULL result adds nothing.
                            Str = "    select sum(amount) as bal from ("
                            Str = Str & "  select rpt.code,cl1.amount from  (select"
                            Str = Str & " (select top 1 max(dated) from ClosingStockValuenew where  mastercode = m1.code    and dated < " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  )as lastdate"
                            Str = Str & " ,code from master1 as m1 where   mastertype=2 and Parentgrp in (" & GrpCloseGrpBal(115) & " -1)  group by code ) as rpt"
                            Str = Str & "  left join ClosingStockValuenew as cl1 on cl1.mastercode = rpt.code and cl1.dated = rpt.lastdate  ) as vv"

                            Rs1 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                            If Rs1.RecordCount > 0 Then
                                If Not IsDBNull(Rs1.Fields("bal").Value) Then
                                    dblClosBal = dblClosBal + Rs1.Fields("bal").Value
                                End If
                            End If
                        End If

                    ElseIf Rs.Fields("code").Value = 115 Then
                        'Grouped GST Sales / Purchase Report

                        Str = "    select sum(amount) as bal from ("
                        ' In all-groups mode, group 115's balance is only this stock sum, since
                        ' dblClosBal starts at 0. The zero-amount rows in the union make the sum 0
                        ' instead of NULL when accounts exist but none has a stock value.
                        Str = Str & " select code,"
                        Str = Str & "  0 as amount "
                        Str = Str & " from master1 where mastertype=2 and Parentgrp in (" & GrpCloseGrpBal(115) & " -1)  group by code"

                        Str = Str & " union all"

                        Str = Str & "  select  rpt.code,cl1.amount from  (select"
                        Str = Str & " (select top 1 max(dated) from ClosingStockValuenew where  mastercode = m1.code    and dated < " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  )as lastdate"
                        Str = Str & " ,code from master1 as m1 where   mastertype=2 and Parentgrp in (" & GrpCloseGrpBal(115) & " -1)  group by code ) as rpt"
                        Str = Str & "  left join ClosingStockValuenew as cl1 on cl1.mastercode = rpt.code and cl1.dated = rpt.lastdate   ) as vv"

                        Rs1 = QueryExecutor.RunSqlQueryReturn(Str, 1)
                        If Rs1.RecordCount > 0 Then
                            If Not IsDBNull(Rs1.Fields("bal").Value) Then
                                dblClosBal = dblClosBal + Rs1.Fields("bal").Value
                            End If
                        End If
                    Else
                        ' Every other group in all-groups mode takes
                        ' GetClosingDrCrBalWithInSubGroup up to dtDate.
                        dblClosBal = GetClosingDrCrBalWithInSubGroup(Rs.Fields("code").Value, dtDate)
                    End If
                End If

                ' "N" in slot 4 drops groups whose balance is exactly zero. Any other value lists
                ' them, with "--" in both amount columns.
                If ReportFilters(4) = "N" Then
                    If dblClosBal <> 0 Then
                        row(0) = Rs.Fields("name").Value
                        ' The sign picks the column. For example, -1500 shows 1500 under Debit and
                        ' adds 1500 to footer slot 1, while +1500 shows under Credit and adds to
                        ' slot 2.
                        If dblClosBal < 0 Then   ''-ve value means Debit Note For U
                            row(1) = FormatAmount(dblClosBal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot is set to 0 before CDbl reads it. The running
                            ' total is kept as a formatted string and parsed again on every row.
                            If Len(Trim$(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                            Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(dblClosBal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                        ElseIf dblClosBal > 0 Then
                            row(2) = FormatAmount(dblClosBal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim$(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + dblClosBal, DefaultInfoSettings.CurrencyDecimalPlace)
                        Else
                            row(1) = "--"
                            row(2) = "--"
                        End If

                        AccReport_Add_Acc_List_Difference(MastList, row, 0, 1, 1, 1, Rs.Fields("code").Value)
                        Dim item As New ListViewItem(row)
                        ' The tag joins "GrpCloseGrpBal", the group name and filter slots 0 to 7,
                        ' each followed by ';'. So slots 5 and 6 appear here even though nothing
                        ' else in this method reads them.
                        item.Tag = "GrpCloseGrpBal;" & Rs.Fields("name").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                        MastList.Items.Add(item)
                    End If
                Else
                    ' This branch is the same as the "N" branch but has no zero test. A zero
                    ' balance therefore reaches the "--" case and is still listed.
                    row(0) = Rs.Fields("name").Value
                    If dblClosBal < 0 Then   ''-ve value means Debit Note For U
                        row(1) = FormatAmount(dblClosBal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim$(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
                        Throw_Total_Footer(1) = FormatAmount(CDbl(Throw_Total_Footer(1)) + CDbl(dblClosBal * -1), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf dblClosBal > 0 Then
                        row(2) = FormatAmount(dblClosBal, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim$(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                        Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + dblClosBal, DefaultInfoSettings.CurrencyDecimalPlace)
                    Else
                        row(1) = "--"
                        row(2) = "--"
                    End If

                    AccReport_Add_Acc_List_Difference(MastList, row, 0, 1, 1, 1, Rs.Fields("code").Value)
                    Dim item As New ListViewItem(row)
                    item.Tag = "GrpCloseGrpBal;" & Rs.Fields("name").Value & ";" & ReportFilters(0) & ";" & ReportFilters(1) & ";" & ReportFilters(2) & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & ReportFilters(6) & ";" & ReportFilters(7) & ";"
                    MastList.Items.Add(item)
                End If

                Rs.MoveNext()

            Loop
            Dim Difference As Double
            Difference = 0
            ' The footer slots are blanked to 0 again here in case no row of that side was added.
            ' Otherwise CDbl on an empty string would fail.
            If Len(Trim$(Throw_Total_Footer(1))) = 0 Then Throw_Total_Footer(1) = 0
            If Len(Trim$(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            ' The difference is the absolute gap between the totals. For example, a debit of
            ' 10,000 and a credit of 9,250 gives 750.
            Difference = CDbl(Throw_Total_Footer(1)) - CDbl(Throw_Total_Footer(2))
            If Difference < 0 Then Difference = CDbl(Difference) * -1
            Lbl_Footer2.Text = "Difference In Trial : " & FormatAmount(Difference, DefaultInfoSettings.CurrencyDecimalPlace)
            ' The difference label is set from the totals built in the loop, before
            ' AccReportFooterTotal replaces the whole footer array.
            Throw_Total_Footer = AccReportFooterTotal(MastList, Throw_Total_Footer)

            MastList.EndUpdate()

            ' A finished build sets the same flags as the cancel branch, so the state after a
            ' completed report matches the state after an aborted one.
            ReportOptions.TmpEnterCnt = True ''TO Check the user Control Or Mouse Leaves the Report Windos
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()

        End If

    End Sub
End Class
