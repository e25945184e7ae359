' Builds an ageing report of receivables on a first-in-first-out basis and fills a ListView with
' it. For each selected account whose balance up to the To date is negative, it finds the newest
' bills in the date range that together make up that balance. It then spreads their amounts over
' the configured day-slab columns. One method drives the whole flow through QueryExecutor: the
' account list, then per account the master2 size-class row, the closing balance, a newest-first
' walk over bills, a pass that ages any uncovered leftover, and an oldest-first pass over the
' chosen bills. It depends on values declared outside this method, such as reportAbort,
' tmpentercnt, NoOfSlab, the slab bounds and the branch settings, which must be set before the
' call. It writes running column totals into Throw_Total_Footer.
Imports ADODB

Partial Public Class OutStandRepModule

    ''' <summary>
    ''' Fills MastList with one row per qualifying account and leaves the column totals in
    ''' Throw_Total_Footer. ReportFilters is read by position: 0 is the account mode (ALL, ONE,
    ''' GROUP or SELECTED), 1 the group name, 2 the account name, 3 and 4 the From and To dates, and
    ''' 5 the size class (Other, MSME, SME, Large, or any other text for no filter). ReportReload
    ''' and Throw_Total_Footer are the ByRef arguments this method reassigns, so the caller sees
    ''' both changes.
    ''' </summary>
    Public Sub loadAgeingReceivableFIFO(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' tmpRecordCnt drives the progress bar. cnt records whether the first, possibly partial,
        ' bill row of an account has been handled yet.
        Dim tmpRecordCnt As Long
        Dim cnt As Integer, BranchCond As String
        Dim MastItem As ListViewItem
        ' Per-account amounts for each day slab. Slab1Amt to Slab5Amt follow the configured slabs
        ' in order, and the accumulator after the last configured slab takes the overflow. So with
        ' NoOfSlab = 5 the overflow lands in TotalSlab5, while with NoOfSlab = 2 it lands in
        ' Slab3Amt.
        Dim CurBillAmt As Double, VchAmt As Double, Slab1Amt As Double, Slab2Amt As Double, Slab3Amt As Double, Slab4Amt As Double, Slab5Amt As Double
        Dim Schedule3ConditionStr As String, MyRecordSet1 As Recordset
        ' RunLength holds an age in days. Slab holds the ten slab bounds as start/end pairs.
        ' ItemArr holds the cell texts of one report row, and only indexes 0 to 7 are ever filled.
        Dim MyRecordSet2 As Recordset, MyRecordSet3 As Recordset, RunLength As Object, Slab(10) As Object, ItemArr(10) As String
        Dim QryStr As String, SqlStr As String
        ' PRECurBillAmt keeps the still-negative outstanding amount just before the bill walk
        ' crosses zero. It stays 0 when the first bill read already covers the whole balance.
        Dim PRECurBillAmt As Double, TotalSlab5 As Double
        ' PrevVchCode collects the voucher codes chosen by the walk as a comma-separated text.
        ' That text is pasted unquoted into an IN list later, so the codes must be plain numbers.
        Dim OpeningBalance As Double, PrevVchCode As String, PreVchAmt As Double, ClosingBalance As Double

        ' With RefreshReport ticked, the first call runs and marks ReportReload. A later call made
        ' while ReportReload is still True only sets the abort flags, hides the progress bar and
        ' returns without rebuilding the list. With RefreshReport unticked the report always runs.
        If RefreshReport.Checked = True And ReportReload = True Then
            tmpentercnt = True
            reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If

        LableHading.Text = "Ageing Receivable FIFO"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call SetHeaders(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        ' BranchCond is appended verbatim after other tran2 conditions, so it starts with "and".
        ' It stays empty for ALL branches, or when ReportBranchGroup is neither ONE nor GROUP. The
        ' second argument to funcGetBranchCodefromGroup is False for a single branch and True for
        ' a group.
        BranchCond = ""
        If ReportBranchName <> "ALL" Then
            If ReportBranchGroup = "ONE" Then
                BranchCond = BranchCond & " and seriescode in (" & funcGetBranchCodefromGroup(ReportBranchName, False) & " ) "
            ElseIf ReportBranchGroup = "GROUP" Then
                BranchCond = BranchCond & " and seriescode in (" & funcGetBranchCodefromGroup(ReportBranchName, True) & " ) "
            End If
        End If
        With MastList
            .View = View.Details
            .GridLines = True
            .FullRowSelect = True
        End With
        Call FormatReportView("AgeingReceivableFIFO", MastList)

        MastList.Columns.Add("Account", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Closing Amt.", 120, HorizontalAlignment.Right)

        ' Slab stores slab k+1 as the pair Slab(2k) = start and Slab(2k+1) = end, so every bucket
        ' test below reads one pair. Both ends are inclusive. An age that falls in a gap between
        ' one slab's end and the next slab's start, or below Slab(0), is added to no bucket.
        Slab(0) = StartSlab1
        Slab(1) = EndSlab1
        Slab(2) = StartSlab2
        Slab(3) = EndSlab2
        Slab(4) = StartSlab3
        Slab(5) = EndSlab3
        Slab(6) = StartSlab4
        Slab(7) = EndSlab4
        Slab(8) = StartSlab5
        Slab(9) = EndSlab5

        ' The column count is NoOfSlab + 3: account, closing amount, one column per configured
        ' slab, and an open-ended column that starts one day after the last slab's end. For
        ' example, NoOfSlab = 2 with slabs 0-30 and 31-60 gives the headings (0-30) Days, (31-60)
        ' Days and (>= 61) Days. A NoOfSlab outside 1 to 5 adds no slab columns at all.
        If NoOfSlab = 1 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab1 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 2 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab2 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 3 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab3 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 4 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab4 + 1 & ") Days", 100, HorizontalAlignment.Right)
        ElseIf NoOfSlab = 5 Then
            MastList.Columns.Add("(" & StartSlab1 & "-" & EndSlab1 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab2 & "-" & EndSlab2 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab3 & "-" & EndSlab3 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab4 & "-" & EndSlab4 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(" & StartSlab5 & "-" & EndSlab5 & ") Days", 100, HorizontalAlignment.Right)
            MastList.Columns.Add("(>= " & EndSlab5 + 1 & ") Days", 100, HorizontalAlignment.Right)
        End If

        ' The period label uses FY formatting when the company date type is RPT_FIN and dd-MM-yyyy
        ' otherwise. The queries below use the raw filter dates either way.
        If Comp_CompanyDateType = RPT_FIN Then
            Lbl_Header5.Text = "From : " & FY(ReportFilters(3)) & " To : " & FY(ReportFilters(4))
        Else
            Lbl_Header5.Text = "From : " & Format(CType(ReportFilters(3), Date), "dd-MM-yyyy") & " To : " & Format(CType(ReportFilters(4), Date), "dd-MM-yyyy")
        End If
        ' Header4 describes the account filter. The SELECTED mode sets no text here.
        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Group : " & ReportFilters(1)
        End If

        ' Builds the NOT IN clause of voucher types left out of both balance sums.
        ' EnumVoucherType.Pay, Rec, ReversingJournal, WriteOff, CONTRA and type 36 are always
        ' excluded. Each pure-inventory type is also excluded unless AccountingPureInventoryVch is
        ' on and that type's own enable flag is set. The clause has no leading "and", because the
        ' queries write one before it.
        Schedule3ConditionStr = " Vchtype not in (" & EnumVoucherType.Pay & "," & EnumVoucherType.Rec & "," & EnumVoucherType.ReversingJournal & "," & EnumVoucherType.WriteOff & "," & EnumVoucherType.CONTRA & ",36 "
        If AccountingPureInventoryVch = True Then
            If udtInvPureInventoryDet.EnablePureInvMatIssue = False Then Schedule3ConditionStr = Schedule3ConditionStr & "," & EnumVoucherType.PureInventoryMatIssue
            If udtInvPureInventoryDet.EnablePureInvMatRece = False Then Schedule3ConditionStr = Schedule3ConditionStr & "," & EnumVoucherType.PureInventoryMatReceipt
            If udtInvPureInventoryDet.EnablePureInvStkTrans = False Then Schedule3ConditionStr = Schedule3ConditionStr & "," & EnumVoucherType.PureInventoryStockTransfer
        Else
            Schedule3ConditionStr = Schedule3ConditionStr & "," & EnumVoucherType.PureInventoryMatIssue & "," & EnumVoucherType.PureInventoryMatReceipt & "," & EnumVoucherType.PureInventoryStockTransfer
        End If
        ' The closing parenthesis is added only after all optional types, which is why each
        ' optional append starts with a comma.
        Schedule3ConditionStr = Schedule3ConditionStr & " ) "

        ' Accounts of mastertype 2 are taken from the group codes funcCreateAccountGroupString
        ' returns for "116, 117". The -1 is pasted directly after that text, which keeps the IN
        ' list non-empty when the text is empty. Ordering by name fixes the row order of the whole
        ' report.
        QryStr = "select code,name,v12 from master1 where mastertype=2 and parentgrp IN (" & funcCreateAccountGroupString("116, 117", True) & "-1) "
        ' ALL adds nothing. ONE turns the account name into its code through
        ' MasterData.MasterName2Code. GROUP narrows the parent group further. SELECTED pastes
        ' TempSelectedAccount, which must already hold a comma-separated code list. Any other mode
        ' keeps only the base group restriction.
        If ReportFilters(0) = "ALL" Then
            QryStr = QryStr & ""
        ElseIf ReportFilters(0) = "ONE" Then
            QryStr = QryStr & " and code in(" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & ")"
        ElseIf ReportFilters(0) = "GROUP" Then
            QryStr = QryStr & " and  parentgrp in (" & funcCreateAccountGroupString(ReportFilters(1), False) & "-1) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            QryStr = QryStr & " and code in (" & TempSelectedAccount & ") "
        End If
        QryStr = QryStr & " order by name"

        MyRecordSet1 = New ADODB.Recordset
        MyRecordSet1 = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
        tmpRecordCnt = 1
        ' BeginUpdate stops ListView repainting until the EndUpdate after ReportFinish. Both the
        ' normal end of the loop and every abort jump reach that label, so the pair stays matched.
        MastList.BeginUpdate()
        ' reportAbort must be False when this loop starts, because every check below jumps
        ' straight to ReportFinish while it is True. This method itself only ever sets it to True.
        Do While Not MyRecordSet1.EOF
            If reportAbort = True Then GoTo ReportFinish
            If reportAbort = True Then GoTo ReportFinish
            ' The counter starts at 1 and is read before it is incremented, so the bar shows the
            ' position including the current account. With 4 accounts it reads 25, 50, 75 and 100.
            PrgressBar.Value = (tmpRecordCnt / MyRecordSet1.RecordCount) * 100
            tmpRecordCnt = tmpRecordCnt + 1

            ' The accumulators are cleared once per account, before its master2 rows are read.
            Slab1Amt = 0.0
            Slab2Amt = 0.0
            Slab3Amt = 0.0
            Slab4Amt = 0.0
            Slab5Amt = 0.0
            TotalSlab5 = 0.0

            ClosingBalance = 0.0

            ' The master2 row decides whether the account appears at all. ReportFilters(5) maps
            ' Other, MSME, SME and Large to v12 values 0 to 3, and an account with no matching row
            ' produces no report line. Any other filter text adds no condition.
            SqlStr = " select code,v12 from master2 where mastertype=2 and code=" & MyRecordSet1.Fields("code").Value & ""
            If ReportFilters(5) = "Other" Then
                SqlStr = SqlStr & " and v12=0 "
            ElseIf ReportFilters(5) = "MSME" Then
                SqlStr = SqlStr & " and v12=1 "
            ElseIf ReportFilters(5) = "SME" Then
                SqlStr = SqlStr & " and v12=2 "
            ElseIf ReportFilters(5) = "Large" Then
                SqlStr = SqlStr & " and v12=3 "
            Else
                SqlStr = SqlStr & " "
            End If

            MyRecordSet2 = New ADODB.Recordset
            MyRecordSet2 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)
            ' Everything inside this loop runs once for each matching master2 row of the account.
            Do While Not MyRecordSet2.EOF
                If reportAbort = True Then GoTo ReportFinish
                ' Closing balance is the account's master1 v12 plus the sum of its tran2 v8 up to
                ' and including the To date. The voucher-type exclusion and the branch filter
                ' apply only to the tran2 part. UNION ALL keeps equal amounts from collapsing into
                ' one. If every summed value is NULL, SUM returns NULL and ClosingBalance stays 0.
                QryStr = "select sum(v12) as Cls from (select v12 from master1 where code=" & MyRecordSet1.Fields("code").Value & " union all select v8 from tran2 where mastercode1=" & MyRecordSet1.Fields("code").Value & " and " & Schedule3ConditionStr & "" & BranchCond
                QryStr = QryStr & " and dated <=" & Format_Date(CDate(ReportFilters(4)), 0, False) & ""
                QryStr = QryStr & ") as v"

                MyRecordSet3 = New ADODB.Recordset
                MyRecordSet3 = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
                ClosingBalance = 0.0
                Do While Not MyRecordSet3.EOF
                    If Not IsDBNull(MyRecordSet3.Fields("Cls").Value) Then
                        ClosingBalance = MyRecordSet3.Fields("Cls").Value
                    End If
                    MyRecordSet3.MoveNext()
                Loop

                ' Only a negative closing balance counts as outstanding, so an account at zero or
                ' above gets no row. Amounts are shown negated: a balance of -1000 appears as
                ' 1000.
                If ClosingBalance < 0 Then
                    ' Fetches the account's bills: negative v8 rows with trantype 0 inside the
                    ' From-To range, summed per date and voucher. Unlike the balance queries, the
                    ' voucher-type exclusion is not applied here.
                    SqlStr = " select dated,vchcode, sum(v8) as amt from tran2 where v8<0 and mastercode1 =" & MyRecordSet1.Fields("code").Value & " and trantype = 0 " & BranchCond
                    SqlStr = SqlStr & " and dated >= " & Format_Date(CDate(ReportFilters(3)), 0, False) & ""
                    SqlStr = SqlStr & " and dated <= " & Format_Date(CDate(ReportFilters(4)), 0, False) & ""
                    ' Newest first, with ties on the same date broken by the higher voucher code
                    ' first. That order is what makes the walk below first-in-first-out.
                    SqlStr = SqlStr & " group by dated,vchcode order by dated desc,vchcode desc "

                    MyRecordSet3 = New ADODB.Recordset
                    MyRecordSet3 = QueryExecutor.RunSqlQueryReturn(SqlStr, 1)

                    PrevVchCode = "-9999"
                    PreVchAmt = 0.00
                    CurBillAmt = 0.0

                    ' The walk starts from the full outstanding balance and moves backwards
                    ' through the bills. The balance is therefore placed on the most recent bills,
                    ' and anything older counts as settled.
                    CurBillAmt = ClosingBalance
                    PRECurBillAmt = 0.00
                    Do While Not MyRecordSet3.EOF
                        If reportAbort = True Then GoTo ReportFinish
                        PreVchAmt = 0.00
                        If Not IsDBNull(MyRecordSet3.Fields("amt").Value) Then
                            PreVchAmt = MyRecordSet3.Fields("amt").Value
                        End If
                        ' Each bill amount is negative, so subtracting it moves CurBillAmt towards
                        ' zero. Example: a balance of -1000 with bills of -300, -500 and -400,
                        ' newest first, gives -700, then -200, then +200. The walk stops there
                        ' with PRECurBillAmt = -200 and three vouchers listed.
                        CurBillAmt = CurBillAmt - PreVchAmt
                        ' Every bill read is added to the list, including the one that takes
                        ' CurBillAmt to zero or above. A voucher with several rows is read once,
                        ' with their sum. The "-9999" seed keeps the list non-empty when no bill
                        ' is read.
                        PrevVchCode = PrevVchCode & ", " & MyRecordSet3.Fields("vchcode").Value & ""
                        ' Stopping at zero or above leaves the last bill read only partly
                        ' outstanding. If the bills run out first, CurBillAmt stays negative and
                        ' that leftover is aged separately below.
                        If CurBillAmt >= 0.00 Then
                            Exit Do
                        Else
                            PRECurBillAmt = CurBillAmt
                        End If
                        MyRecordSet3.MoveNext()
                    Loop

                    ' Same sum as the closing balance, but strictly before the From date. The row
                    ' it returns drives the loop that ages any uncovered leftover. A SUM without
                    ' GROUP BY yields a single row, so that leftover is added once.
                    QryStr = "select sum(v12) as Opn from (select v12 from master1 where code=" & MyRecordSet1.Fields("code").Value & " union all select v8 from tran2 where mastercode1=" & MyRecordSet1.Fields("code").Value & " and " & Schedule3ConditionStr & BranchCond
                    OpeningBalance = 0.0
                    QryStr = QryStr & " and dated < " & Format_Date(CDate(ReportFilters(3)), 0, False) & ""
                    QryStr = QryStr & ") as v"

                    MyRecordSet3 = New ADODB.Recordset
                    MyRecordSet3 = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
                    OpeningBalance = 0.0
                    If MyRecordSet3.RecordCount > 0 Then
                        Do While Not MyRecordSet3.EOF
                            If Not IsDBNull(MyRecordSet3.Fields("Opn").Value) Then
                                OpeningBalance = MyRecordSet3.Fields("Opn").Value
                            End If
                            ' A leftover below zero means the bills in range did not cover the
                            ' whole balance. It is aged from Comp_BooksFrom rather than from a
                            ' bill date. Example: if the books start 400 days before the To date
                            ' and the slabs are 0-30 and 31-60, the age 400 is at least 61, so the
                            ' leftover goes into Slab3Amt.
                            If CurBillAmt < 0 Then
                                RunLength = DateDiff(DateInterval.Day, Comp_BooksFrom, CDate(ReportFilters(4)))
                                If NoOfSlab = 1 Then
                                    ' Each NoOfSlab branch tests the configured slabs in order and
                                    ' sends any age past the last end into the next accumulator.
                                    ' The same ladder repeats below for every amount that gets
                                    ' aged, so a change to slab rules must be made in every copy.
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(1) + 1 Then
                                        Slab2Amt = Slab2Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 2 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(3) + 1 Then
                                        Slab3Amt = Slab3Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 3 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(5) + 1 Then
                                        Slab4Amt = Slab4Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 4 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                        Slab4Amt = Slab4Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(7) + 1 Then
                                        Slab5Amt = Slab5Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 5 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                        Slab4Amt = Slab4Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(8) And RunLength <= Slab(9) Then
                                        Slab5Amt = Slab5Amt + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(9) + 1 Then
                                        TotalSlab5 = TotalSlab5 + Format_Number(CurBillAmt * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                            End If

                            MyRecordSet3.MoveNext()
                        Loop
                    End If

                    ' Re-reads only the vouchers the walk chose, now with Vchamt as the positive
                    ' bill amount. The same trantype, branch and date conditions as the walk are
                    ' kept, so the rows match what the walk summed.
                    QryStr = " select dated,mastercode1,vchcode,(select name from master1 where code=tran2.mastercode1) as pname,"
                    QryStr = QryStr + " sum(v8*-1) as Vchamt from tran2 " & _
                              " where v8<0 and trantype = 0 " & BranchCond
                    QryStr = QryStr & " and mastercode1 =" & MyRecordSet1.Fields("code").Value & " and vchcode in (" & PrevVchCode & ") "
                    QryStr = QryStr & " and dated >= " & Format_Date(CDate(ReportFilters(3)), 0, False) & ""
                    QryStr = QryStr & " and dated <= " & Format_Date(CDate(ReportFilters(4)), 0, False) & ""
                    ' Ascending order puts the bill the walk read last, which is the partly
                    ' outstanding one, in the first row. That is why only the first row is treated
                    ' specially below.
                    QryStr = QryStr & " group by dated,mastercode1,vchcode order by dated,vchcode"

                    MyRecordSet3 = New ADODB.Recordset
                    MyRecordSet3 = QueryExecutor.RunSqlQueryReturn(QryStr, 1)
                    RunLength = 0
                    VchAmt = 0
                    cnt = 0
                    Do While Not MyRecordSet3.EOF
                        ' A bill's age is the number of days from its date to the To date. A bill
                        ' dated on the To date is 0 days old, and one dated 45 days earlier is 45
                        ' days old.
                        RunLength = DateDiff(DateInterval.Day, CDate(MyRecordSet3.Fields("dated").Value), CDate(ReportFilters(4)))
                        ' cnt becomes 1 only once the first row has been handled as a partial
                        ' bill, so every later row adds its full amount.
                        If cnt = 0 Then
                            ' CurBillAmt above zero means the walk crossed zero, so only part of
                            ' the oldest chosen bill is still due. Exactly zero means that bill is
                            ' fully due, and it takes the full-amount branch.
                            If CurBillAmt > 0 Then
                                cnt = 1
                                ' PRECurBillAmt = 0 means the first bill read covered the whole
                                ' balance on its own, so the entire balance is due on it. Example:
                                ' a balance of -250 and a newest bill of -300 give CurBillAmt 50,
                                ' so 250 is added to that bill's slab.
                                If PRECurBillAmt = 0 Then
                                    If NoOfSlab = 1 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(1) + 1 Then
                                            Slab2Amt = Slab2Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 2 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(3) + 1 Then
                                            Slab3Amt = Slab3Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 3 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(5) + 1 Then
                                            Slab4Amt = Slab4Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 4 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                            Slab4Amt = Slab4Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(7) + 1 Then
                                            Slab5Amt = Slab5Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 5 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                            Slab4Amt = Slab4Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(8) And RunLength <= Slab(9) Then
                                            Slab5Amt = Slab5Amt + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(9) + 1 Then
                                            TotalSlab5 = TotalSlab5 + Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                Else
                                    ' Otherwise the part still due is the amount left just before
                                    ' the crossing. In the -1000 example, the oldest chosen bill
                                    ' of 400 adds only 200, then the bills of 500 and 300 add in
                                    ' full, for a total of 1000.
                                    If NoOfSlab = 1 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(1) + 1 Then
                                            Slab2Amt = Slab2Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 2 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(3) + 1 Then
                                            Slab3Amt = Slab3Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 3 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(5) + 1 Then
                                            Slab4Amt = Slab4Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 4 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                            Slab4Amt = Slab4Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(7) + 1 Then
                                            Slab5Amt = Slab5Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    ElseIf NoOfSlab = 5 Then
                                        If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                            Slab1Amt = Slab1Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                            Slab2Amt = Slab2Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                            Slab3Amt = Slab3Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                            Slab4Amt = Slab4Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(8) And RunLength <= Slab(9) Then
                                            Slab5Amt = Slab5Amt + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        ElseIf RunLength >= Slab(9) + 1 Then
                                            TotalSlab5 = TotalSlab5 + Format_Number(PRECurBillAmt * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)
                                        End If
                                    End If
                                End If
                            Else
                                ' Reached when the walk ended at exactly zero or ran out of bills.
                                ' The first row adds its whole Vchamt and cnt stays 0, so later
                                ' rows take this branch too, with the same result.
                                If NoOfSlab = 1 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(1) + 1 Then
                                        Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 2 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(3) + 1 Then
                                        Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 3 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(5) + 1 Then
                                        Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 4 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                        Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(7) + 1 Then
                                        Slab5Amt = Slab5Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                ElseIf NoOfSlab = 5 Then
                                    If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                        Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                        Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                        Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                        Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(8) And RunLength <= Slab(9) Then
                                        Slab5Amt = Slab5Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    ElseIf RunLength >= Slab(9) + 1 Then
                                        TotalSlab5 = TotalSlab5 + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                    End If
                                End If
                            End If
                        Else

                            ' Every row after the partial first one adds its full bill amount to
                            ' the slab matching its age.
                            If NoOfSlab = 1 Then
                                If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                    Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(1) + 1 Then
                                    Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf NoOfSlab = 2 Then
                                If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                    Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                    Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(3) + 1 Then
                                    Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf NoOfSlab = 3 Then
                                If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                    Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                    Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                    Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(5) + 1 Then
                                    Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf NoOfSlab = 4 Then
                                If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                    Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                    Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                    Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                    Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(7) + 1 Then
                                    Slab5Amt = Slab5Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            ElseIf NoOfSlab = 5 Then
                                If RunLength >= Slab(0) And RunLength <= Slab(1) Then
                                    Slab1Amt = Slab1Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(2) And RunLength <= Slab(3) Then
                                    Slab2Amt = Slab2Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(4) And RunLength <= Slab(5) Then
                                    Slab3Amt = Slab3Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(6) And RunLength <= Slab(7) Then
                                    Slab4Amt = Slab4Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(8) And RunLength <= Slab(9) Then
                                    Slab5Amt = Slab5Amt + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                ElseIf RunLength >= Slab(9) + 1 Then
                                    TotalSlab5 = TotalSlab5 + Format_Number(MyRecordSet3.Fields("Vchamt").Value, DefaultInfoSettings.CurrencyDecimalPlace)
                                End If
                            End If
                        End If

                        ' Called once per chosen bill, after its amount has been placed in a slab,
                        ' with the voucher code and the account code.
                        Call GetListItem(MastList, ItemArr, MyRecordSet3.Fields("Vchcode").Value, 1, 1, 1, MyRecordSet3.Fields("masterCode1").Value)

                        MyRecordSet3.MoveNext()
                    Loop

                    ' Only indexes 0 to 7 are reset. That covers the widest layout, NoOfSlab = 5,
                    ' which fills exactly indexes 0 to 7.
                    ItemArr(0) = ""
                    ItemArr(1) = ""
                    ItemArr(2) = ""
                    ItemArr(3) = ""
                    ItemArr(4) = ""
                    ItemArr(5) = ""
                    ItemArr(6) = ""
                    ItemArr(7) = ""
                    ItemArr(0) = MyRecordSet1.Fields("name").Value
                    ItemArr(1) = Format_Number(ClosingBalance * -1.0, DefaultInfoSettings.CurrencyDecimalPlace)

                    ' Footer totals are kept as strings. An empty entry is first set to 0 so the
                    ' addition works. Each total is re-formatted to the currency decimals after
                    ' every add, so rounding is applied account by account.
                    If Len(Trim(Throw_Total_Footer(1))) = 0 Then
                        Throw_Total_Footer(1) = 0
                    End If
                    Throw_Total_Footer(1) = Format_Number(Throw_Total_Footer(1) + (ClosingBalance * -1.0), DefaultInfoSettings.CurrencyDecimalPlace)

                    ' Each ItemArr index is totalled in the Throw_Total_Footer entry with the same
                    ' index, matching the column order built above. The last column of each layout
                    ' sums its own accumulator and all higher ones. Because bucketing only fills
                    ' accumulators up to the overflow one for that NoOfSlab, the extra terms are
                    ' 0.
                    If NoOfSlab = 1 Then
                        ItemArr(2) = Format_Number(Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = Format_Number(Throw_Total_Footer(2) + Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(3) = Format_Number(Slab2Amt + Slab3Amt + Slab4Amt + Slab5Amt + TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = Format_Number(Throw_Total_Footer(3) + (Slab2Amt + Slab3Amt + Slab4Amt + Slab5Amt + TotalSlab5), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf NoOfSlab = 2 Then
                        ItemArr(2) = Format_Number(Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = Format_Number(Throw_Total_Footer(2) + Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(3) = Format_Number(Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = Format_Number(Throw_Total_Footer(3) + Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(4) = Format_Number(Slab3Amt + Slab4Amt + Slab5Amt + TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = Format_Number(Throw_Total_Footer(4) + (Slab3Amt + Slab4Amt + Slab5Amt + TotalSlab5), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf NoOfSlab = 3 Then
                        ItemArr(2) = Format_Number(Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = Format_Number(Throw_Total_Footer(2) + Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(3) = Format_Number(Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = Format_Number(Throw_Total_Footer(3) + Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(4) = Format_Number(Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = Format_Number(Throw_Total_Footer(4) + Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ' With three slabs, index 5 is the open-ended column, so everything from
                        ' Slab4Amt upward is folded into it.
                        ItemArr(5) = Format_Number(Slab4Amt + Slab5Amt + TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = Format_Number(Throw_Total_Footer(5) + (Slab4Amt + Slab5Amt + TotalSlab5), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf NoOfSlab = 4 Then
                        ItemArr(2) = Format_Number(Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = Format_Number(Throw_Total_Footer(2) + Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(3) = Format_Number(Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = Format_Number(Throw_Total_Footer(3) + Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(4) = Format_Number(Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = Format_Number(Throw_Total_Footer(4) + Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(5) = Format_Number(Slab4Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = Format_Number(Throw_Total_Footer(5) + Slab4Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(6) = Format_Number(Slab5Amt + TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = Format_Number(Throw_Total_Footer(6) + (Slab5Amt + TotalSlab5), DefaultInfoSettings.CurrencyDecimalPlace)
                    ElseIf NoOfSlab = 5 Then
                        ItemArr(2) = Format_Number(Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(2))) = 0 Then
                            Throw_Total_Footer(2) = 0
                        End If
                        Throw_Total_Footer(2) = Format_Number(Throw_Total_Footer(2) + Slab1Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(3) = Format_Number(Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(3))) = 0 Then
                            Throw_Total_Footer(3) = 0
                        End If
                        Throw_Total_Footer(3) = Format_Number(Throw_Total_Footer(3) + Slab2Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(4) = Format_Number(Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(4))) = 0 Then
                            Throw_Total_Footer(4) = 0
                        End If
                        Throw_Total_Footer(4) = Format_Number(Throw_Total_Footer(4) + Slab3Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(5) = Format_Number(Slab4Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then
                            Throw_Total_Footer(5) = 0
                        End If
                        Throw_Total_Footer(5) = Format_Number(Throw_Total_Footer(5) + Slab4Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ItemArr(6) = Format_Number(Slab5Amt, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(6))) = 0 Then
                            Throw_Total_Footer(6) = 0
                        End If
                        Throw_Total_Footer(6) = Format_Number(Throw_Total_Footer(6) + Slab5Amt, DefaultInfoSettings.CurrencyDecimalPlace)

                        ' With five slabs, the overflow accumulator TotalSlab5 gets its own column
                        ' at index 7.
                        ItemArr(7) = Format_Number(TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                        If Len(Trim(Throw_Total_Footer(7))) = 0 Then
                            Throw_Total_Footer(7) = 0
                        End If
                        Throw_Total_Footer(7) = Format_Number(Throw_Total_Footer(7) + TotalSlab5, DefaultInfoSettings.CurrencyDecimalPlace)
                    End If

                    ' Called for the account row with 0 in the voucher position and the account
                    ' code, before the row itself is added.
                    Call GetListItem(MastList, ItemArr, 0, 1, 1, 1, MyRecordSet1.Fields("Code").Value)
                    MastItem = New ListViewItem(ItemArr)
                    ' The tag carries a drill-down request as semicolon-separated fields. It
                    ' starts with BillsReceivableFIFO, followed by mode ONE, an empty group, the
                    ' account name, From, To and the size filter, in the same order this method
                    ' reads ReportFilters(0) to (5), and ends with 0.
                    MastItem.Tag = "BillsReceivableFIFO" & ";" & "ONE" & ";" & ";" & MyRecordSet1.Fields("name").Value & ";" & ReportFilters(3) & ";" & ReportFilters(4) & ";" & ReportFilters(5) & ";" & "0;"
                    MastList.Items.Add(MastItem)
                End If

                MyRecordSet2.MoveNext()
            Loop

            MyRecordSet1.MoveNext()
        Loop
' Both the normal end and every abort jump land here, so the footer totals and EndUpdate also run
' on a partly built list.
ReportFinish:
        ' AddFooterTotal returns the footer array, which replaces the caller's array through
        ' ByRef.
        Throw_Total_Footer = AddFooterTotal(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        tmpentercnt = True
        ' reportAbort is left True after every run, and DoEvents lets the form process pending
        ' messages, such as the hidden progress bar's repaint, before the method returns.
        reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
