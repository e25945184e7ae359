' Builds a trial-balance listing in a ListView for the accounts under one chosen group, as at a
' date or at the end of a named month, with each row's balance in a Debit or Credit column. The
' filters decide the date ranges and the level: either one row per direct child, where a child
' group gets one summed row, or one row per account. Each row's master code is matched against
' code lists from Get_MastName_Alias and gets one of four SQL shapes: a running total, a total
' from the books-start date, or the latest stored closing-stock amount. Debit and credit totals
' build up in Throw_Total_Footer as formatted strings. Get_EnterList then gets that array and the
' list, and the method ends by setting the ReportOptions flags that end the run.
Imports ADODB
Partial Public Class AccRepModule
    ''' <summary>
    ''' Filter slots used: 0 group name, 1 "As On Date" or month mode, 2 month name, 3 as-on date, 4
    ''' level ("Only Primary Group" or other), 5 "Y" to keep zero-balance rows, 8 "Opening Balance"
    ''' to stop before the date instead of including it. Throw_Total_Footer slots 2 and 3 hold the
    ''' debit and credit totals, and slots 2 and 3 must exist.
    ''' </summary>
    Public Sub LoadGroup_Closing_Grp_Bal(ByRef LableHading As Label, ByVal PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        '*************************************************** DECLARATION AND REDIMENTION PART START *************************************************************
        '----------------Declaration
        Dim lstitm As ListViewItem
        Dim Arr() As String
        Dim Tagvalue As String
        Dim oParent As Integer
        Dim Ro As Long
        Dim ClosingBal As Double
        Dim Closing As Double
        Dim CloseBal As Double
        Dim BsnmName As String
        Dim BsnmParentGrp As String
        Dim BooksBegFrom As Date
        Dim BooksBegFrom_Roman As Date
        Dim PriAccObs As Boolean = False
        Dim SecAccObs As Boolean = False
        Dim Core_StkObs As Boolean = False
        Dim Core_DbObs As Boolean = False
        Dim Core_CrObs As Boolean = False
        Dim Core_PurObs As Boolean = False
        Dim Core_SalesObs As Boolean = False
        Dim Core_Stk1Obs As Boolean = False
        Dim Core_Stk2Obs As Boolean = False
        Dim Core_AddlStkObs As Boolean = False
        Dim Core_OpenStkObs As Boolean = False
        Dim DbCrStr As String
        Dim DbCrLessString As String
        Dim Core_Stk As String
        Dim Core_Stk1 As String
        Dim Core_Stk2 As String
        Dim Core_Db As String
        Dim Core_Cr As String
        Dim Core_Purchase As String
        Dim Core_Sales As String
        Dim Core_AddlStk As String
        Dim Core_OpenStk As String
        Dim validateheading As Boolean
        Dim DbCrAllTranStr As String
        Dim imem() As String
        Dim Closingop As Double
        Dim BooksClosingFrom As Date
        Dim DateFilterStrAsOnDate As String
        Dim DBCRFilterStrAsOnDate As String
        Dim DateFilterStr As String
        Dim DBCRFilterStr As String
        Dim BalanceMonthname As Date
        Dim RowCnt As Integer
        Dim ClStockVal As Double
        Dim ClCnt As Integer
        Dim CloseRowCnt As Integer
        Dim ClosingStock As Double
        Dim ClcStock As Integer
        Dim ClcCnt As Integer
        Dim OpcStock As Double
        Dim OpcStock_Roman As Date
        Dim OpcCnt As Integer
        Dim OpcRowCnt As Integer
        Dim ClcRowCnt As Integer
        Dim ClcCalRowCnt As Integer
        Dim CalClStkRowCnt As Integer
        Dim CalOpStkRowCnt As Integer
        Dim OpStockAdd As Double
        Dim ClcVal As Double
        Dim Ary() As String
        Dim OpVal As Double
        Dim Ro_PrmGrp As Long
        Dim Ro_Acc As Long
        Dim Ro_Calc As Long
        Dim Ro_Calc_RowCnt As Long
        Dim MyQuery As String
        Dim CloseQuery As String
        Dim OpQuery As String
        Dim Rs_Grp As Recordset
        Dim Rs_Acc As Recordset
        Dim Rs_Grp_Clos_Acc As Recordset
        Dim Rs_Calc_Cls_Stk As Recordset
        Dim BSNM_Grp_Name As String
        Dim BSNM_Grp_Chld As String
        Dim BSNM_Acc_Chld As String
        Dim BSNM_Clos_Stk As String
        Dim BSNM_Open_Stk As String
        Dim BSNM_Clos_Blnc As String
        Dim BSNM_Purchase As String
        Dim BSNM_Sales As String
        Dim tmpGrp_Clos_Acc As String
        Dim Validate_Crdt_Seq As Boolean
        Dim tmpopeningbal As Double
        Dim Has_Entry As Boolean
        Dim str_Acc_NonVchType As String
        '*************************************************** DECLARATION AND REDIMENTION PART END *****************************************************************
        If RefreshReport.Checked And ReportReload Then
            ReportOptions.tmpentercnt = True
            ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' Set before the list is cleared, so that a refresh call made while this build runs takes
        ' the early exit above.
        ReportReload = True
        LableHading.Text = "Trial Balance"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()
        ' Headers and footers are reset before the columns are rebuilt, so no values from an
        ' earlier report stay on screen.
        intialise_Header_Footer(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Account/Group Detail", 400, HorizontalAlignment.Left)
        MastList.Columns.Add("Type", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Debit Balance", 280, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Balance", 280, HorizontalAlignment.Right)
        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        MastList_Define("GrpCloseGrpBal", MastList)
        '-----------close group & balance
        Arr = New String(10) {}
        Rs_Grp = New Recordset
        Rs_Calc_Cls_Stk = New Recordset
        Rs_Grp_Clos_Acc = New Recordset
        Rs_Acc = New Recordset
        Closing = 0
        ' The heading shows the date in the same form the filter supplied: the company date style
        ' or dd-MM-yyyy for a date, or the month name as given.
        Lbl_Header4.Text = "Group Name : " & ReportFilters(0)
        If ReportFilters(1) = "As On Date" Then
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                Lbl_Header5.Text = "Report as on Date : " & dateconvert(CDate(ReportFilters(3)))
            Else
                Lbl_Header5.Text = "Report as on Date : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
            End If
        Else
            Lbl_Header5.Text = "Report as End of Month : " & ReportFilters(2)
        End If
        ' Filters start empty, so a month name that matches none of the twelve months below leaves
        ' no date limit at all in the queries.
        DBCRFilterStrAsOnDate = "" : DateFilterStr = "" : DBCRFilterStr = ""
        BooksClosingFrom = ReportOptions.Comp_BooksFrom
        ' DateFilterStr has only an upper bound and so gives a running total from the first entry.
        ' DBCRFilterStr adds a lower bound at the books-start date and counts only this period's
        ' entries.
        If ReportFilters(1) = "As On Date" Then
            ' "Opening Balance" uses < so entries on the as-on date itself are left out, and the
            ' other option uses <= to keep them.
            If ReportFilters(8) = "Opening Balance" Then ''Opening Balance
                DateFilterStr = " and dated < " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            Else
                DateFilterStr = " and dated <= " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            End If
            If ReportFilters(8) = "Opening Balance" Then ''Opening Balance
                DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated < " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            Else
                DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated <= " & FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & " "
            End If
        Else
            ' When the company date style matches DateFormatTag, month limits come from
            ' GetMonthOpeningDate or GetMonthClosingDate and are used with <=. Otherwise they are
            ' found by stepping months from the books-start date.
            If ReportOptions.Comp_CompanyDateType = DateFormatTag Then
                If ReportFilters(8) = "Opening Balance" Then ''Opening Balance
                    DateFilterStr = " and dated <= " & FormatDateLiteral(GetMonthOpeningDate(ReportFilters(2)), 0, False) & " "
                    BalanceMonthname = GetMonthOpeningDate(ReportFilters(2))
                Else
                    DateFilterStr = " and dated <= " & FormatDateLiteral(GetMonthClosingDate(ReportFilters(2)), 0, False) & " "
                    BalanceMonthname = GetMonthClosingDate(ReportFilters(2))
                End If
                If ReportFilters(8) = "Opening Balance" Then ''Opening Balance
                    DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated <= " & FormatDateLiteral(GetMonthOpeningDate(ReportFilters(2)), 0, False) & " "
                Else
                    DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated <= " & FormatDateLiteral(GetMonthClosingDate(ReportFilters(2)), 0, False) & " "
                End If
            Else
                ' Walks the twelve months from the books-start date to find the one whose name
                ' matches. For example, books from 1 April and month "June" gives RowCnt 2, so the
                ' closing bound is dated < 1 July and BalanceMonthname is 30 June, while "Opening
                ' Balance" gives dated < 1 June and 31 May.
                For RowCnt = 0 To 11
                    If ReportFilters(2) = MonthName(Month(DateAdd(DateInterval.Month, RowCnt, BooksClosingFrom))) Then
                        If ReportFilters(8) = "Opening Balance" Then ''Opening Balance
                            DateFilterStr = " and dated < " & FormatDateLiteral(DateAdd(DateInterval.Month, RowCnt, BooksClosingFrom), 0, False) & " "
                            ' BalanceMonthname is the day before the exclusive bound, so the row
                            ' tags carry the last day that was counted.
                            BalanceMonthname = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, RowCnt, BooksClosingFrom))
                        Else
                            DateFilterStr = " and dated < " & FormatDateLiteral(DateAdd(DateInterval.Month, RowCnt + 1, BooksClosingFrom), 0, False) & " "
                            BalanceMonthname = DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Month, RowCnt + 1, BooksClosingFrom))
                        End If
                        Exit For
                    End If
                Next
                ' Same month search as above, repeated to build the bounded filter. The lower
                ' bound here is Comp_BooksFrom, where the as-on-date path uses
                ' Comp_BooksFrom_Roman.
                For RowCnt = 0 To 11
                    If ReportFilters(2) = MonthName(Month(DateAdd(DateInterval.Month, RowCnt, BooksClosingFrom))) Then
                        If ReportFilters(8) = "Opening Balance" Then ''Opening Balance 
                            DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom, 0, False) & "  and dated < " & FormatDateLiteral(DateAdd(DateInterval.Month, RowCnt, BooksClosingFrom), 0, False) & " "
                        Else
                            DBCRFilterStr = " and dated >= " & FormatDateLiteral(ReportOptions.Comp_BooksFrom, 0, False) & "  and dated < " & FormatDateLiteral(DateAdd(DateInterval.Month, RowCnt + 1, BooksClosingFrom), 0, False) & " "
                        End If
                        Exit For
                    End If
                Next
            End If
        End If
        ' Voucher types that every balance query leaves out. The list is left open so more types
        ' can be appended, and it is closed with ") " below.
        str_Acc_NonVchType = " and Vchtype not in (" & EnumAcVchType.StockHeader & "," & EnumAcVchType.Stock & ",36 "
        ' Material issue, material receipt and stock journal vouchers count only when
        ' pure-inventory vouchers are on and that voucher's option is enabled. For example, with
        ' only material issue enabled, receipt and stock journal are still excluded.
        If InventorySettings.AccountingPureInventoryVch Then
            If Not InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue Then str_Acc_NonVchType = str_Acc_NonVchType & "," & EnumAcVchType.MaterialIssue
            If Not InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece Then str_Acc_NonVchType = str_Acc_NonVchType & "," & EnumAcVchType.MaterialReceipt
            If Not InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans Then str_Acc_NonVchType = str_Acc_NonVchType & "," & EnumAcVchType.StockJournal
        Else
            str_Acc_NonVchType = str_Acc_NonVchType & "," & EnumAcVchType.MaterialIssue & "," & EnumAcVchType.MaterialReceipt & "," & EnumAcVchType.StockJournal
        End If
        ' The closing bracket must come after every append, or the SQL "not in" list stays open.
        str_Acc_NonVchType = str_Acc_NonVchType & " ) "

        BSNM_Grp_Name = "" & Get_MastName_Alias(122) & ""
        BSNM_Grp_Chld = "" & Get_MastName_Alias(123) & ""
        BSNM_Acc_Chld = "" & Get_MastName_Alias(124) & ""
        BSNM_Clos_Stk = "" & Get_MastName_Alias(126) & ""
        BSNM_Open_Stk = "" & Get_MastName_Alias(125) & ""
        BSNM_Clos_Blnc = "" & Get_MastName_Alias(127) & ""
        BSNM_Purchase = "" & Get_MastName_Alias(115) & ""
        BSNM_Sales = "" & Get_MastName_Alias(108) & ""
        tmpGrp_Clos_Acc = ""
        ' Purchase and sales codes are added to this combined list but are never used from it
        ' below. The classification splits BSNM_Purchase, BSNM_Sales and DbCrStr separately.
        tmpGrp_Clos_Acc = tmpGrp_Clos_Acc & "" & BSNM_Grp_Name & "" & BSNM_Grp_Chld & _
            "" & BSNM_Acc_Chld & "" & BSNM_Clos_Stk & "" & BSNM_Open_Stk & "" & _
            BSNM_Clos_Blnc & "" & BSNM_Purchase & "" & BSNM_Sales & "-1"
        ' Codes whose balance counts only from the books-start date (DBCRFilterStr). The trailing
        ' "-1" becomes the last element when split, and the "UBound - 1" loops skip it.
        DbCrStr = ""
        DbCrStr = DbCrStr & "" & BSNM_Grp_Name & "" & BSNM_Grp_Chld & _
            "" & BSNM_Acc_Chld & "" & BSNM_Clos_Stk & "" & BSNM_Open_Stk & "" & _
            BSNM_Clos_Blnc & "-1"

        ' ProgressCounter starts at 1, so the bar reaches 100 on the last record.
        ClosingBal = 0
        Validate_Crdt_Seq = False
        ProgressCounter = 1
        ' The "Only Primary Group" mode takes both groups (type 1) and accounts (type 2) directly
        ' under the chosen group. Groups come first, then accounts, each sorted by name.
        If ReportFilters(4) = "Only Primary Group" Then
            MyQuery = " select code,name,ParentGrp,MasterType from master1 where mastertype in (1,2) and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ") order by MasterType,name"
            Rs_Grp = QueryExecutor.RunSqlQueryReturn(MyQuery, 1)
            ' If the query returns no rows, no list rows are added and the totals stay as the
            ' header reset left them.
            Do Until Rs_Grp.EOF
                ' A stop request ends the method at once. The rows added so far stay, and
                ' Get_EnterList and the final flag setting are skipped.
                If ReportOptions.reportAbort Then Exit Sub
                ' Progress is the share of records processed. For example, record 3 of 12 sets the
                ' bar to 25.
                PrgressBar.Value = ((ProgressCounter / Rs_Grp.RecordCount) * 100) : ProgressCounter = ProgressCounter + 1
                ClosingBal = 0
                PriAccObs = False
                SecAccObs = False
                Core_StkObs = False
                Core_PurObs = False
                ' A child group gets one "Grp" row holding the sum of the balances of the accounts
                ' whose parent is in the group's alias code list. A child account gets its own
                ' "Acc" row in the Else branch.
                If Rs_Grp.Fields("MasterType").Value = 1 Then
                    ' The "-1" closes the comma-terminated code list from Get_MastName_Alias, so
                    ' the "in" clause is valid SQL even when that list is empty.
                    MyQuery = " select code,parentgrp from master1 where mastertype=2 and parentgrp in (" & Get_MastName_Alias(Rs_Grp.Fields("code").Value) & "-1) order by name"
                    Rs_Grp_Clos_Acc = QueryExecutor.RunSqlQueryReturn(MyQuery, 1)
                    ClosingBal = 0
                    ' ClosingBal builds up across all accounts of this child group. It is reset
                    ' only before this loop, not for each account.
                    Do Until Rs_Grp_Clos_Acc.EOF
                        PriAccObs = False
                        SecAccObs = False
                        Core_StkObs = False
                        Core_PurObs = False
                        ' Classification is by the account's parent group, in a fixed order:
                        ' purchase list, then sales list, then the bounded list, else the default.
                        ' Each test runs only while no flag is set, so exactly one flag ends up
                        ' True.
                        If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                            Ary = Strings.Split(BSNM_Purchase, ",")
                            ' Stops one short of the last element, which is the empty piece after
                            ' the list's trailing comma (or "-1" for DbCrStr). Comparing the code
                            ' field with a string relies on VB's implicit conversion.
                            For oParent = 0 To UBound(Ary) - 1
                                If Ary(oParent) = Rs_Grp_Clos_Acc.Fields("parentgrp").Value Then
                                    Core_PurObs = True
                                End If
                            Next
                        End If
                        ' Parents in the sales list set Core_StkObs, which gets the same bounded
                        ' query as SecAccObs.
                        If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                            Ary = Strings.Split(BSNM_Sales, ",")
                            For oParent = 0 To UBound(Ary) - 1
                                If Ary(oParent) = Rs_Grp_Clos_Acc.Fields("parentgrp").Value Then
                                    Core_StkObs = True
                                End If
                            Next
                        End If
                        If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                            Ary = Strings.Split(DbCrStr, ",")
                            For oParent = 0 To UBound(Ary) - 1
                                If Ary(oParent) = Rs_Grp_Clos_Acc.Fields("parentgrp").Value Then
                                    SecAccObs = True
                                End If
                            Next
                        End If
                        ' Any parent in none of the lists gets the running-total query.
                        If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                            PriAccObs = True
                        End If

                        CloseQuery = " select * from ("
                        If PriAccObs Then
                            ' Running total: v12 plus the sum of v8 over this account's entries up
                            ' to the report date, with the excluded voucher types left out. The
                            ' sum is NULL when there are no matching entries.
                            CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateFilterStr & "  and trantype = 0 "
                            CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal"
                            CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp_Clos_Acc.Fields("code").Value & ")"
                        End If
                        If SecAccObs Then
                            ' Like the running total, but counting only from the books-start date,
                            ' so a balance carried in v12 is still added while older entries are
                            ' not.
                            CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                            CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2 and code in (" & Rs_Grp_Clos_Acc.Fields("code").Value & ") "
                        End If
                        If Core_StkObs Then
                            CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                            CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2  and code in (" & Rs_Grp_Clos_Acc.Fields("code").Value & ") "
                        End If
                        ' v12 is replaced by 0 and the balance is the most recent
                        ' ClosingStockValuenew amount dated before the books-start date, or NULL
                        ' if there is none.
                        If Core_PurObs Then
                            CloseQuery = CloseQuery & " select "
                            CloseQuery = CloseQuery & " 0 as v12, "
                            CloseQuery = CloseQuery & " (select top 1 amount from ClosingStockValuenew  where "
                            CloseQuery = CloseQuery & "  dated < " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                            CloseQuery = CloseQuery & " and mastercode=master1.code  order by dated desc) as bal "
                            CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp_Clos_Acc.Fields("code").Value & ") "
                        End If
                        CloseQuery = CloseQuery & " ) as v " ''FOR THY MASTER, TRAN, CLOSING STOCK VALUENEW
                        Rs_Calc_Cls_Stk = QueryExecutor.RunSqlQueryReturn(CloseQuery, 1)
                        CloseBal = 0
                        ' A NULL sum or stock amount counts as 0, so an account with no entries
                        ' still adds its v12 value.
                        Do While Not Rs_Calc_Cls_Stk.EOF
                            If Not IsDBNull(Rs_Calc_Cls_Stk.Fields("bal").Value) Then
                                CloseBal = Rs_Calc_Cls_Stk.Fields("bal").Value
                            Else
                                CloseBal = 0.0#
                            End If
                            ' Example: v12 = 1000 and bal = -2500 add -1500 to the group total.
                            ClosingBal = ClosingBal + Rs_Calc_Cls_Stk.Fields("v12").Value + CloseBal
                            Rs_Calc_Cls_Stk.MoveNext()
                        Loop
                        Rs_Grp_Clos_Acc.MoveNext()
                    Loop
                    ' With filter 5 set to "Y", every group is listed even at zero. Otherwise only
                    ' a non-zero total makes a row.
                    Validate_Crdt_Seq = False
                    If ReportFilters(5) = "Y" Then    'With Blanace
                        Validate_Crdt_Seq = True
                    Else
                        If ClosingBal <> 0 Then Validate_Crdt_Seq = True
                    End If

                    ' Blanking the slots clears the previous row's amounts, because Arr is reused
                    ' for every ListViewItem.
                    Arr(0) = "" : Arr(1) = "" : Arr(2) = "" : Arr(3) = "" : Arr(4) = ""
                    If Validate_Crdt_Seq = True Then
                        Arr(0) = Rs_Grp.Fields("name").Value
                        Arr(1) = "Grp"
                        ' A negative total goes in the Debit column as a positive number, and a
                        ' positive total goes in the Credit column. An exact zero fills neither
                        ' column.
                        If ClosingBal < 0 Then
                            Arr(2) = FormatAmount(ClosingBal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            ' The totals are kept as formatted strings, with a blank slot read as
                            ' 0. Example: a "2,000.00" slot plus 1500 becomes "3,500.00" at two
                            ' decimals, while the row itself uses the currency decimal setting.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + (ClosingBal * -1), 2)
                        ElseIf ClosingBal > 0 Then
                            Arr(3) = FormatAmount(ClosingBal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + ClosingBal, 2)
                        End If
                        lstitm = New ListViewItem(Arr)
                        If ReportFilters(1) = "As On Date" Then
                            ' Group rows get a "BalancesOnly" semicolon-delimited tag with the
                            ' group name and the end date. That date is the filter date in date
                            ' mode or BalanceMonthname in month mode, placed at the same position
                            ' in both.
                            lstitm.Tag = "BalancesOnly" & ";" & "GROUP" & ";" & Rs_Grp.Fields("name").Value & ";;" & ReportFilters(3) & ";" & "Name;" & "N;" & "N;" & "N;" & "N;" & ReportFilters(8) & ";" & "N;"
                        Else
                            lstitm.Tag = "BalancesOnly" & ";" & "GROUP" & ";" & Rs_Grp.Fields("name").Value & ";;" & BalanceMonthname & ";" & "Name;" & "N;" & "N;" & "N;" & "N;" & ReportFilters(8) & ";" & "N;"
                        End If
                        MastList.Items.Add(lstitm)
                    End If
                Else
                    ' A direct child account is classified by its own ParentGrp, which here is the
                    ' chosen group's code, using the same order and flags as above. The flags were
                    ' reset at the top of the record loop.
                    If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                        ''For Other Group Levels
                        Ary = Strings.Split(BSNM_Purchase, ",")
                        For oParent = 0 To UBound(Ary) - 1
                            If Ary(oParent) = Rs_Grp.Fields("ParentGrp").Value Then
                                Core_PurObs = True
                            End If
                        Next
                    End If
                    If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                        Ary = Strings.Split(BSNM_Sales, ",")
                        For oParent = 0 To UBound(Ary) - 1
                            If Ary(oParent) = Rs_Grp.Fields("ParentGrp").Value Then
                                Core_StkObs = True
                            End If
                        Next
                    End If
                    If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                        Ary = Strings.Split(DbCrStr, ",")
                        For oParent = 0 To UBound(Ary) - 1
                            If Ary(oParent) = Rs_Grp.Fields("ParentGrp").Value Then
                                SecAccObs = True
                            End If
                        Next
                    End If
                    If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                        PriAccObs = True
                    End If
                    ' Same query shapes as in the group branch, but keyed on this account's own
                    ' code, so the result has at most one row per matching master1 row.
                    CloseQuery = " select * from ("
                    If PriAccObs Then
                        CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateFilterStr & "  and trantype = 0 "
                        CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal"
                        CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & ")"
                    End If
                    If SecAccObs Then
                        CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                        CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & ") "
                    End If
                    If Core_StkObs Then
                        CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                        CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2  and code in (" & Rs_Grp.Fields("code").Value & ") "
                    End If
                    If Core_PurObs Then
                        CloseQuery = CloseQuery & " select "
                        CloseQuery = CloseQuery & " 0 as v12, "
                        CloseQuery = CloseQuery & " (select top 1 amount from ClosingStockValuenew  where "
                        CloseQuery = CloseQuery & "  dated < " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                        CloseQuery = CloseQuery & " and mastercode=master1.code  order by dated desc) as bal "
                        CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & ") "
                    End If
                    CloseQuery = CloseQuery & " ) as v " ''FOR THY MASTER, TRAN, CLOSING STOCK VALUENEW
                    Rs_Calc_Cls_Stk = QueryExecutor.RunSqlQueryReturn(CloseQuery, 1)
                    ' Both are reset so this account's balance starts from zero, whatever earlier
                    ' records left behind.
                    Closing = 0
                    ClosingBal = 0
                    Do While Not Rs_Calc_Cls_Stk.EOF
                        If Not IsDBNull(Rs_Calc_Cls_Stk.Fields("bal").Value) Then
                            Closing = Rs_Calc_Cls_Stk.Fields("bal").Value
                        Else
                            Closing = 0.0#
                        End If
                        ClosingBal = ClosingBal + Rs_Calc_Cls_Stk.Fields("v12").Value + Closing
                        Rs_Calc_Cls_Stk.MoveNext()
                    Loop
                    Arr(0) = "" : Arr(1) = "" : Arr(2) = "" : Arr(3) = "" : Arr(4) = ""

                    Validate_Crdt_Seq = False
                    If ReportFilters(5) = "Y" Then    'With Blanace
                        Validate_Crdt_Seq = True
                    Else
                        If ClosingBal <> 0 Then Validate_Crdt_Seq = True
                    End If

                    ' Account rows use the same zero-balance rule, the same Debit/Credit split and
                    ' the same footer updates as group rows.
                    If Validate_Crdt_Seq = True Then
                        Arr(0) = Rs_Grp.Fields("name").Value
                        ' Marked "Acc", and the tag below starts "Rep5026" instead of
                        ' "BalancesOnly" and carries the account name, the books-start date and
                        ' the end date.
                        Arr(1) = "Acc"
                        If ClosingBal < 0 Then
                            Arr(2) = FormatAmount(ClosingBal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + (ClosingBal * -1), 2)
                        ElseIf ClosingBal > 0 Then
                            Arr(3) = FormatAmount(ClosingBal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + ClosingBal, 2)
                        End If
                        lstitm = New ListViewItem(Arr)
                        ' In month mode the end date in the tag is BalanceMonthname, which is the
                        ' default Date value if no month name matched.
                        If ReportFilters(1) = "As On Date" Then
                            lstitm.Tag = "Rep5026" & ";" & Rs_Grp.Fields("name").Value & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & ReportFilters(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        Else
                            lstitm.Tag = "Rep5026" & ";" & Rs_Grp.Fields("name").Value & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & BalanceMonthname & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        End If
                        MastList.Items.Add(lstitm)
                    End If
                End If
                Rs_Grp.MoveNext()
            Loop
        ElseIf ReportFilters(4) <> "Only Primary Group" Then
            ''All Group Level
            MyQuery = " select m1.code,name,parentgrp from master1 as m1 " & _
                " left join master2 on  master2.code = m1.code " & _
                " where m1.mastertype=2 "
            ' Other levels list accounts only (type 2) under the chosen group whose master2 v16
            ' value is 0.
            MyQuery = MyQuery & " and master2.v16 =0 "
            MyQuery = MyQuery & "and parentgrp in (" & MasterData.MasterName2Code(ReportFilters(0), 1, 0) & ") order by name"
            Rs_Grp = QueryExecutor.RunSqlQueryReturn(MyQuery, 1)
            ' Each account is handled on its own here: classify it, build one query, and add a row
            ' for each result row, with no group totals.
            Do Until Rs_Grp.EOF
                If ReportOptions.reportAbort Then Exit Sub
                PrgressBar.Value = ((ProgressCounter / Rs_Grp.RecordCount) * 100) : ProgressCounter = ProgressCounter + 1
                ClosingBal = 0
                PriAccObs = False
                SecAccObs = False
                Core_StkObs = False
                Core_PurObs = False
                ' Classification uses the account's own parentgrp, with the same purchase, sales,
                ' bounded and default order as in the other branch.
                If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                    Ary = Strings.Split(BSNM_Purchase, ",")
                    For oParent = 0 To UBound(Ary) - 1
                        If Ary(oParent) = Rs_Grp.Fields("parentgrp").Value Then
                            Core_PurObs = True
                        End If
                    Next
                End If
                If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                    Ary = Strings.Split(BSNM_Sales, ",")
                    For oParent = 0 To UBound(Ary) - 1
                        If Ary(oParent) = Rs_Grp.Fields("parentgrp").Value Then
                            Core_StkObs = True
                        End If
                    Next
                End If
                If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                    Ary = Strings.Split(DbCrStr, ",")
                    For oParent = 0 To UBound(Ary) - 1
                        If Ary(oParent) = Rs_Grp.Fields("parentgrp").Value Then
                            SecAccObs = True
                        End If
                    Next
                End If
                If PriAccObs = False And SecAccObs = False And Core_StkObs = False And Core_PurObs = False Then
                    PriAccObs = True
                End If
                ' The query shapes are identical to the other branch, so a change to one balance
                ' formula must be made in all three copies.
                CloseQuery = " select * from ("
                If PriAccObs Then
                    CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DateFilterStr & "  and trantype = 0 "
                    CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal"
                    CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & ")"
                End If
                If SecAccObs Then
                    CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                    CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & ")"
                End If
                If Core_StkObs Then
                    CloseQuery = CloseQuery & " select v12, (select sum(v8) from tran2  where  tran2.mastercode1=master1.code " & DBCRFilterStr & "  and trantype = 0 "
                    CloseQuery = CloseQuery & " " & str_Acc_NonVchType & "  group by  mastercode1 ) as bal from master1 where mastertype=2  and code in (" & Rs_Grp.Fields("code").Value & ") "
                End If
                If Core_PurObs Then
                    CloseQuery = CloseQuery & " select "
                    CloseQuery = CloseQuery & " 0 as v12, "
                    CloseQuery = CloseQuery & " (select top 1 amount from ClosingStockValuenew  where "
                    CloseQuery = CloseQuery & "  dated < " & FormatDateLiteral(ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "
                    CloseQuery = CloseQuery & " and mastercode=master1.code  order by dated desc) as bal "
                    CloseQuery = CloseQuery & " from master1 where mastertype=2 and code in (" & Rs_Grp.Fields("code").Value & " ) "
                End If
                CloseQuery = CloseQuery & " ) as v " ''FOR THY MASTER, TRAN, CLOSING STOCK VALUENEW
                Rs_Calc_Cls_Stk = QueryExecutor.RunSqlQueryReturn(CloseQuery, 1)

                ' Unlike the other branches, ClosingBal is reset on each result row, so each row
                ' of the derived table becomes its own list row.
                CloseBal = 0
                ClosingBal = 0
                Do While Not Rs_Calc_Cls_Stk.EOF
                    Arr(0) = "" : Arr(1) = "" : Arr(2) = "" : Arr(3) = "" : Arr(4) = ""
                    ClosingBal = 0
                    If Not IsDBNull(Rs_Calc_Cls_Stk.Fields("bal").Value) Then
                        ClosingBal = Rs_Calc_Cls_Stk.Fields("bal").Value
                    End If
                    ' Here the NULL check leaves ClosingBal at 0 before v12 is added, which gives
                    ' the same result as the explicit 0.0 used elsewhere.
                    ClosingBal = ClosingBal + Rs_Calc_Cls_Stk.Fields("v12").Value
                    Validate_Crdt_Seq = False
                    If ReportFilters(5) = "Y" Then    'With Blanace
                        Validate_Crdt_Seq = True
                    Else
                        If ClosingBal <> 0 Then Validate_Crdt_Seq = True
                    End If
                    ' Same rule as above: with "Y" every account is shown, otherwise only non-zero
                    ' balances, with negatives in Debit and positives in Credit.
                    If Validate_Crdt_Seq = True Then
                        Arr(0) = Rs_Grp.Fields("name").Value
                        Arr(1) = "Acc"
                        If ClosingBal < 0 Then
                            Arr(2) = FormatAmount(ClosingBal * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount(CDbl(Throw_Total_Footer(2)) + (ClosingBal * -1), 2)
                        ElseIf ClosingBal > 0 Then
                            Arr(3) = FormatAmount(ClosingBal, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount(CDbl(Throw_Total_Footer(3)) + ClosingBal, 2)
                        End If
                        lstitm = New ListViewItem(Arr)
                        If ReportFilters(1) = "As On Date" Then
                            lstitm.Tag = "Rep5026" & ";" & Rs_Grp.Fields("name").Value & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & ReportFilters(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        Else
                            lstitm.Tag = "Rep5026" & ";" & Rs_Grp.Fields("name").Value & ";" & ReportOptions.Comp_BooksFrom_Roman & ";" & BalanceMonthname & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "All Entries;" & "N;" & "N;" & "N;" & "N;" & "N" & ";"
                        End If
                        MastList.Items.Add(lstitm)
                    End If
                    Rs_Calc_Cls_Stk.MoveNext()
                Loop
                Rs_Grp.MoveNext()
            Loop
            ' Blank totals are set to 0 first, so the CDbl calls below get a number.
            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
            ' The footer shows the size of the debit-minus-credit gap. Example: debits 5,000 and
            ' credits 4,200 give 800, and the reverse also gives 800. This is set only for this
            ' level, not for "Only Primary Group".
            Closing = CDbl(Throw_Total_Footer(2)) - CDbl(Throw_Total_Footer(3))
            If Closing < 0 Then Closing = Closing * -1
            Lbl_Footer2.Text = FormatAmount(Closing, 2)
        End If
        ' The array returned by Get_EnterList replaces the caller's footer array through ByRef.
        Throw_Total_Footer = Get_EnterList(MastList, Throw_Total_Footer)
        ' These flags tell the rest of ReportOptions that the run has finished. DoEvents lets the
        ' hidden progress bar repaint before control returns.
        ReportOptions.tmpentercnt = True : ReportOptions.reportAbort = True : PrgressBar.Visible = False : Application.DoEvents()
    End Sub


End Class
