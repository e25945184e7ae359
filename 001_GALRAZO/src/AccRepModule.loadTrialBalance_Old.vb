' Builds a trial balance in a ListView, with one row per ledger account and its net balance placed
' in a debit or credit column, and keeps running column totals in the footer array. It assembles
' one SQL statement from four UNION ALL branches, runs it through AppGlobals.QueryExecutor and
' walks the ADODB recordset to add the rows. Each branch covers a different set of parent groups
' and computes TrailTotal in its own way. ReportFilters carries the user's choices by index, and
' the same account filter is repeated in every branch. The shared flags
' StockValuationReport.ReportOptions.tmpentercnt and reportAbort tie the run to its caller:
' reportAbort stops the row loop, and both end up True when the method finishes or bails out.
Imports ADODB
Imports System.Math
Partial Public Class AccRepModule


    ''' <summary>
    ''' ReportReload is ByRef so the caller sees it become True after the first full run.
    ''' Throw_Total_Footer is indexed by ListView column and accumulates amounts across rows, so it
    ''' has to be cleared before rows are added.
    ''' </summary>
    Public Sub loadTrialBalance_Old(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As System.Windows.Forms.CheckBox, ByRef ReportReload As Boolean)

        ' If refresh is ticked and a load has already happened, the method only sets the finish
        ' flags, hides the bar and returns, leaving the list as it is. In every other case it
        ' marks the report as loaded and rebuilds it.
        If RefreshReport.Checked = True And ReportReload = True Then
            StockValuationReport.ReportOptions.tmpentercnt = True
            StockValuationReport.ReportOptions.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        Else
            ReportReload = True
        End If
        LableHading.Text = "Trial Balances Only"

        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' Clears the header and footer labels and the footer totals before any new totals are
        ' summed into Throw_Total_Footer.
        StockValuationReport.ClearReportFooter(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
        MastList.Columns.Add("Account", 470)
        ' When ReportFilters(6) is "Y", an extra column shifts Debit and Credit one place to the
        ' right; the row loop keeps the same order through colcnt.
        If ReportFilters(6) = "Y" Then
            MastList.Columns.Add("Parent Group", 340)
        End If
        MastList.Columns.Add("Debit Bal.", 150, HorizontalAlignment.Right)
        MastList.Columns.Add("Credit Bal.", 150, HorizontalAlignment.Right)

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True

        ' Four slots (indexes 0 to 3) cover the widest row: account, parent group, debit and
        ' credit.
        Dim BalInitial(3) As String

        StockValuationReport.SetSelectedMasterForTempList("BalancesOnly", MastList)


        Dim dtpDate As String
        ' This is the day before the report date. Opening-balance rows carry it in their tag
        ' because that query uses a strict "dated <" bound.
        dtpDate = Format(DateAdd(DateInterval.Day, -1, ReportFilters(3)), "dd-MM-yyyy")
        Dim queryReq As String
        ' Voucher types 27, 26, 31 and 36 are always excluded. Types 11, 4 and 5 are added below,
        ' giving a clause such as " and Vchtype not in (27,26,31,36 ,11 ) " when only the first
        ' pure-inventory option is disabled.
        queryReq = " and Vchtype not in (" & 27 & "," & 26 & "," & 31 & ",36 "
        ' With pure-inventory vouchers enabled, each of 11, 4 and 5 is excluded only when its own
        ' feature flag is off.
        If AppGlobals.InventorySettings.AccountingPureInventoryVch = True Then
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatIssue = False Then queryReq = queryReq & "," & 11
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvMatRece = False Then queryReq = queryReq & "," & 4
            If AppGlobals.InventorySettings.udtInvPureInventoryDet.EnablePureInvStkTrans = False Then queryReq = queryReq & "," & 5
        Else
            ' Without pure-inventory accounting, all three types are always excluded.
            queryReq = queryReq & "," & 11 & "," & 4 & "," & 5
        End If
        queryReq = queryReq & " ) "


        Dim AllAcGroup As String
        ' Each list is concatenated as is and closed with "-1". The resulting IN clause therefore
        ' stays valid even when every group lookup returns an empty string.
        AllAcGroup = "" & GetSubGroupCodes(122) & ""
        Dim AllAcGroup1 As String
        AllAcGroup1 = "" & GetSubGroupCodes(123) & ""
        Dim AllAcGroup2 As String
        AllAcGroup2 = "" & GetSubGroupCodes(124) & ""
        Dim AllAcGroup3 As String
        AllAcGroup3 = "" & GetSubGroupCodes(126) & ""
        Dim AllAcGroup4 As String
        AllAcGroup4 = "" & GetSubGroupCodes(125) & ""
        Dim AllAcGroup5 As String
        AllAcGroup5 = "" & GetSubGroupCodes(127) & ""
        Dim AllAcGroup6 As String
        AllAcGroup6 = "" & GetSubGroupCodes(115) & ""
        Dim AllAcGroup7 As String
        AllAcGroup7 = "" & GetSubGroupCodes(108) & ""

        Dim AllGrpString As String
        AllGrpString = ""
        ' AllGrpString holds all eight group lists and marks the accounts that the generic first
        ' branch skips. AccountGroupstringCur takes only the first six lists, leaving out the 115
        ' and 108 lists, which get their own branches.
        AllGrpString = AllGrpString & "" & AllAcGroup & "" & AllAcGroup1 & "" & AllAcGroup2 & "" & AllAcGroup3 & "" & AllAcGroup4 & "" & AllAcGroup5 & "" & AllAcGroup6 & "" & AllAcGroup7 & "-1"
        Dim AccountGroupstringCur As String
        AccountGroupstringCur = ""
        AccountGroupstringCur = AccountGroupstringCur & "" & AllAcGroup & "" & AllAcGroup1 & "" & AllAcGroup2 & "" & AllAcGroup3 & "" & AllAcGroup4 & "" & AllAcGroup5 & "-1"

        Dim StrSQLgrpOpBal As String


        ' First branch: accounts outside all eight group lists. Their TrailTotal is the cumulative
        ' sum of tran2.v8 with no lower date bound, and PartyName is whatever column expression
        ' ReportFilters(4) supplies.
        StrSQLgrpOpBal = "select * from (select " & ReportFilters(4) & " as PartyName, name as pname,code ,v12, "
        StrSQLgrpOpBal = StrSQLgrpOpBal & "(select name from master1 as m where m.code=master1.parentgrp) as ParentGrpName "
        StrSQLgrpOpBal = StrSQLgrpOpBal & ",(select sum(v8) from tran2 where mastercode1=master1.code and trantype=0 "
        ' The "is null" alternative is needed because NOT LIKE on a NULL t3 is unknown, which
        ' would otherwise drop every row without a t3 value.
        If ReportFilters(10) = "N" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and  ( tran2.t3 not like  'PDC'  or tran2.t3 is null ) "
        End If
        ' For an opening balance the report date itself is excluded ("<"). For a closing balance
        ' it is included ("<=").
        If ReportFilters(9) = "Opening Balance" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
        Else
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & ""
        End If

        StrSQLgrpOpBal = StrSQLgrpOpBal & "  " & queryReq & " ) as TrailTotal"
        StrSQLgrpOpBal = StrSQLgrpOpBal & " from master1 where mastertype=2 and parentgrp not in (" & AllGrpString & ") "
        ' Accounts under group 117 (credit setting, ReportFilters(7)) or 116 (debit setting,
        ' ReportFilters(8)) are dropped unless the matching filter is "Y". This happens only when
        ' the related account setting is on, and only in the first two branches.
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(7) = "Y" Then
                StrSQLgrpOpBal = StrSQLgrpOpBal & ""
            Else
                StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp not in(117)"
            End If
        End If
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(8) = "Y" Then
                StrSQLgrpOpBal = StrSQLgrpOpBal & ""
            Else
                StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp not in(116)"
            End If
        End If

        ' Account filter: ONE matches name or alias with quotes doubled, GROUP uses the group's
        ' subgroup codes closed by -1, SELECTED uses the preselected code list, and CATEGORY uses
        ' mastercategory. "ALL" or any other value adds no condition.
        If ReportFilters(0) = "ONE" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "' )"
        ElseIf ReportFilters(0) = "GROUP" Then
            Dim AcGrpSubGrp As String
            AcGrpSubGrp = StockValuationReport.GetGroupSubGroupCode(ReportFilters(1), False)
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp in (" & AcGrpSubGrp & "-1)"
        ElseIf ReportFilters(0) = "SELECTED" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If

        ' Second branch: accounts under the first six group lists. Their TrailTotal counts only
        ' transactions on or after Comp_BooksFrom_Roman, so earlier periods are not carried in.
        StrSQLgrpOpBal = StrSQLgrpOpBal & " union all select " & ReportFilters(4) & " as PartyName,name as pname,code ,v12, "
        StrSQLgrpOpBal = StrSQLgrpOpBal & "(select name from master1 as m where m.code=master1.parentgrp) as ParentGrpName "
        StrSQLgrpOpBal = StrSQLgrpOpBal & ",(select sum(v8) from tran2 where mastercode1=master1.code  and trantype=0 "

        If ReportFilters(10) = "N" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and  ( tran2.t3 not like  'PDC'  or tran2.t3 is null ) "
        End If


        If ReportFilters(9) = "Opening Balance" Then
            ' The lower bound is the books-from date; the upper bound follows the same opening or
            ' closing rule as the first branch.
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
        Else
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
        End If

        StrSQLgrpOpBal = StrSQLgrpOpBal & "  " & queryReq & " ) as TrailTotal"
        ' The 116 and 117 exclusions are repeated here because each UNION branch has its own WHERE
        ' clause.
        StrSQLgrpOpBal = StrSQLgrpOpBal & " from master1 where mastertype=2 and parentgrp in (" & AccountGroupstringCur & ") "
        If AppGlobals.AccountSettings.CreditBalUnderCrGrp = True Then
            If ReportFilters(7) = "Y" Then
                StrSQLgrpOpBal = StrSQLgrpOpBal & ""
            Else
                StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp not in(117)"
            End If
        End If
        If AppGlobals.AccountSettings.DebitBalUnderDrGrp = True Then
            If ReportFilters(8) = "Y" Then
                StrSQLgrpOpBal = StrSQLgrpOpBal & ""
            Else
                StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp not in (116)"
            End If
        End If



        If ReportFilters(0) = "ONE" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "' )"
        ElseIf ReportFilters(0) = "GROUP" Then
            Dim AcGrpSubGrp As String
            AcGrpSubGrp = StockValuationReport.GetGroupSubGroupCode(ReportFilters(1), False)
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp in (" & AcGrpSubGrp & "-1)"
        ElseIf ReportFilters(0) = "SELECTED" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If
        StrSQLgrpOpBal = StrSQLgrpOpBal & " union all"
        ' Third branch: accounts under the 108 group list. PartyName is the plain Name instead of
        ' ReportFilters(4), the sum is limited to the books period, and the 116 and 117 exclusions
        ' are not applied.
        StrSQLgrpOpBal = StrSQLgrpOpBal & " select Name as PartyName,name as pname,code,v12, "
        StrSQLgrpOpBal = StrSQLgrpOpBal & " (select name from master1 as m where m.code=master1.parentgrp) as ParentGrpName,"
        StrSQLgrpOpBal = StrSQLgrpOpBal & " (select sum(v8) from tran2 where mastercode1=master1.code and trantype=0  "

        If ReportFilters(10) = "N" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and  ( tran2.t3 not like  'PDC'  or tran2.t3 is null ) "
        End If

        If ReportFilters(9) = "Opening Balance" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated < " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
        Else
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and dated >= " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "  and dated <= " & SqlFormatter.FormatDateLiteral(CDate(ReportFilters(3)), 0, False) & "  "
        End If
        StrSQLgrpOpBal = StrSQLgrpOpBal & " ) as TrailTotal "
        ' No 116 or 117 exclusion follows for this branch, only the account filter.
        StrSQLgrpOpBal = StrSQLgrpOpBal & " from master1 where mastertype=2 and parentgrp in (" & AllAcGroup7 & "-1) "

        If ReportFilters(0) = "ONE" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "' )"

        ElseIf ReportFilters(0) = "GROUP" Then
            Dim AcGrpSubGrp As String
            AcGrpSubGrp = StockValuationReport.GetGroupSubGroupCode(ReportFilters(1), False)
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp in (" & AcGrpSubGrp & "-1)"
        ElseIf ReportFilters(0) = "SELECTED" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If


        StrSQLgrpOpBal = StrSQLgrpOpBal & " union all"
        StrSQLgrpOpBal = StrSQLgrpOpBal & " select Name as PartyName,name as pname,code,"
        ' Fourth branch: accounts under the 115 group list. Their v12 is kept only when
        ' Get_FB_Main_STR matches the books-from date in dd-MM-yyyy; otherwise the branch
        ' contributes 0 for v12.
        If StockValuationReport.Get_FB_Main_STR() = Format(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, "dd-MM-yyyy") Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & "  v12, "
        Else
            StrSQLgrpOpBal = StrSQLgrpOpBal & " 0 as v12, "
        End If
        StrSQLgrpOpBal = StrSQLgrpOpBal & " (select name from master1 as m where m.code=master1.parentgrp) as ParentGrpName "
        ' TrailTotal for this branch is the latest ClosingStockValuenew amount dated strictly
        ' before the books-from date, or NULL when there is none. It does not depend on the report
        ' date, voucher types or the PDC filter.
        StrSQLgrpOpBal = StrSQLgrpOpBal & " ,(select top 1 amount from ClosingStockValuenew  where "
        StrSQLgrpOpBal = StrSQLgrpOpBal & "  dated < " & SqlFormatter.FormatDateLiteral(StockValuationReport.ReportOptions.Comp_BooksFrom_Roman, 0, False) & "   "

        StrSQLgrpOpBal = StrSQLgrpOpBal & " and mastercode=master1.code  order by dated desc) as TrailTotal "

        StrSQLgrpOpBal = StrSQLgrpOpBal & " from master1 where mastertype=2 and parentgrp in (" & AllAcGroup6 & " -1)"

        If ReportFilters(0) = "ONE" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and (name='" & Replace(ReportFilters(2), "'", "''") & "' or alias='" & Replace(ReportFilters(2), "'", "''") & "' )"
        ElseIf ReportFilters(0) = "GROUP" Then
            Dim AcGrpSubGrp As String
            AcGrpSubGrp = StockValuationReport.GetGroupSubGroupCode(ReportFilters(1), False)
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and parentgrp in (" & AcGrpSubGrp & "-1)"
        ElseIf ReportFilters(0) = "SELECTED" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (" & StockValuationReport.ReportOptions.TempSelectedAccount & ")"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            StrSQLgrpOpBal = StrSQLgrpOpBal & " and code in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters(2), 101, 0) & ")"
        End If

        ' Wrapping the union as derived table v lets a single ORDER BY sort rows from all four
        ' branches by PartyName.
        StrSQLgrpOpBal = StrSQLgrpOpBal & ") as v order by PartyName"
        Dim rsGrpOpBal As New ADODB.Recordset
        rsGrpOpBal = AppGlobals.QueryExecutor.RunSqlQueryReturn(StrSQLgrpOpBal, 1)

        ' The date header converts through UDtoEngDate only when the company date type equals
        ' DateFormatTag; otherwise it shows the date as dd-MM-yyyy.
        If StockValuationReport.ReportOptions.Comp_CompanyDateType = StockValuationReport.DateFormatTag Then
            Lbl_Header2.Text = "Report Date As On : " & StockValuationReport.UDtoEngDate(ReportFilters(3))
        Else
            Lbl_Header2.Text = "Report Date As On : " & Format(CDate(ReportFilters(3)), "dd-MM-yyyy")
        End If
        If ReportFilters(9) = "Opening Balance" Then
            Lbl_Header4.Text = "Balance To Be Shown  :  Opening Bal."
        Else
            Lbl_Header4.Text = "Balance To Be Shown  :  Closing Bal."
        End If
        If ReportFilters(0) = "ONE" Then
            Lbl_Header5.Text = "AccountName : " & ReportFilters(2)
        ElseIf ReportFilters(0) = "ALL" Then
            Lbl_Header5.Text = "AccountName   :  All Account"
        ElseIf ReportFilters(0) = "GROUP" Then
            Lbl_Header5.Text = "AccountGroup Name  : " & ReportFilters(1)
        ElseIf ReportFilters(0) = "SELECTED" Then
            Lbl_Header5.Text = "AccountName   :  All Selected"
        ElseIf ReportFilters(0) = "CATEGORY" Then
            Lbl_Header5.Text = "AccountCategory  : " & ReportFilters(2)
        End If


        ProgressCounter = 1
        Dim colcnt As Integer = 0
        Dim ShowthisRow As Boolean = False
        Dim BranchAcc As String
        ' The branch account group is fetched once and reused in every row's tag.
        BranchAcc = StockValuationReport.Get_BranchAccountGroup("")
        Do While rsGrpOpBal.EOF = False
            ' The abort flag is checked before each row, so rows added so far stay in the list
            ' when the loop stops early.
            If StockValuationReport.ReportOptions.reportAbort = True Then Exit Sub
            ' ProgressCounter starts at 1, so the last row reaches 100. With 4 records the bar
            ' reads 25, 50, 75 and 100.
            PrgressBar.Value = ProgressCounter / rsGrpOpBal.RecordCount * 100
            ProgressCounter = ProgressCounter + 1
            Dim OpVal2 As Double = 0

            ' The balance is v12 plus TrailTotal, and a NULL TrailTotal adds nothing. For example,
            ' v12 = 500 and TrailTotal = -800 give OpVal2 = -300.
            OpVal2 = rsGrpOpBal.Fields("v12").Value
            If IsDBNull(rsGrpOpBal.Fields("TrailTotal").Value) = False Then
                OpVal2 = OpVal2 + rsGrpOpBal.Fields("TrailTotal").Value
            End If

            BalInitial(0) = ""
            BalInitial(1) = ""
            BalInitial(2) = ""
            BalInitial(3) = ""

            ShowthisRow = False
            ' When ReportFilters(5) is "Y", zero-balance accounts are listed too. Otherwise only
            ' accounts with a non-zero OpVal2 are listed.
            If ReportFilters(5) = "Y" Then
                ShowthisRow = True
            Else
                If OpVal2 <> 0 Then
                    ShowthisRow = True
                Else
                    ShowthisRow = False
                End If
            End If

            ' colcnt is the next column index, so the amount columns land at 1 and 2, or at 2 and
            ' 3 when the parent group is shown.
            colcnt = 0
            If ShowthisRow = True Then
                BalInitial(colcnt) = rsGrpOpBal.Fields("PartyName").Value

                colcnt = colcnt + 1
                If ReportFilters(6) = "Y" Then
                    BalInitial(colcnt) = rsGrpOpBal.Fields("ParentGrpName").Value
                    colcnt = colcnt + 1
                End If
                ' A negative balance goes to the Debit column as a positive amount and is added to
                ' that column's footer total. With the parent group shown, OpVal2 = -300 gives
                ' {name, group, "300.00", ""} and adds 300 to Throw_Total_Footer(2).
                If OpVal2 < 0 Then
                    BalInitial(colcnt) = NumberToWords.FormatAmount(OpVal2 * (-1), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    ' An empty footer slot is seeded with 0 so CDbl can parse it. The total is
                    ' then stored back as text, at 2 decimals whatever the currency setting.
                    If Len(Trim(Throw_Total_Footer(colcnt))) = 0 Then Throw_Total_Footer(colcnt) = 0
                    Throw_Total_Footer(colcnt) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(colcnt)) + (OpVal2 * (-1)), 2)
                    colcnt = colcnt + 1
                    BalInitial(colcnt) = ""
                    colcnt = colcnt + 1
                ElseIf OpVal2 > 0 Then
                    BalInitial(colcnt) = ""
                    colcnt = colcnt + 1
                    BalInitial(colcnt) = NumberToWords.FormatAmount(OpVal2, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
                    If Len(Trim(Throw_Total_Footer(colcnt))) = 0 Then Throw_Total_Footer(colcnt) = 0
                    Throw_Total_Footer(colcnt) = NumberToWords.FormatAmount(CDbl(Throw_Total_Footer(colcnt)) + OpVal2, 2)
                    colcnt = colcnt + 1
                End If
                Dim itmx As System.Windows.Forms.ListViewItem
                itmx = New ListViewItem(BalInitial)
                ' The tag packs, as semicolon-separated fields, the account name, branch group, a
                ' date and flag values, with ReportFilters(7), (8) and (10) passed through.
                ' Opening-balance rows use dtpDate, the day before, to match the strict "<" bound.
                If ReportFilters(9) = "Opening Balance" Then
                    itmx.Tag = "Rep5026;" & rsGrpOpBal.Fields("pname").Value & ";" & BranchAcc & ";" & dtpDate & ";Name;" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";" & "N;"
                Else
                    itmx.Tag = "Rep5026;" & rsGrpOpBal.Fields("pname").Value & ";" & BranchAcc & ";" & ReportFilters(3) & ";Name;" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters(7) & ";" & ReportFilters(8) & ";" & "N" & ";" & "N" & ";" & ReportFilters(10) & ";" & "N;"
                End If
                MastList.Items.Add(itmx)
            End If
            rsGrpOpBal.MoveNext()
        Loop
        ' Both flags end True, as in the early exit. Because the row loop stops as soon as
        ' reportAbort is True, and this method never clears it, it has to be reset before the
        ' method runs again.
        StockValuationReport.ReportOptions.tmpentercnt = True
        StockValuationReport.ReportOptions.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub

End Class
