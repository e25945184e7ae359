' Builds the Payment Reminder report in a caller-supplied ListView. It lays out columns from the
' report filters and the stored payment reminder setting, then queries every matching account's
' balance for the chosen period. It adds a checkable row for each account whose combined balance
' is negative, and in over-due-only mode also has an over-due amount. ReportFilters is positional:
' 0 is the account scope, 1 and 2 the group or account name, 3 and 4 the from and to dates, 5 the
' name field to show and 6 whether to show the group. Running totals go into Throw_Total_Footer at
' their column's index, and each row's Tag carries the figures for that account's reminder.
Option Strict Off
Option Explicit On

Imports ADODB
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports Microsoft.VisualBasic.ControlChars
Imports System.Security.Cryptography

Partial Public Class OutStandRepModule


    ''' <summary>
    ''' Lable11 is only passed on to ToDecimalPlaces when amounts are formatted, and ReportReload is
    ''' written back to the caller.
    ''' </summary>
    Public Sub LoadPaymentReminder(ByRef LableHading As Label, ByRef Lable11 As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        Dim i As Long
        ' Errors are skipped and execution continues with the next statement, so a failing query
        ' or field read leaves values empty or zero instead of stopping the report.
        On Error Resume Next
        ' When the refresh box is checked and a load has already happened, the call only tidies up
        ' and returns. Otherwise it marks ReportReload so the next such call takes this early
        ' exit.
        If RefreshReport.Checked = True And ReportReload = True Then


            Call CloseCurrentDataReader()
            objCommand = Nothing
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ' Setting the ByRef flag here is what arms the early exit above for the following
            ' call.
            ReportReload = True
        End If

        LableHading.Text = "Payment Reminder"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        MastList.CheckBoxes = True
        ' The footer labels and Throw_Total_Footer are set up before any column totals are written
        ' into that array below.
        Call SetReportHeader(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)



        Dim strCashFilter As String = ""
        If InventorySettings.EnableMultiBranch = True Then
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    strCashFilter = " and MultiBranch = " & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 24, 0)
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    strCashFilter = " and MultiBranch = " & MasterData.MasterName2Code(AppGlobals.ReportBranchName, 23, 0)
                End If
            End If
        End If

        Dim udtPayRem As MasterConfig.udtMasterPaymentReminder
        ' PaymentReminderFor picks the mode: 1 adds over-due and pending columns, 2 adds only
        ' over-due, and any other value adds neither and skips the per-invoice query.
        udtPayRem = objMasterPaymentReminderLevelService.LoadPaymentReminderMaster(1549)

        Dim tmpItem As ListViewItem

        ' Columns are added in the same order the row loop fills SubItemList through messageCnt.
        ' Changing one without the other shifts values into the wrong columns.
        MastList.Columns.Add("Name", 250, HorizontalAlignment.Left)

        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Group", 150, HorizontalAlignment.Left)
        End If

        MastList.Columns.Add("Mobile No.", 120, HorizontalAlignment.Left)
        MastList.Columns.Add("Acc Ledger Bal.", 180, HorizontalAlignment.Right)

        If udtPayRem.PaymentReminderFor = 1 Then  '---- Over Due Balance for Payment Reminder
            MastList.Columns.Add("Over Due Bal.", 180, HorizontalAlignment.Right)
            MastList.Columns.Add("Pending Bal.", 180, HorizontalAlignment.Right)
        ElseIf udtPayRem.PaymentReminderFor = 2 Then  '---- Only Over Due Balance for Payment Reminder
            MastList.Columns.Add("Over Due Bal.", 180, HorizontalAlignment.Right)
        End If

        ' Both header dates come from ReportFilters(3) and (4), the same bounds used in the SQL
        ' below.
        If AppGlobals.Comp_CompanyDateType = sCOMPANYDATE_AD Then
            Lbl_Header5.Text = "From : " & FormatDisplayDate(ReportFilters(3)) & " To : " & FormatDisplayDate(ReportFilters(4))
        Else
            Lbl_Header5.Text = "From : " & VB.Format(CDate(ReportFilters(3)), "dd-MM-yyyy") & " To : " & VB.Format(CDate(ReportFilters(4)), "dd-MM-yyyy")
        End If

        If ReportFilters(0) = "ALL" Then
            Lbl_Header4.Text = "ALL"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header4.Text = "Account Group : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "ONE" Then
            Lbl_Header4.Text = "Account Name : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header4.Text = "Selected Accounts"
        End If

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True


        Call FieldsVisibility("PaymentReminder", MastList)


        Dim sCondition As String

        sCondition = ""
        Dim OutStandAsOnDate As String

        Dim rsOutStand As New ADODB.Recordset
        Dim rsInv As New ADODB.Recordset
        Dim messageCnt As Integer = 0
        Dim Total_OverDueAmount As Double
        Dim Total_PendingBal As Double
        Dim Total_Balance As Double = 0
        Dim Total_Balance2 As Double = 0
        Dim Total_Balance3 As Double = 0
        Dim bal As Double
        Dim L2GName As String
        Dim PhTName As String
        Dim Include As Boolean = False

        ' sCondition is still empty here, so this builds only the " and dated >= from and dated <=
        ' to " clause for the in-period balance subquery.
        OutStandAsOnDate = sCondition & " and dated >= "
        OutStandAsOnDate = OutStandAsOnDate & GetDateFormat(CDate(ReportFilters(3)), 0, False) & " and dated <= " & GetDateFormat(CDate(ReportFilters(4)), 0, False) & " "

        sCondition = " select code ,name ,alias , PrintName , t18  , t8 , "

        sCondition = sCondition & "(select name from master1 as m where code  = master1.parentgrp) as parentgroup "

        ' accCLbal sums v8 over the period, counting only tran2 rows whose voucher has a nonzero
        ' v40 in tran1.
        sCondition = sCondition & " , (select sum(v8) from tran2 where mastercode1 = master1.code  " & OutStandAsOnDate & " and vchcode in(select vchcode from tran1 where v40 <> 0) ) as accCLbal "

        ' The bal subquery sums v8 before the from-date, leaving out PDC-tagged rows, the listed
        ' voucher types and nonzero trantype. This gives the balance brought forward into the
        ' period.
        sCondition = sCondition & " , (select sum(v8) from tran2 as t1  where t1.mastercode1=master1.code   and  ( t1.t3 not like  'PDC'  or t1.t3 is null )  and t1.dated < " & GetDateFormat(CDate(ReportFilters(3)), 0, False) & "  and Vchtype not in (12,13,27,26,31,36 ,11,4,5 )  and trantype = 0   group by  t1.mastercode1) as bal  "

        ' accOPNbal takes v12 of the account itself, but only when its G1 is 0 or 6.
        sCondition = sCondition & " ,(select sum(v12) from master1 as m where code  = master1.code and G1 in (0,6) ) as accOPNbal  ,"

        sCondition = sCondition & " (select max(VchCode)  from followup  where master1.Code = followup.Cm1 ) as FvchCode "

        sCondition = sCondition & "from master1 where mastertype = 2  "

        If ReportFilters(0) = "ALL" Then
            ' The trailing -1 closes the comma-separated list of ids, so the IN clause is never
            ' empty.
            sCondition = sCondition & " and  master1.parentgrp in (" & AccountProfileTypeIDs(116) & AccountProfileTypeIDs(117) & " -1 ) "
        ElseIf ReportFilters(0) = "GROUP" Then
            sCondition = sCondition & " and  master1.parentgrp in (" & FindAllSubGroup(ReportFilters(1), False) & " -1 ) "
        ElseIf ReportFilters(0) = "ONE" Then
            sCondition = sCondition & " and master1.code in  (" & MasterData.MasterName2Code(ReportFilters(2), 2, 0) & " ) "
        ElseIf ReportFilters(0) = "SELECTED" Then
            ' SELECTED relies on AppGlobals.TempSelectedAccount already holding a comma-separated
            ' list of account codes.
            sCondition = sCondition & " and master1.code in (" & AppGlobals.TempSelectedAccount & " ) "
        End If

        If rsOutStand.State = 1 Then rsOutStand.Close()
        rsOutStand.CursorLocation = CursorLocationEnum.adUseClient
        rsOutStand = QueryExecutor.RunSqlQueryReturn(sCondition, 1)

        ' VB array bounds are inclusive, so this gives nine slots (0 to 8), more than the six
        ' columns the report can have.
        Const NoOfCols = 8
        Dim SubItemList(NoOfCols) As String

        MastList.BeginUpdate()

        i = 1
        If rsOutStand.RecordCount > 0 Then
            Do Until rsOutStand.EOF
                ' The method sets reportAbort to True on both of its exits. If it is still True on
                ' entry, the first record stops the loop and no rows are added.
                If AppGlobals.reportAbort = True Then
                    MastList.EndUpdate()
                    PrgressBar.Visible = False
                    Exit Sub
                End If
                ' The value is set before i advances. With 4 records the bar shows 25, 50, 75,
                ' then 100.
                PrgressBar.Value = CInt((i / rsOutStand.RecordCount) * 100)
                i = i + 1

                SubItemList(0) = ""
                SubItemList(1) = ""
                SubItemList(2) = ""
                SubItemList(3) = ""
                SubItemList(4) = ""
                SubItemList(5) = ""
                SubItemList(6) = ""
                SubItemList(7) = ""

                L2GName = ""
                PhTName = ""

                ' Per-account values are reset so nothing from the previous account carries into
                ' this row.
                messageCnt = 0
                bal = 0
                Total_OverDueAmount = 0
                Total_PendingBal = 0
                Include = False

                If udtPayRem.PaymentReminderFor = 1 Or udtPayRem.PaymentReminderFor = 2 Then

                    ' For each positive masteropening row of the account, overdue sums every row
                    ' with the same refno, account and currency that fell due before the to-date.
                    ' Pending sums that group regardless of due date.
                    sCondition = " select dated , (select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode and  DueDate  <  " & GetDateFormat(CDate(ReportFilters(4)), 0, False) & " ) as overdue  "

                    sCondition = sCondition & ",(select sum(amount) from masteropening as m1 where m1.refno=masteropening.refno and m1.mastercode=masteropening.mastercode and m1.CurrCode=masteropening.CurrCode  ) as pending"

                    sCondition = sCondition & "  from masteropening  where  amount>0  and mastercode  = " & rsOutStand.Fields("code").Value & " and PostApprovalStatus <> 0  order by dated "

                    If rsInv.State = 1 Then rsInv.Close()
                    rsInv = QueryExecutor.RunSqlQueryReturn(sCondition, 1)

                    If rsInv.RecordCount > 0 Then
                        ' Each returned row's group sums are added into the account's totals. Null
                        ' sums add nothing.
                        Do Until rsInv.EOF


                            If Not IsDBNull(rsInv.Fields("overdue").Value) Then
                                Total_OverDueAmount = Total_OverDueAmount + rsInv.Fields("overdue").Value
                            End If

                            If Not IsDBNull(rsInv.Fields("pending").Value) Then
                                Total_PendingBal = Total_PendingBal + rsInv.Fields("pending").Value
                            End If

                            rsInv.MoveNext()
                        Loop
                    End If

                End If
                ' The three parts add up to the account balance at the to-date. For example,
                ' opening -1000, before-period 200 and in-period 300 give -500. A null part counts
                ' as zero.
                If Not IsDBNull(rsOutStand.Fields("accOPNbal").Value) Then
                    bal = rsOutStand.Fields("accOPNbal").Value
                End If

                If Not IsDBNull(rsOutStand.Fields("accCLbal").Value) Then
                    bal = bal + rsOutStand.Fields("accCLbal").Value
                End If

                If Not IsDBNull(rsOutStand.Fields("bal").Value) Then
                    bal = bal + rsOutStand.Fields("bal").Value
                End If

                ' Mode 2 needs both a nonzero balance and an over-due amount; other modes need
                ' only a nonzero balance. Any positive balance is then dropped, so only negative
                ' balances are listed. For example, -500 with over-due 0 is skipped in mode 2,
                ' while -500 with over-due 300 is shown.
                If udtPayRem.PaymentReminderFor = 2 Then
                    If bal <> 0 And Total_OverDueAmount <> 0 Then
                        Include = True
                    End If
                Else
                    If bal <> 0 Then
                        Include = True
                    End If
                End If
                If bal > 0 Then
                    Include = False
                End If

                If Include Then

                    ' An unrecognised name choice leaves the first column blank but still advances
                    ' messageCnt, so later columns stay aligned.
                    If ReportFilters(5) = "Name" Then  '---- Name
                        If Not IsDBNull(rsOutStand.Fields("name").Value) Then
                            SubItemList(messageCnt) = rsOutStand.Fields("name").Value
                        End If
                    ElseIf ReportFilters(5) = "Alias" Then   '---Alias
                        If Not IsDBNull(rsOutStand.Fields("alias").Value) Then
                            SubItemList(messageCnt) = rsOutStand.Fields("alias").Value
                        End If
                    ElseIf ReportFilters(5) = "PrintName" Then
                        If Not IsDBNull(rsOutStand.Fields("PrintName").Value) Then
                            SubItemList(messageCnt) = rsOutStand.Fields("PrintName").Value
                        End If
                    End If
                    messageCnt = messageCnt + 1
                    If ReportFilters(6) = "Y" Then
                        If Not IsDBNull(rsOutStand.Fields("parentgroup").Value) Then
                            SubItemList(messageCnt) = rsOutStand.Fields("parentgroup").Value
                        End If
                        messageCnt = messageCnt + 1
                    End If

                    If Not IsDBNull(rsOutStand.Fields("t18").Value) Then   ''Mobile number
                        SubItemList(messageCnt) = rsOutStand.Fields("t18").Value
                    End If
                    messageCnt = messageCnt + 1

                    ' The footer slot shares the column's index. With the group shown, the ledger
                    ' balance is column 3 and its running total is Throw_Total_Footer(3).
                    SubItemList(messageCnt) = ToDecimalPlaces(bal, Lable11)
                    Total_Balance = Total_Balance + bal
                    If VB.Len(VB.Trim(Throw_Total_Footer(messageCnt))) = 0 Then
                        Throw_Total_Footer(messageCnt) = 0
                    End If
                    ' The slot is overwritten on every included row, so after the loop it holds
                    ' the total over all listed accounts.
                    Throw_Total_Footer(messageCnt) = ToDecimalPlaces(Total_Balance, Lable11)
                    messageCnt = messageCnt + 1

                    ' These conditions match the column set-up above, so over-due and pending
                    ' values land under their own headers.
                    If udtPayRem.PaymentReminderFor = 1 Or udtPayRem.PaymentReminderFor = 2 Then
                        SubItemList(messageCnt) = ToDecimalPlaces(Total_OverDueAmount, Lable11)
                        Total_Balance2 = Total_Balance2 + Total_OverDueAmount
                        If VB.Len(VB.Trim(Throw_Total_Footer(messageCnt))) = 0 Then
                            Throw_Total_Footer(messageCnt) = 0
                        End If

                        Throw_Total_Footer(messageCnt) = ToDecimalPlaces(Total_Balance2, Lable11)
                        messageCnt = messageCnt + 1

                    End If
                    If udtPayRem.PaymentReminderFor = 1 Then
                        SubItemList(messageCnt) = ToDecimalPlaces(Total_PendingBal, Lable11)
                        Total_Balance3 = Total_Balance3 + Total_PendingBal
                        If VB.Len(VB.Trim(Throw_Total_Footer(messageCnt))) = 0 Then
                            Throw_Total_Footer(messageCnt) = 0
                        End If

                        Throw_Total_Footer(messageCnt) = ToDecimalPlaces(Total_Balance3, Lable11)
                        messageCnt = messageCnt + 1
                    End If

                    If Not IsDBNull(rsOutStand.Fields("t18").Value) Then
                        PhTName = rsOutStand.Fields("t18").Value
                    End If

                    If Not IsDBNull(rsOutStand.Fields("t8").Value) Then
                        L2GName = rsOutStand.Fields("t8").Value
                    End If

                    tmpItem = MastList.Items.Add(New ListViewItem(SubItemList))
                    ' The Tag is a semicolon-joined string: account name, from and to dates, code,
                    ' balance, over-due amount, mobile (t18) and t8, with a trailing ';'. The
                    ' dates are turned into text by CDate concatenation, so their format follows
                    ' the current culture.
                    tmpItem.Tag = MasterData.MasterCode2Name(rsOutStand.Fields("code").Value) & ";" & CDate(ReportFilters(3)) & ";" & CDate(ReportFilters(4)) & ";" & rsOutStand.Fields("code").Value & ";" & bal & ";" & Total_OverDueAmount & ";" & PhTName & ";" & L2GName & ";"


                End If

                rsOutStand.MoveNext()
            Loop
        End If

        MastList.EndUpdate()

        ' Normal completion sets the same flags and hides the bar as the early-exit path. DoEvents
        ' lets the form repaint before control returns.
        Call CloseCurrentDataReader()
        Erase SubItemList
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub


End Class
