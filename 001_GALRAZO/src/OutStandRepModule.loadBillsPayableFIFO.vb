' Builds a payable-bills report in a ListView. For each account of master type 2 under groups 116
' and 117 and their subgroups, it takes the closing balance at the end date. It matches that
' balance against the account's debit bills from newest to oldest, so only the bills still
' covering the balance are listed as pending. For each account, control passes through a category
' check, a closing-balance sum, a newest-first bill walk that collects voucher codes, an optional
' "Opn" row, an oldest-first listing of the collected bills, and a per-account total row. Every
' loop checks AppGlobals.reportAbort and jumps to FinishReport. ReportFilters is read by position:
' 0 scope, 1 group, 2 account, 3 from date, 4 to date, 5 category, 6 minimum age in days.
Imports System.Math
Imports ADODB
Partial Public Class OutStandRepModule

    ''' <summary>
    ''' Fills MastList, the header labels and Throw_Total_Footer in place. Throw_Total_Footer(4)
    ''' sums bill amounts and Throw_Total_Footer(5) sums pending amounts over every bill and "Opn"
    ''' row added, across all accounts.
    ''' </summary>
    Public Sub loadBillsPayableFIFO(ByRef LableHading As Windows.Forms.Label, ByRef PrgressBar As Windows.Forms.ProgressBar, ByRef MastList As Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Windows.Forms.Label, ByRef Lbl_Header3 As Windows.Forms.Label, ByRef Lbl_Header4 As Windows.Forms.Label, ByRef Lbl_Header5 As Windows.Forms.Label, ByRef Lbl_Footer1 As Windows.Forms.Label, ByRef Lbl_Footer2 As Windows.Forms.Label, ByRef Lbl_Footer3 As Windows.Forms.Label, ByRef Lbl_Footer4 As Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As Windows.Forms.CheckBox, ByRef ReportReload As Boolean)
        Dim tmp_counter As Long
        Dim lst As Windows.Forms.ListViewItem
        ' ReportReload is ByRef and is set True just below. When RefreshReport is checked and a
        ' load has already happened, the call does not rebuild anything: it raises the abort
        ' flags, hides the progress bar and returns.
        If RefreshReport.Checked = True And ReportReload = True Then
            AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents() : Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Bills Payable FIFO"
        MastList.Items.Clear() : MastList.Columns.Clear() : MastList.Refresh()
        Call ReportCommonFooterHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        Dim SeriesStr As String = ""
        ' SeriesStr is used only by the final pending-bill query. The balance sums and the FIFO
        ' walk cover all series. A ReportBranchGroup other than ONE or GROUP leaves it empty.
        If AppGlobals.ReportBranchName <> "ALL" Then
            If AppGlobals.ReportBranchGroup = "ONE" Then
                SeriesStr = SeriesStr + " and seriescode in (" & Series2Codes(AppGlobals.ReportBranchName, False) + " ) "
            ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then 'GROUP
                SeriesStr = SeriesStr + " and seriescode in (" & Series2Codes(AppGlobals.ReportBranchName, True) + " ) "
            End If
        End If
        Dim FilterVchtypeStr As String
        MastList.View = Windows.Forms.View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        Call ReportListviewHeadings("BillsPayableFIFO", MastList)
        MastList.Columns.Add("Account", 450, HorizontalAlignment.Left)
        MastList.Columns.Add("Vch. No.", 100, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 100, HorizontalAlignment.Center)
        MastList.Columns.Add("Date", 110, HorizontalAlignment.Left)
        MastList.Columns.Add("Bill Amt.", 130, HorizontalAlignment.Right)
        MastList.Columns.Add("Pending Amt.", 130, HorizontalAlignment.Right)
        MastList.Columns.Add("Days", 80, HorizontalAlignment.Center)
        Call ReportShowListCaption(MastList)
        ' ForceEng companies get their own statement date format; every other company gets
        ' dd-MM-yyyy. The same choice is repeated for every date shown below.
        If AppGlobals.Comp_CompanyDateType = ForceEng Then
            Lbl_Header5.Text = "From : " & ConvertDateToStatementFormat(ReportFilters.Item(3)) + " To : " & ConvertDateToStatementFormat(ReportFilters.Item(4))
        Else
            Lbl_Header5.Text = "From : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy") + " To : " & Format(CDate(ReportFilters.Item(4)), "dd-MM-yyyy")
        End If
        If ReportFilters.Item(0) = "ALL" Then
            Lbl_Header4.Text = "All Accounts"
        ElseIf ReportFilters.Item(0) = "ONE" Then
            Lbl_Header4.Text = "Account : " & ReportFilters.Item(2)
        ElseIf ReportFilters.Item(0) = "GROUP" Then 'GROUP
            Lbl_Header4.Text = "Group : " & ReportFilters.Item(1)
        End If

        ' These voucher types are left out of the closing and opening balance sums only, not out
        ' of the bill queries. The list stays open here so optional types can be appended, and it
        ' is closed at the end of this block.
        FilterVchtypeStr = " Vchtype not in (" & 12 & "," & 13 & "," & VchType.OP_Bill & "," & VchType.OP_Receipt & "," & VchType.Stock_Journal & ",36 "
        ' Material issue, material receipt and stock transfer vouchers count toward the balance
        ' only when pure-inventory accounting is on and the matching option is enabled.
        If InventorySettings.AccountingPureInventoryVch = True Then
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then
                FilterVchtypeStr = FilterVchtypeStr & "," & VchType.Stock_MatIssue
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then
                FilterVchtypeStr = FilterVchtypeStr & "," & VchType.Stock_MatReceipt
            End If
            If InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then
                FilterVchtypeStr = FilterVchtypeStr & "," & VchType.StockTransfer
            End If
        Else
            FilterVchtypeStr = FilterVchtypeStr & "," & VchType.Stock_MatIssue & "," & VchType.Stock_MatReceipt & "," & VchType.StockTransfer
        End If
        FilterVchtypeStr = FilterVchtypeStr + " ) "
        ' BeginUpdate stops repainting until EndUpdate in FinishReport. Both the normal end and
        ' every abort jump reach that block.
        MastList.BeginUpdate()
        Dim SubItems(10) As String
        ' The ReportFilters(0) scope then narrows the accounts: ONE by name, GROUP by that group's
        ' subgroups, and SELECTED by the code list in AppGlobals.TempSelectedAccount. Ordering by
        ' name fixes the row order of the report.
        Dim DQry As String = "select code,name,v12 from master1 where mastertype=2 and parentgrp in (" & _
                                    Group2SubGroupCodes("116, 117", True) & "-1) "
        If ReportFilters.Item(0) = "ALL" Then
            DQry = DQry & ""
        ElseIf ReportFilters.Item(0) = "ONE" Then
            DQry = DQry & " and code in(" & MasterData.MasterName2Code(ReportFilters.Item(2), 2, 0) & ")"
        ElseIf ReportFilters.Item(0) = "GROUP" Then 'GROUP
            DQry = DQry & " and  parentgrp in (" & Group2SubGroupCodes(ReportFilters.Item(1), False) & "-1) "
        ElseIf ReportFilters.Item(0) = "SELECTED" Then 'SELECTED
            DQry = DQry & " and code in (" & AppGlobals.TempSelectedAccount & ") "
        End If
        DQry = DQry & " order by name"
        Dim account As Recordset
        account = New ADODB.Recordset
        account = QryExec.RunSqlQueryReturn(DQry, 1)
        Dim days As Double = 0
        Dim Qry As String
        While account.EOF = False
            If AppGlobals.reportAbort = True Then GoTo FinishReport
            ' The category filter maps to master2.v12: Other is 0, MSME is 1, SME is 2, Large is
            ' 3. Any other value applies no filter. An account with no matching master2 row
            ' produces no rows at all.
            Qry = " select code,v12 from master2 where mastertype=2 and code=" & account.Fields.Item("code").Value & ""
            If ReportFilters.Item(5) = "Other" Then
                Qry = Qry + " and v12=0 "
            ElseIf ReportFilters.Item(5) = "MSME" Then
                Qry = Qry + " and v12=1 "
            ElseIf ReportFilters.Item(5) = "SME" Then
                Qry = Qry + " and v12=2 "
            ElseIf ReportFilters.Item(5) = "Large" Then
                Qry = Qry + " and v12=3 "
            Else
                Qry = Qry + " "
            End If
            Dim otherinfo As Recordset
            otherinfo = New ADODB.Recordset
            otherinfo = QryExec.RunSqlQueryReturn(Qry, 1)
            While otherinfo.EOF = False
                If AppGlobals.reportAbort = True Then GoTo FinishReport
                ' Closing balance is master1.v12 for the account plus every tran2.v8 dated on or
                ' before the end date, leaving out the filtered voucher types. UNION ALL keeps
                ' equal amounts from being merged.
                Qry = "select sum(v12) as Cls from (select v12 from master1 where code=" & account.Fields.Item("code").Value & " union all select v8 from tran2 where mastercode1=" & account.Fields.Item("code").Value & " and " & FilterVchtypeStr & ""
                Qry = Qry + " and dated <=" & ConvDateSqlite(CType(ReportFilters.Item(4), Date), 0, False) & "" + ""
                Qry = Qry + ") as v"
                Dim Bal As Recordset
                Bal = New ADODB.Recordset
                Bal = QryExec.RunSqlQueryReturn(Qry, 1)
                Dim CloseBal As Double = 0
                ' A NULL sum leaves CloseBal at 0, so that account is skipped.
                While Bal.EOF = False
                    If Not IsDBNull(Bal.Fields.Item("Cls").Value) Then
                        CloseBal = Bal.Fields.Item("Cls").Value
                    End If
                    Bal.MoveNext()
                End While
                ' Only accounts with a positive closing balance produce rows. A zero or negative
                ' balance adds nothing, not even a total row.
                If CloseBal > 0 Then
                    ' Candidate bills are Dr rows with positive v8 inside the date range. They are
                    ' summed per date and voucher and read newest first, so the latest bills
                    ' absorb the closing balance first.
                    Qry = " select dated,vchcode, sum(v8) as amt from tran2 where v8>0 and mastercode1 =" & account.Fields.Item("code").Value & " and trantype = " & TranType.Dr & " "
                    Qry = Qry + " and dated >= " & ConvDateSqlite(CType(ReportFilters.Item(3), Date), 0, False) & " and dated <= " & ConvDateSqlite(CType(ReportFilters.Item(4), Date), 0, False) & ""
                    Qry = Qry + " group by dated,vchcode order by dated desc,vchcode desc "
                    Dim bill_transaction As Recordset
                    bill_transaction = New ADODB.Recordset
                    bill_transaction = QryExec.RunSqlQueryReturn(Qry, 1)
                    ' The list starts with -9999 so the later IN clause is never empty, even when
                    ' no bill exists in the range.
                    Dim vchcode As String = "-9999"
                    Dim amount As Double = 0
                    Dim OB As Double = 0
                    OB = CloseBal
                    Dim DummyBill As Double = 0
                    ' Example: CloseBal 1000 with bills 400, 300 and 500 (newest first). OB goes
                    ' 600, then 300, then -200 and the loop stops. All three vouchers are
                    ' collected and DummyBill ends at 300, the share left for the oldest bill.
                    While bill_transaction.EOF = False 'BILL CALCULATION
                        If AppGlobals.reportAbort = True Then GoTo FinishReport
                        amount = 0
                        If Not IsDBNull(bill_transaction.Fields.Item("amt").Value) Then
                            amount = bill_transaction.Fields.Item("amt").Value
                        End If
                        OB = OB - amount
                        ' The bill that drives OB to zero or below is still collected before the
                        ' exit, because it carries the last part of the balance.
                        vchcode = vchcode & ", " & bill_transaction.Fields.Item("vchcode").Value
                        If OB <= 0 Then Exit While
                        ' DummyBill stays 0 when the very first bill already uses up the balance.
                        ' The listing then uses CloseBal itself as that bill's pending amount.
                        DummyBill = OB
                        bill_transaction.MoveNext()
                    End While
                    ' Opening balance is the same sum as the closing balance, but it stops
                    ' strictly before the from date. It becomes the bill amount of the "Opn" row.
                    Qry = "select sum(v12) as Opn from (select v12 from master1 where code=" & account.Fields.Item("code").Value & " union all select v8 from tran2 where mastercode1=" & account.Fields.Item("code").Value & " and " & FilterVchtypeStr & ""
                    Qry = Qry + " and dated < " & ConvDateSqlite(CType(ReportFilters.Item(3), Date), 0, False) & "" + ""
                    Qry = Qry + ") as v"

                    Dim Obal As Recordset
                    Obal = New ADODB.Recordset
                    Obal = QryExec.RunSqlQueryReturn(Qry, 1)
                    Dim PendingBalance As Double = 0
                    Dim balUsed As Double = 0
                    Dim lastmastercode As Long = -9999
                    Dim Opn As Double = 0
                    If Obal.RecordCount > 0 Then
                        While Obal.EOF = False
                            If Not IsDBNull(Obal.Fields.Item("Opn").Value) Then
                                Opn = Obal.Fields.Item("Opn").Value
                            End If
                            ' A positive OB means the bills in the range do not cover the closing
                            ' balance, and the remainder is shown as one "Opn" row. Example:
                            ' CloseBal 1000 with bills 300 and 200 gives an "Opn" row pending 500.
                            If OB > 0 Then
                                ' The account name is printed only on an account's first row.
                                ' lastmastercode carries over to the bill rows, so the name is not
                                ' repeated under the "Opn" row.
                                If lastmastercode <> account.Fields.Item("code").Value Then
                                    SubItems(0) = MasterData.MasterCode2Name(account.Fields.Item("code").Value)
                                Else
                                    SubItems(0) = ""
                                End If
                                lastmastercode = account.Fields.Item("code").Value
                                SubItems(1) = ""
                                SubItems(2) = "Opn"
                                If AppGlobals.Comp_CompanyDateType = ForceEng Then
                                    SubItems(3) = ConvertDateToStatementFormat(AppGlobals.Comp_BooksFrom)
                                Else
                                    SubItems(3) = Format(AppGlobals.Comp_BooksFrom, "dd-MM-yyyy")
                                End If
                                ' The "Opn" row's age runs from the books-from date to the end
                                ' date. The ReportFilters(6) age limit is not applied to this row.
                                days = DateDiff("d", CType(AppGlobals.Comp_BooksFrom, Date), CType(ReportFilters.Item(4), Date))

                                SubItems(4) = ConvDbl2Str(Opn, CompSetup.CurrencyDecimalPlace)
                                ' Footer totals are stored as formatted strings. An empty entry is
                                ' treated as 0, and each addition parses the string back with
                                ' CDbl.
                                If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                                Throw_Total_Footer(4) = ConvDbl2Str(CDbl(Throw_Total_Footer(4)) + CDbl(Opn), CompSetup.CurrencyDecimalPlace)
                                ' balUsed and PendingBalance stay 0 when no "Opn" row is added, so
                                ' the account total then covers the listed bills alone.
                                balUsed = Opn
                                SubItems(5) = ConvDbl2Str(OB, CompSetup.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = ConvDbl2Str(CDbl(Throw_Total_Footer(5)) + CDbl(OB), CompSetup.CurrencyDecimalPlace)
                                PendingBalance = OB
                                SubItems(6) = CStr(days)
                                lst = New ListViewItem(SubItems)
                                ' The "Opn" row's Tag holds the account code followed by two
                                ' zeros. Bill rows below hold vchcode, vchtype and seriescode in
                                ' the same semicolon layout.
                                lst.Tag = MasterData.MasterName2Code(MasterData.MasterCode2Name(account.Fields.Item("code").Value), 2, 0) & ";0;0;"
                                MastList.Items.Add(lst)
                            End If
                            Obal.MoveNext()
                        End While
                    End If
                    ' This query re-reads only the collected vouchers, with their numbers and
                    ' types, limited by branch series. It is ordered oldest first, so the partly
                    ' covered bill comes first.
                    Qry = " select seriescode,vchcode,vchno,dated,vchtype,mastercode1,"
                    Qry = Qry + " (select name from master1 where code=tran2.mastercode1) as pname,"
                    Qry = Qry + " sum(v8) as Vchamt  from tran2 " & _
                                " where v8>0 And trantype = " & TranType.Dr & " " & SeriesStr
                    Qry = Qry + " and mastercode1 =" & account.Fields.Item("code").Value & " and vchcode in (" & vchcode & ") "
                    Qry = Qry + " and dated >= " & ConvDateSqlite(CType(ReportFilters.Item(3), Date), 0, False) & " and dated <= " & ConvDateSqlite(CType(ReportFilters.Item(4), Date), 0, False) & ""
                    Qry = Qry + " group by seriescode,vchcode,vchno,dated,vchtype,mastercode1 order by dated,vchcode"
                    Dim Pendelbill As Recordset
                    Pendelbill = New ADODB.Recordset
                    Pendelbill = QryExec.RunSqlQueryReturn(Qry, 1)
                    ' tmp_counter restarts for each account, so the progress bar shows progress
                    ' within the current account only.
                    tmp_counter = 1
                    Dim Date_Str As String = ""
                    Dim balance As Double = 0
                    Dim Outstand_Amt As Double = 0
                    Dim counter As Integer = 0

                    While Pendelbill.EOF = False
                        If AppGlobals.reportAbort = True Then GoTo FinishReport
                        PrgressBar.Value = ((tmp_counter / Pendelbill.RecordCount) * 100)
                        tmp_counter = tmp_counter + 1
                        SubItems(0) = ""
                        SubItems(1) = ""
                        SubItems(2) = ""
                        SubItems(3) = ""
                        SubItems(4) = ""
                        SubItems(5) = ""
                        SubItems(6) = ""
                        days = 0
                        If AppGlobals.Comp_CompanyDateType = ForceEng Then
                            Date_Str = ConvertDateToStatementFormat(Pendelbill.Fields.Item("dated").Value)
                        Else
                            Date_Str = Format(Pendelbill.Fields.Item("dated").Value, "dd-MM-yyyy")
                        End If
                        ' Age is counted in days from the bill date to the end date. Bills younger
                        ' than ReportFilters(6) are skipped and add nothing to any total.
                        days = DateDiff("d", Pendelbill.Fields.Item("dated").Value, CType(ReportFilters.Item(4), Date))
                        If days >= ReportFilters.Item(6) Then
                            If lastmastercode <> Pendelbill.Fields.Item("mastercode1").Value Then
                                SubItems(0) = Pendelbill.Fields.Item("pname").Value
                            Else
                                SubItems(0) = ""
                            End If
                            lastmastercode = Pendelbill.Fields.Item("mastercode1").Value
                            SubItems(1) = Trim(Pendelbill.Fields.Item("vchno").Value)
                            SubItems(2) = MasterData.Vchtype2ShortName(Pendelbill.Fields.Item("vchtype").Value)
                            SubItems(3) = Date_Str
                            SubItems(4) = ConvDbl2Str(Pendelbill.Fields.Item("Vchamt").Value, CompSetup.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(4))) = 0 Then Throw_Total_Footer(4) = 0
                            Throw_Total_Footer(4) = ConvDbl2Str(CDbl(Throw_Total_Footer(4)) + CDbl(Pendelbill.Fields.Item("Vchamt").Value), CompSetup.CurrencyDecimalPlace)
                            ' balance is built from the formatted amount string, so it carries the
                            ' currency rounding shown on screen.
                            balance = balance + CDbl(SubItems(4))
                            ' counter marks the first bill shown for the account. When OB ended
                            ' below zero, that bill is pending only by DummyBill, or by CloseBal
                            ' when DummyBill is 0. Otherwise every bill is pending in full.
                            ' counter is set only for rows that pass the age filter, so the
                            ' partial amount goes to the first bill shown.
                            If counter = 0 Then
                                If OB < 0 Then
                                    counter = 1
                                    If DummyBill = 0 Then
                                        SubItems(5) = ConvDbl2Str(CloseBal, CompSetup.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                        Throw_Total_Footer(5) = ConvDbl2Str(CDbl(Throw_Total_Footer(5)) + CDbl(CloseBal), CompSetup.CurrencyDecimalPlace)
                                    Else
                                        SubItems(5) = ConvDbl2Str(DummyBill, CompSetup.CurrencyDecimalPlace)
                                        If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                        Throw_Total_Footer(5) = ConvDbl2Str(CDbl(Throw_Total_Footer(5)) + CDbl(DummyBill), CompSetup.CurrencyDecimalPlace)
                                    End If
                                Else
                                    ' This branch covers OB ending exactly at 0 or staying
                                    ' positive. Example: CloseBal 500 with bills 300 and 200 gives
                                    ' OB 0, and both bills are shown fully pending.
                                    SubItems(5) = ConvDbl2Str(Pendelbill.Fields.Item("Vchamt").Value, CompSetup.CurrencyDecimalPlace)
                                    If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                    Throw_Total_Footer(5) = ConvDbl2Str(CDbl(Throw_Total_Footer(5)) + CDbl(Pendelbill.Fields.Item("Vchamt").Value), CompSetup.CurrencyDecimalPlace)
                                End If
                            Else
                                SubItems(5) = ConvDbl2Str(Pendelbill.Fields.Item("Vchamt").Value, CompSetup.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(5))) = 0 Then Throw_Total_Footer(5) = 0
                                Throw_Total_Footer(5) = ConvDbl2Str(CDbl(Throw_Total_Footer(5)) + CDbl(Pendelbill.Fields.Item("Vchamt").Value), CompSetup.CurrencyDecimalPlace)
                            End If
                            ' Outstand_Amt also adds the rounded display string, so together with
                            ' PendingBalance it matches the pending column.
                            Outstand_Amt = Outstand_Amt + CDbl(SubItems(5))
                            SubItems(6) = CStr(days)
                            Call Add_Listview_Item(MastList, SubItems, Pendelbill.Fields.Item("Vchcode").Value, 1, 1, 1, Pendelbill.Fields.Item("masterCode1").Value)
                            lst = New ListViewItem(SubItems)
                            ' The Tag keeps the voucher code, type and series of the row,
                            ' separated by semicolons.
                            lst.Tag = Pendelbill.Fields.Item("vchcode").Value & ";" & Pendelbill.Fields.Item("vchtype").Value & ";" & Pendelbill.Fields.Item("seriescode").Value & ";"
                            MastList.Items.Add(lst)
                        End If
                        Pendelbill.MoveNext()
                    End While
                    ' A per-account total row and a blank spacer row are added only when the scope
                    ' is not ONE and the bill amounts plus the opening amount are not zero.
                    If ReportFilters.Item(0) <> "ONE" Then
                        If CloseBal > 0 Then
                            If balance + balUsed <> 0 Then
                                SubItems(0) = ""
                                SubItems(1) = ""
                                SubItems(2) = ""
                                SubItems(3) = "      Total"
                                ' The total bill amount is the shown bills plus the "Opn" bill
                                ' amount. The total pending amount is the shown pending amounts
                                ' plus the "Opn" pending amount.
                                SubItems(4) = ConvDbl2Str(balance + balUsed, CompSetup.CurrencyDecimalPlace)
                                SubItems(5) = ConvDbl2Str(Outstand_Amt + PendingBalance, CompSetup.CurrencyDecimalPlace)
                                SubItems(6) = ""
                                lst = New ListViewItem(SubItems)
                                lst.ForeColor = System.Drawing.Color.Blue
                                MastList.Items.Add(lst)
                                ' The blank row separates this account's block from the next
                                ' account.
                                SubItems(0) = ""
                                SubItems(1) = ""
                                SubItems(2) = ""
                                SubItems(3) = ""
                                SubItems(4) = ""
                                SubItems(5) = ""
                                SubItems(6) = ""
                                lst = New ListViewItem(SubItems)
                                MastList.Items.Add(lst)
                            End If
                        End If
                    End If
                End If
                otherinfo.MoveNext()
            End While
            account.MoveNext()
        End While
' This point is reached on normal completion and on every abort jump, so the footer is always
' written from whatever totals exist so far.
FinishReport:
        ' ReportDisplayStockFooter receives the running totals, and its result replaces the
        ' caller's Throw_Total_Footer array.
        Throw_Total_Footer = ReportDisplayStockFooter(MastList, Throw_Total_Footer)
        MastList.EndUpdate()
        ' This method never sets reportAbort back to False. It must be False on entry, or the
        ' first loop check jumps straight here.
        AppGlobals.tmpentercnt = True : AppGlobals.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub

End Class
