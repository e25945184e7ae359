' Builds a bank reconciliation statement for one account, using the account name and the from and
' to dates in ReportFilters items 0, 1 and 2, and writes it into the MastList list view. It first
' sums the ledger balance up to the to-date. It then totals entries in the period that are
' uncleared, or that clear after the to-date, from two sources: deposits from tran2 and bankrcopn
' type 0 rows, and issues from tran2 and bankrcopn type 1 rows. The final row is the ledger
' balance plus the absolute deposit total minus the absolute issue total. The shared ReportOptions
' flags and ReportReload let a refresh with RefreshReport ticked end at once, once a report has
' been loaded.
Partial Public Class AccRepModule

    'Rep5026
    Public Sub LoadReconciliationStatement__Old1(ByRef LableHading As Label, ByRef Label11 As Label, _
                              ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer As String(), _
                                         ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, _
                                         ByRef SelectedMaster As String(), ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)


        Dim strArr() As String
        Dim objItem As ListViewItem

        Dim BankAcRs As ADODB.Recordset
        Dim ChqDepRs As ADODB.Recordset
        Dim BkRconRs As ADODB.Recordset
        Dim WithDrwRs As ADODB.Recordset
        Dim ChkIssRs As ADODB.Recordset

        Dim strBankRowFilters As String
        Dim strCheqDepositQry As String
        Dim strWithdrawleQry As String
        Dim strChqPaymentQry As String
        Dim strChqIssue As String

        Dim dblBankBalance As Double, dblBankRcOpn As Double, dblChqDeposits As Double, dblWithdrawles As Double
        Dim str_VchReportTypes As String = ""
        Dim strToDate As String = "", eFDT As String = "", eTDT As String = "", eED As String = ""

        '===============
        If RefreshReport.Checked = True And ReportReload = True Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            Exit Sub
        End If

        ' Set before any work so that the next call, with RefreshReport ticked, takes the early
        ' exit above.
        ReportReload = True

        LableHading.Text = "Bank Reconciliation Statement"

        '========== COLUMNS =========
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()


        Call InitializeReportingHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                      Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        MastList.Columns.Add("Details", 780, HorizontalAlignment.Left)
        MastList.Columns.Add("Amount", 330, HorizontalAlignment.Right)

        ReDim strArr(3)

        ' Runs after the two default column widths are added, so anything it applies to MastList
        ' comes after those defaults.
        Call GetListViewUserColumnsSize("ReconciliationStatement", MastList)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        Call InitializeReportingHeaderFooterLabels(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, _
                                     Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        '=================== Header Label===============
        If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
            ' The period caption follows the company date type: the report-centre formatter when
            ' it matches DateFormatTag, otherwise a fixed dd-MM-yyyy form of the parsed filter
            ' dates.
            Lbl_Header3.Text = "From : " & GetReportCentreDateFormate(ReportFilters.Item(1)) & " To : " & GetReportCentreDateFormate(ReportFilters.Item(2))
        Else
            Lbl_Header3.Text = "From : " & Format(CDate(ReportFilters.Item(1)), "dd-MM-yyyy") & " To : " & Format(CDate(ReportFilters.Item(2)), "dd-MM-yyyy")
        End If
        Lbl_Header2.Text = "AccountName : " & ReportFilters.Item(0)

        '================= End of Header  Lable ====================
        str_VchReportTypes = " and Vchtype not in (12,13,27,26,31,36 "
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then str_VchReportTypes = str_VchReportTypes & ",11"
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then str_VchReportTypes = str_VchReportTypes & ",4"
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then str_VchReportTypes = str_VchReportTypes & ",5"
        Else
            str_VchReportTypes = str_VchReportTypes & ",11,4,5"
        End If
        str_VchReportTypes = str_VchReportTypes & " ) "
        ' The ledger balance is the account's v12 in master1 plus every v8 in tran2 for that
        ' account up to the to-date, outside the excluded types. UNION ALL keeps equal amounts
        ' from being merged before the outer SUM.
        strBankRowFilters = "select sum(v12) as ledgerbal " & _
                            " from (" & _
                            "select v12 from master1 where code=" & _
                            MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & _
                            "" & _
                            " union all select v8 from tran2 where mastercode1=" & _
                            MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & _
                            " " & str_VchReportTypes & " " & _
                            " and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & _
                            ""
        ' The outer SUM reads from the union as a derived table, which is why the closing alias is
        ' appended.
        strBankRowFilters = strBankRowFilters & " ) as vv"

        BankAcRs = New ADODB.Recordset
        BankAcRs = QueryExecutor.RunSqlQueryReturn(strBankRowFilters, 1)

        '===================

        ProgressCounter = 1
        dblBankRcOpn = 0
        ' The query returns one aggregate row, so the progress bar jumps to 100 and dblBankRcOpn
        ' takes that row's sum. A NULL sum, with no matching rows, leaves it at 0.
        If BankAcRs.RecordCount > 0 Then
            Do While Not BankAcRs.EOF
                ' If the abort flag is already set, the loop closes the recordset and leaves
                ' before any statement rows are added.
                If ReportOptions.reportAbort = True Then
                    BankAcRs.Close()
                    Exit Sub
                End If
                PrgressBar.Value = (ProgressCounter / BankAcRs.RecordCount) * 100
                ProgressCounter = ProgressCounter + 1

                If IsDBNull(BankAcRs.Fields("ledgerbal").Value) = False Then
                    dblBankRcOpn = BankAcRs.Fields("ledgerbal").Value
                End If
                BankAcRs.MoveNext()
            Loop
        End If
        BankAcRs.Close()
        strArr(0) = ""
        strArr(1) = ""
        ' The first row shows the ledger balance as on the raw to-date filter text, formatted
        ' through GetObjVal with Label11.
        strArr(0) = "Bank Balance as per ledger as on " & ReportFilters.Item(2)
        strArr(1) = GetObjVal(dblBankRcOpn, Label11)
        objItem = New ListViewItem(strArr)
        ' The row tag is a semicolon-separated descriptor: the key Rep5026, the account name, the
        ' from and to dates, then fixed option values.
        objItem.Tag = "Rep5026" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "Y" & ";" & "All Entries" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
        MastList.Items.Add(objItem)

        '=================   How to get Chq deposit without any bank clear entry built. 
        strCheqDepositQry = " select v8   as deposit"
        strCheqDepositQry = strCheqDepositQry & ",(select top 1 m1.clrdated from tran2 as m1 where m1.vchcode=tran2.vchcode and m1.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") as cDate"
        strCheqDepositQry = strCheqDepositQry & ",(select top 1 m1.clrvch from tran2 as m1 where m1.vchcode=tran2.vchcode and m1.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") as cvch "
        strCheqDepositQry = strCheqDepositQry & " from tran2 where vchtype in (9,14,19,15,16)  and vchcode in (select vchcode from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ")" & _
                           " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "" & _
                           " and trantype =  0    and mastercode1 = " & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and v8 < 0"

        ChqDepRs = New ADODB.Recordset
        ChqDepRs = QueryExecutor.RunSqlQueryReturn(strCheqDepositQry, 1)
        dblChqDeposits = 0

        If ChqDepRs.RecordCount > 0 Then
            Do While Not ChqDepRs.EOF
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    strToDate = GetReportCentreDateFormate(ReportFilters.Item(2))
                Else
                    strToDate = ReportFilters.Item(2)
                End If

                ' A row with clearing flag -1 counts only when its clearing date is later than the
                ' to-date, which is what a negative DateDiff from cDate to the to-date means. A
                ' flag of 0 always counts. Any other flag value is skipped.
                If ChqDepRs.Fields("cvch").Value = -1 Then
                    If IsDBNull(ChqDepRs.Fields("cDate").Value) = False Then

                        If DateDiff(DateInterval.Day, ChqDepRs.Fields("cDate").Value, ReportFilters.Item(2)) < 0 Then
                            If IsDBNull(ChqDepRs.Fields("deposit").Value) = False Then
                                dblChqDeposits = dblChqDeposits + ChqDepRs.Fields("deposit").Value
                            End If
                        End If
                    End If
                ElseIf ChqDepRs.Fields("cvch").Value = 0 Then
                    If IsDBNull(ChqDepRs.Fields("deposit").Value) = False Then
                        dblChqDeposits = dblChqDeposits + ChqDepRs.Fields("deposit").Value
                    End If
                End If
                ChqDepRs.MoveNext()
            Loop
        End If
        ChqDepRs.Close()

        '==================   To Add uncleared cheques 31-08-2007
        strChqPaymentQry = " select v1,type,status,cleardate "
        strChqPaymentQry = strChqPaymentQry & "" & _
                           " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and type=0 " & _
                           " and entrydate >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and entrydate <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""

        BkRconRs = New ADODB.Recordset
        BkRconRs = QueryExecutor.RunSqlQueryReturn(strChqPaymentQry, 1)
        

        If BkRconRs.RecordCount > 0 Then
            Do While Not BkRconRs.EOF
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    eTDT = GetReportCentreDateFormate(ReportFilters.Item(2))
                Else
                    eTDT = ReportFilters.Item(2)
                End If
                ' The status rules match the tran2 loop. Status -1 counts only if cleardate is
                ' after the to-date. Status 0 always counts. For example, with a to-date of 31-03,
                ' an entry with status -1 cleared on 05-04 adds its v1, and one cleared on 28-03
                ' adds nothing.
                If BkRconRs.Fields("status").Value = -1 Then
                    If IsDBNull(BkRconRs.Fields("cleardate").Value) = False Then
                        If CDate(BkRconRs.Fields("cleardate").Value) > CDate(eTDT) Then
                            If BkRconRs.Fields("type").Value = 0 Then
                                If IsDBNull(BkRconRs.Fields("v1").Value) = False Then
                                    dblChqDeposits = dblChqDeposits + BkRconRs.Fields("v1").Value
                                End If
                            End If
                        End If
                    End If
                ElseIf BkRconRs.Fields("status").Value = 0 Then
                    If BkRconRs.Fields("type").Value = 0 Then
                        If IsDBNull(BkRconRs.Fields("v1").Value) = False Then
                            dblChqDeposits = dblChqDeposits + BkRconRs.Fields("v1").Value
                        End If
                    End If
                End If
                BkRconRs.MoveNext()
            Loop
        End If
        BkRconRs.Close()

        ' An empty row is added as a spacer before the "Less" heading.
        strArr(0) = ""
        strArr(1) = ""
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)

        '================== 
        strArr(0) = ""
        strArr(1) = ""
        strArr(0) = "Less : "
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)
        
        strArr(0) = ""
        strArr(1) = ""
        strArr(0) = "Cheque Deposit From " & ReportFilters.Item(1) & " To " & ReportFilters.Item(2) & " but not cleared "
        ' Only the magnitude is shown, so a deposit total of -2,500 from negative v8 amounts
        ' displays as 2,500.00.
        If dblChqDeposits > 0 Then
            strArr(1) = FormatAmount((dblChqDeposits), 2)
        Else
            strArr(1) = FormatAmount((dblChqDeposits * -1), 2)
        End If
        objItem = New ListViewItem(strArr)
        ' The tag holds the key BankUnclearEntries, the account, the from date, and the to date
        ' twice, followed by fixed flags. The issue row below uses the same layout.
        objItem.Tag = "BankUnclearEntries" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"
        MastList.Items.Add(objItem)

        '================ WithDrawles Not entered into system not cleared 

        strWithdrawleQry = " select v8 as withdrawls"
        strWithdrawleQry = strWithdrawleQry & ",(select top 1 m1.clrdated from tran2 as m1 where m1.vchcode=tran2.vchcode and m1.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") as cDate"
        strWithdrawleQry = strWithdrawleQry & ",(select top 1 m1.clrvch from tran2 as m1 where m1.vchcode=tran2.vchcode and m1.mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ") as cvch "
        strWithdrawleQry = strWithdrawleQry & " from tran2 where vchtype in (9,14,19,15,16)  and vchcode in (select vchcode from tran2 where mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & ")" & _
                           " and dated >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & "" & _
                           "  and mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and v8>0"

        WithDrwRs = New ADODB.Recordset
        WithDrwRs = QueryExecutor.RunSqlQueryReturn(strWithdrawleQry, 1)
        dblWithdrawles = 0

        If WithDrwRs.RecordCount > 0 Then
            Do While Not WithDrwRs.EOF
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    eFDT = GetReportCentreDateFormate(ReportFilters.Item(2))
                Else
                    eFDT = ReportFilters.Item(2)
                End If


                ' Clearing flag -1 counts only when cDate is after the to-date, compared here with
                ' CDate on the possibly reformatted to-date. Flag 0 always counts.
                If WithDrwRs.Fields("cvch").Value = -1 Then


                    If IsDBNull(WithDrwRs.Fields("cDate").Value) = False Then
                        If CDate(WithDrwRs.Fields("cDate").Value) > CDate(eFDT) Then

                            If IsDBNull(WithDrwRs.Fields("withdrawls").Value) = False Then
                                dblWithdrawles = dblWithdrawles + WithDrwRs.Fields("withdrawls").Value
                            End If
                        End If
                    End If

                ElseIf WithDrwRs.Fields("cvch").Value = 0 Then


                    If IsDBNull(WithDrwRs.Fields("withdrawls").Value) = False Then
                        dblWithdrawles = dblWithdrawles + WithDrwRs.Fields("withdrawls").Value
                    End If
                End If
                WithDrwRs.MoveNext()
            Loop
        End If
        WithDrwRs.Close()

        '==================   To Add uncleared cheques 31-08-2007
        strChqIssue = " select v1,type,status,cleardate "
        strChqIssue = strChqIssue & "" & _
                           " from bankrcopn where mastercode1=" & MasterData.MasterName2Code(ReportFilters.Item(0), 2, 0) & " and type=1 " & _
                           " and entrydate >= " & FormatDateLiteral(CDate(ReportFilters.Item(1)), 0, False) & "  and entrydate <= " & FormatDateLiteral(CDate(ReportFilters.Item(2)), 0, False) & ""

        ChkIssRs = New ADODB.Recordset
        ChkIssRs = QueryExecutor.RunSqlQueryReturn(strChqIssue, 1)

        If ChkIssRs.RecordCount > 0 Then
            Do While Not ChkIssRs.EOF
                If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                    eED = GetReportCentreDateFormate(ReportFilters.Item(2))
                Else
                    eED = ReportFilters.Item(2)
                End If
                ' Status -1 rows add v1 as stored, but status 0 rows add v1 negated. For example,
                ' a cleared-late entry of 300 and an uncleared entry of 200 give a net of 100
                ' before the sign is dropped.
                If ChkIssRs.Fields("status").Value = -1 AndAlso IsDBNull(ChkIssRs.Fields("cleardate").Value) = False AndAlso CDate(ChkIssRs.Fields("cleardate").Value) > CDate(eED) Then
                    If ChkIssRs.Fields("type").Value = 1 Then
                        If IsDBNull(ChkIssRs.Fields("v1").Value) = False Then
                            dblWithdrawles = dblWithdrawles + ChkIssRs.Fields("v1").Value
                        End If
                    End If
                ElseIf ChkIssRs.Fields("status").Value = 0 Then
                    If ChkIssRs.Fields("type").Value = 1 Then
                        If IsDBNull(ChkIssRs.Fields("v1").Value) = False Then
                            dblWithdrawles = dblWithdrawles + (ChkIssRs.Fields("v1").Value * -1)
                        End If
                    End If
                End If
                ChkIssRs.MoveNext()
            Loop
        End If
        ChkIssRs.Close()

        strArr(0) = ""
        strArr(1) = ""
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)

        '==================
        strArr(0) = ""
        strArr(1) = ""
        strArr(0) = "Add : "
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)
        strArr(0) = ""
        strArr(1) = ""
        strArr(0) = "Cheque Issue From " & ReportFilters.Item(1) & " To " & ReportFilters.Item(2) & " but not cleared "
        ' As with deposits, the row shows the absolute value of the running total.
        If dblWithdrawles > 0 Then
            strArr(1) = FormatAmount((dblWithdrawles), 2)
        Else
            strArr(1) = FormatAmount((dblWithdrawles * -1), 2)
        End If
        objItem = New ListViewItem(strArr)
        ' The issue row carries the same BankUnclearEntries descriptor as the deposit row.
        objItem.Tag = "BankUnclearEntries" & ";" & ReportFilters.Item(0) & ";" & ReportFilters.Item(1) & ";" & ReportFilters.Item(2) & ";" & ReportFilters.Item(2) & ";" & "Name" & ";" & "Y" & ";" & "Y" & ";"
        MastList.Items.Add(objItem)

        '=============
        strArr(0) = ""
        strArr(1) = ""
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)

        dblBankBalance = 0
        ' Both totals are made positive before the arithmetic, so stored signs do not decide
        ' whether an amount is added or taken away.
        If dblChqDeposits < 0 Then dblChqDeposits = dblChqDeposits * -1
        If dblWithdrawles < 0 Then dblWithdrawles = dblWithdrawles * -1

        ' For example, a ledger balance of 10,000, a deposit total of -2,500 and an issue total of
        ' 1,000 give 10,000 + 2,500 - 1,000 = 11,500.
        dblBankBalance = dblBankRcOpn + dblChqDeposits - dblWithdrawles
        strArr(0) = ""
        strArr(1) = ""
        strArr(0) = "Actual Bank Balance as on " & ReportFilters.Item(2)
        ' The final balance is formatted the same way as the ledger balance in the first row,
        ' through GetObjVal with Label11.
        strArr(1) = GetObjVal(dblBankBalance, Label11)
        objItem = New ListViewItem(strArr)
        MastList.Items.Add(objItem)
        ' ============== END of Listing.

        ReportOptions.tmpentercnt = True
        ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        System.Windows.Forms.Application.DoEvents()
        Exit Sub

    End Sub

End Class
