' Builds two payables views in the shared report ListView. The amount view asks TB_AccountLedger
' for each account's latest running balance on or before the As On date, and keeps only the
' accounts whose balance passes the sign test. It then adds one row per account and adds each
' balance into the footer array at the same column index. The ageing view resets the heading, list
' and footer state, then hands off to AgeingPayableOne or AgeingPayableAll by selection mode. Both
' share the ReportReload guard, and both end by setting reportAbort and tmpentercnt to True and
' hiding the progress bar.
Partial Public Class OutStandRepModule

    '20140121 877 amt payable report starts
    Public Sub LoadAmountPayable(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView,
                                 ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label,
                                 ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label,
                                 ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label,
                                 ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String,
                                 ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        ' Column positions move with the options. Account name is always index 0, and Account
        ' Group follows only when ReportFilters.Item(6) is "Y". Balance comes next, and Mob. No.
        ' is last when Item(5) is "Y". The same index j selects both the ItemArray cell and the
        ' Throw_Total_Footer cell, so each footer total sits under its own column. Example: with
        ' the group column on, Balance and its total are at index 2; with it off, at index 1.
        Dim tcnt As Long


        Dim ListItmX As ListViewItem
        Dim TempStr As String
        Dim rs As ADODB.Recordset
        Dim j As Integer
        Dim ItemArray() As String
        Dim Cur_Grp As String
        Dim Cur_Item_MasterCode As Double

        ' A call made with the refresh box ticked, after an earlier load has set ReportReload,
        ' does not reload. It only marks the report finished and hides the progress bar, so the
        ' rows already on screen stay.
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ' ReportReload is ByRef, so setting it here tells the caller that a load has run. The next
        ' call with RefreshReport ticked then takes the early return above.
        ReportReload = True

        LableHading.Text = "Amount Payable"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        ' The labels and the footer array go to RevertBackFooterTotal before any column is built
        ' or any total is added below.
        Call RevertBackFooterTotal(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        Dim CostCentreFilter As String = ""
        ' With multi-branch on, the condition starts as branchcode 0. It is replaced only when a
        ' named branch is chosen and ReportBranchGroup is ONE or GROUP, so "ALL" and any other
        ' group value keep branchcode 0. With multi-branch off, no branch condition is added.
        If AppGlobals.InventorySettings.EnableMultiBranch = True Then
            CostCentreFilter = " and branchcode = 0 "
            If AppGlobals.ReportBranchName <> "ALL" Then
                If AppGlobals.ReportBranchGroup = "ONE" Then
                    CostCentreFilter = " and branchcode = " & AppGlobals.MasterData.MasterName2Code(AppGlobals.ReportBranchName, 24)
                ElseIf AppGlobals.ReportBranchGroup = "GROUP" Then
                    CostCentreFilter = " and branchcode = " & AppGlobals.MasterData.MasterName2Code(AppGlobals.ReportBranchName, 23)
                End If
            End If
        End If

        MastList.Columns.Add("AccountName", 530, HorizontalAlignment.Left)
        If ReportFilters.Item(6) = "Y" Then MastList.Columns.Add("Account Group", 130, HorizontalAlignment.Left)

        MastList.Columns.Add("Balance", 150, HorizontalAlignment.Right)
        If ReportFilters.Item(5) = "Y" Then MastList.Columns.Add("Mob. No.", 150, HorizontalAlignment.Left) '20150127 TKT-0834

        ' Both helpers are called only after every optional column has been added, so they see the
        ' final column set for this load.
        Call UpdateCrescentFooterTotal(MastList)
        Call ReportColumn_Name_Update("AmountPayable", MastList)

        ' There are twenty-one slots, but a row uses at most four, one for each possible column.
        ReDim ItemArray(20)
        MastList.BeginUpdate()

        MastList.View = View.Details
        MastList.GridLines = True
        MastList.FullRowSelect = True
        ' ReportFilters.Item(3) is the As On date. It goes through Getdate for the English date
        ' type, and is shown as dd-MM-yyyy otherwise.
        If AppGlobals.Comp_CompanyDateType = ENGLISH Then
            Lbl_Header2.Text = "As On : " & Getdate(ReportFilters.Item(3))
        Else
            Lbl_Header2.Text = "As On : " & Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy")
        End If
        ' An unrecognised selection mode, such as "ALL", leaves Lbl_Header3 as it was.
        If ReportFilters.Item(0) = "ONE" Then
            Lbl_Header3.Text = "AccountName : " & ReportFilters.Item(2) 'AccName
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            Lbl_Header3.Text = "AccountGroup Name : " & ReportFilters.Item(1) 'AccGroup
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            Lbl_Header3.Text = "Selected Accounts"
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            Lbl_Header3.Text = "AccountCATEGORY : " & ReportFilters.Item(2)
        End If

        ' The inner select is wrapped as derived table v so that the computed bal1 alias can be
        ' tested in an outer WHERE clause. SQL does not allow an alias to be referenced in the
        ' WHERE of the select that defines it.
        TempStr = " Select * from( "

        ' ReportFilters.Item(4) is spliced in as the master1 column used for the displayed account
        ' name. m.name is carried separately as accname2 for the row tag. DISTINCT gives one row
        ' per account and parent group, because accgrp comes from each ledger row's ParentCode.
        TempStr &= " Select  DISTINCT t.MasterCode1 As pcode, m." & ReportFilters.Item(4) & " As accname1, m.name As accname2, m1.name As accgrp , m.t18 As mobno1 , t.MasterCode1 "
        ' bal1 is the BalAmt2 of the account's latest ledger row dated on or before the As On
        ' date. This subquery has no branch condition, so the branch filter decides which accounts
        ' appear but not which balance is read.
        TempStr = TempStr & " ,(Select TOP 1 a.BalAmt2 FROM TB_AccountLedger As a WHERE a.MasterCode1 = t.MasterCode1 and a.Date <= " & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & " ORDER BY a.Date DESC) As bal1  from TB_AccountLedger as t "
        TempStr = TempStr & " Left Join master1 as m on m.code= t.MasterCode1  "
        TempStr = TempStr & " Left Join master1 as m1 on m1.code= t.ParentCode  "

        '20140927 amt payable was showing thro all acc group
        TempStr = TempStr & " where t.ParentCode In (116 , 5004, 5002, 5481, 5003, 5006, 117, 5005, 6640, 5906, 5001, 5460, 5455, 5874, 6366, 6367, 5840, 6545, 5808, -1) "
        TempStr = TempStr & " and Date <= " & DateToSql(CDate(ReportFilters.Item(3)), 0, False) & CostCentreFilter

        ' ONE resolves the account name to a code. GROUP uses the helper's parent-code list closed
        ' with -1. SELECTED splices TempSelectedAccount in as given. CATEGORY goes through
        ' mastercategory. Any other mode limits rows to the groups built from the two group names
        ' in the last branch.
        If ReportFilters.Item(0) = "ONE" Then
            TempStr = TempStr & " and t.MasterCode1 in (" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 2) & ")" 'AccCode for Selection
        ElseIf ReportFilters.Item(0) = "GROUP" Then
            TempStr = TempStr & " and t.ParentCode   in (" & Add_Quotes_Coma(ReportFilters.Item(1), False) & "-1)  " 'AccCode for Selection
        ElseIf ReportFilters.Item(0) = "SELECTED" Then
            TempStr = TempStr & " and  t.MasterCode1 in (" & AppGlobals.TempSelectedAccount & ") "
        ElseIf ReportFilters.Item(0) = "CATEGORY" Then
            TempStr = TempStr & " and t.MasterCode1 in (select mastercode from mastercategory where catecode=" & AppGlobals.MasterData.MasterName2Code(ReportFilters.Item(2), 101) & ") " 'AccCode for Selection
        Else
            TempStr = TempStr & " and  t.ParentCode in (" & Add_Quotes_Coma("Sundry Debtors", False) & " " & Add_Quotes_Coma("Sundry Creditors", False) & "  -1)  "
        End If

        TempStr = TempStr & " )as v "
        ' When Item(9) is "Y", accounts with a balance of exactly 0 are also kept. Otherwise only
        ' balances above 0 are listed. Example: balances of 250, 0 and -40 give two rows with "Y"
        ' and one without; -40 is never listed.
        If ReportFilters.Item(9) = "Y" Then
            TempStr = TempStr & " where v.bal1 >= 0  "
        Else
            TempStr = TempStr & " where v.bal1 > 0   "
        End If
        TempStr = TempStr & " order by v.accname1 "
        rs = New ADODB.Recordset
        ' The recordset returned by RunSqlQueryReturn replaces the one created on the line before.
        rs = AppGlobals.QueryExecutor.RunSqlQueryReturn(TempStr, 1)
        tcnt = 1
        j = 0
        Cur_Grp = ""
        Cur_Item_MasterCode = 0

        ' Rows are added only while reportAbort is False. Nothing in this method clears the flag,
        ' so if it is already True when the loop is reached, no rows are added.
        While rs.EOF <> True
            If AppGlobals.reportAbort = True Then Exit While
            ' tcnt starts at 1 so that the last record sets the bar to 100. Example: with 4
            ' records the bar shows 25, 50, 75 and 100.
            PrgressBar.Value = (tcnt / rs.RecordCount) * 100
            tcnt = tcnt + 1

            ' The first three cells are blanked for each row before the cells are refilled from
            ' index 0 in column order.
            ItemArray(0) = ""
            ItemArray(1) = ""
            ItemArray(2) = ""

            j = 0
            ItemArray(j) = rs.Fields("accname1").Value
            j = j + 1

            If ReportFilters.Item(6) = "Y" Then ItemArray(j) = rs.Fields("accgrp").Value : j = j + 1

            ItemArray(j) = DisplayNumber(rs.Fields("bal1").Value, AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            ' A blank footer cell is set to 0 before CDbl reads it. The running total is then
            ' reformatted. Example: a footer of 1200 plus a balance of 300 becomes 1500, shown
            ' with the currency decimal places.
            If Len(Trim(Throw_Total_Footer(j))) = 0 Then Throw_Total_Footer(j) = 0
            Throw_Total_Footer(j) = DisplayNumber(CDbl(Throw_Total_Footer(j)) + CDbl(rs.Fields("bal1").Value), AppGlobals.DefaultInfoSettings.CurrencyDecimalPlace)
            j = j + 1

            ' A NULL mobile number writes nothing to the cell, but j still advances so that later
            ' cells keep their positions.
            If ReportFilters.Item(5) = "Y" Then '20150127 TKT-0834
                If IsDBNull(rs.Fields("mobno1").Value) = False Then
                    ItemArray(j) = rs.Fields("mobno1").Value
                End If
                j = j + 1
            End If

            ' BSAddReportLine gets the row cells and the account's MasterCode1 before the row
            ' itself is added to MastList.
            Call BSAddReportLine(MastList, ItemArray, 0, 1, 1, 1, rs.Fields("MasterCode1").Value)

            ListItmX = New ListViewItem(ItemArray)
            ' The tag's semicolon-separated fields are: Ledger, ONE, an empty field, the master1
            ' name (not the Item(4) display name), the books-from value, the As On date, Item(4),
            ' the label "Single Account (Auto)" and nine N flags.
            ListItmX.Tag = "Ledger" & ";" & "ONE" & ";" & ";" & rs.Fields("accname2").Value & ";" & AppGlobals.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & ReportFilters.Item(4) & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";"
            MastList.Items.Add(ListItmX)
            rs.MoveNext()
        End While

        ' This runs after the loop, whether the loop ran to the end or left early on abort, so the
        ' totals cover every row that was added. The returned array replaces the caller's array
        ' through the ByRef parameter.
        Throw_Total_Footer = RePrintFooterTotal(MastList, Throw_Total_Footer)

        MastList.EndUpdate()
        ' Finishing sets the same flags as the early return at the top, so the guard state matches
        ' either way.
        AppGlobals.tmpentercnt = True
        AppGlobals.reportAbort = True
        PrgressBar.Visible = False
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Clears the list, columns and heading, and runs RevertBackFooterTotal. It then delegates by
    ''' selection mode: ONE goes to AgeingPayableOne, and every other mode goes to AgeingPayableAll.
    ''' Both receive the same ByRef controls, filters and footer array.
    ''' </summary>
    Public Sub LoadAgeingPayable(ByRef LableHading As Label, ByRef PrgressBar As ProgressBar, ByRef MastList As ListView, ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As Label, ByRef Lbl_Header3 As Label, ByRef Lbl_Header4 As Label, ByRef Lbl_Header5 As Label, ByRef Lbl_Footer1 As Label, ByRef Lbl_Footer2 As Label, ByRef Lbl_Footer3 As Label, ByRef Lbl_Footer4 As Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)
        If RefreshReport.Checked And ReportReload Then
            AppGlobals.tmpentercnt = True
            AppGlobals.reportAbort = True
            PrgressBar.Visible = False
            Application.DoEvents()
            Exit Sub
        End If
        ReportReload = True
        LableHading.Text = "Ageing Payable"
        MastList.Items.Clear()
        MastList.Columns.Clear()
        MastList.Refresh()

        Call RevertBackFooterTotal(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)

        If ReportFilters.Item(0) = "ONE" Then
            Call AgeingPayableOne(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        Else
            Call AgeingPayableAll(LableHading, PrgressBar, MastList, ReportFilters, Throw_Total_Footer, Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, SelectedMaster, RefreshReport, ReportReload)
        End If

    End Sub
End Class
