' Builds a trial-balance style list of the opening balances under one chosen account group and
' writes it into the given ListView, header labels and footer totals. ReportFilters drives
' everything: item 0 names the group, item 1 picks "as on Date" or "Month-Start", items 2 and 3
' hold the month name and the date, item 4 selects "All Groups" mode, item 5 forces zero balances
' to be listed, and items 6 and 7 lift two parent-group exclusions. Each row's balance is the
' master's v12 plus the sum of its trantype 0 v3 amounts before the cut-off, placed in the debit
' or credit column by its sign. Running column totals collect in Throw_Total_Footer and pass to
' Calculate_Total at the end, and each added row carries a semicolon-delimited Tag naming a
' follow-on report key. The row loops of the first two queries check ReportState.reportAbort
' before each row and return at once when it is set.
Imports System.Data.SqlClient
Imports ADODB
Imports Microsoft.Win32
Partial Public Class AccRepModule

    ''' <summary>
    ''' The ByRef arguments are written in place. Init_ReportCaption resets the header and footer
    ''' labels, Lbl_Header4 and Lbl_Header5 receive the group and the period, Throw_Total_Footer
    ''' slots 2 and 3 collect the debit and credit totals, and ReportReload is set True on a full
    ''' build.
    ''' </summary>
    Public Sub LoadGroup_Opening_Grp_Bal(ByRef LableHading As System.Windows.Forms.Label, ByVal PrgressBar As System.Windows.Forms.ProgressBar, ByRef MastList As System.Windows.Forms.ListView, _
                                ByRef ReportFilters As ArrayList, ByRef Throw_Total_Footer() As String, ByRef Lbl_Header2 As System.Windows.Forms.Label, _
                                ByRef Lbl_Header3 As System.Windows.Forms.Label, ByRef Lbl_Header4 As System.Windows.Forms.Label, ByRef Lbl_Header5 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer1 As System.Windows.Forms.Label, ByRef Lbl_Footer2 As System.Windows.Forms.Label, ByRef Lbl_Footer3 As System.Windows.Forms.Label, _
                                ByRef Lbl_Footer4 As System.Windows.Forms.Label, ByRef SelectedMaster() As String, ByRef RefreshReport As CheckBox, ByRef ReportReload As Boolean)


        ' This row buffer is reused for every ListViewItem. Slots 0 to 3 line up with the four
        ' columns added below, and they are cleared before each row so a credit row never keeps
        ' the previous row's debit text.
        Dim BrokenArray(10) As String

        Dim VoucherList As System.Windows.Forms.ListViewItem
        Dim MasterRs As ADODB.Recordset
        Dim strSQL As String
        Dim strConditionSQL As String
        Dim AddonCondition As String
        Dim DisplayDate As Date
        ' Declared As Object, so the sums that mix database field values with FormatAmount2
        ' results, and the sign tests on them, are resolved at run time.
        Dim TotalAmountClosing As Object
        Dim ChildRS As ADODB.Recordset
        Dim ChildsSQL As String
        Dim ChildBal As Object
        Dim TempValueClose As Object
        Dim TempBalClose As Object
        Dim I As Integer

        ' When the refresh box is ticked and the report has already been built, nothing is queried
        ' and the current list stays as it is. The state flags are set exactly as at the end of a
        ' full build and the progress bar is hidden. ReportReload becomes True on the first full
        ' build below, so a later call with the box ticked takes this path.
        If RefreshReport.Checked = True And ReportReload = True Then
            '-------------------------------------
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            System.Windows.Forms.Application.DoEvents()
            '-------------------------------------

        Else
            '============================================
            ReportReload = True
            LableHading.Text = "Trial Balance"
            '========================================
            MastList.Items.Clear()
            ' Columns are cleared along with the items so that a repeated build does not append a
            ' second set of the four columns below.
            MastList.Columns.Clear()
            MastList.Refresh()
            '========================================
            Call Init_ReportCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            MasterRs = New ADODB.Recordset
            ''============================================
            ' '========================================
            MastList.Columns.Add("Account/Group Detail", 400, HorizontalAlignment.Left)
            MastList.Columns.Add("Type", 150, HorizontalAlignment.Right)
            ' Debit holds negative totals shown without their sign, and Credit holds positive
            ' totals. These subitem indexes 2 and 3 match the BrokenArray slots and the
            ' Throw_Total_Footer slots used for the running totals.
            MastList.Columns.Add("Debit Balance", 280, HorizontalAlignment.Right)
            MastList.Columns.Add("Credit Balance", 280, HorizontalAlignment.Right)


            ' Details view is required for the column headers and the amount subitems to be shown
            ' at all.
            MastList.View = View.Details
            MastList.GridLines = True
            MastList.FullRowSelect = True
            '=========================================
            Call Fill_TrialBalList("GrpOpenGrpBal", MastList)
            '========================================
            ' Details from Reports 2 to 5 Report Area
            '=======================================
            Call Init_ReportCaption(Lbl_Header2, Lbl_Header3, Lbl_Header4, Lbl_Header5, Lbl_Footer1, Lbl_Footer2, Lbl_Footer3, Lbl_Footer4, Throw_Total_Footer)
            ' Item 0 may be either the group's name or its alias, because each query below matches
            ' it against both columns.
            Lbl_Header4.Text = "Group Name : " & (ReportFilters.Item(0))
            ' Any item 1 value other than "as on Date" is labelled as a month start. Only the
            ' exact text "Month-Start" builds a date filter further down.
            If ReportFilters.Item(1) = "as on Date" Then
                ' The date text follows the company's date-type setting. Otherwise it falls back
                ' to a fixed dd-MM-yyyy rendering of item 3.
                If ReportState.Comp_CompanyDateType = DateFormatTag Then
                    Lbl_Header5.Text = "Report as on Date : " & FormatShortDateString(ReportFilters.Item(3))
                Else
                    Lbl_Header5.Text = "Report as on Date : " & (Format(CDate(ReportFilters.Item(3)), "dd-MM-yyyy"))
                End If
            Else
                Lbl_Header5.Text = "Report as Start of Month : " & (ReportFilters.Item(2))
            End If
            ' An empty condition means no date limit. It stays empty in as-on-date mode, where the
            ' queries use item 3 instead, and when no month name matches below.
            AddonCondition = ""
            If ReportFilters.Item(1) = "Month-Start" Then
                DisplayDate = ReportState.Comp_BooksFrom
                ' Walks the twelve months starting at the books-from date and stops at the first
                ' whose month name equals item 2. For example, books starting in April with item 2
                ' set to "June" stop at I = 2, so the cut-off is the books-from date plus two
                ' months.
                For I = 0 To 11
                    If ReportFilters.Item(2) = (MonthName(Month(DateAdd(DateInterval.Month, I, CDate(DisplayDate))))) Then
                        ' Builds one of two date literal styles: #yyyy-MM-dd# when ActiveModel is
                        ' "Acc_Model", and a quoted yyyyMMdd string otherwise. The test is a
                        ' strict less-than, so postings dated on the cut-off itself are left out
                        ' of the opening balance.
                        If ActiveModel = "Acc_Model" Then
                            AddonCondition = " dated < #" & Format(DateAdd(DateInterval.Month, I, CDate(DisplayDate)), "yyyy-MM-dd") & "# "
                        Else
                            AddonCondition = " dated < '" & Format(DateAdd(DateInterval.Month, I, CDate(DisplayDate)), "yyyyMMdd") & "' "
                        End If

                        Exit For
                    Else
                    End If
                Next
            Else

            End If

            '==================================
            ' Account Master Report List
            '====================================
            
            If ReportFilters.Item(4) = "All Groups" Then
                ' All Groups mode runs one query that lists each account (mastertype 2) whose
                ' parentgrp is the named group. Each row carries its v12 and a correlated
                ' sub-query, bal, which sums v3 over that account's trantype 0 tran2 rows.
                strSQL = "Select code,name,v12 "
                If ReportFilters.Item(1) = "as on Date" Then
                    strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code  " & _
                                        " and trantype = 0 "
                    ' Only postings strictly before the chosen date count. FormatDate supplies the
                    ' literal for the active back end.
                    strSQL = strSQL & " and dated < " & FormatDate(CDate(ReportFilters.Item(3)), 0, False) & " "
                    ' Because the sub-query is grouped per account, it returns one row or none. No
                    ' matching postings gives a NULL bal, which the IsDBNull checks below turn
                    ' into 0.
                    strSQL = strSQL & " group by mastercode1 ) as bal"
                Else
                    If AddonCondition = "" Then
                        strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code  " & _
                                           " and trantype = 0 group by mastercode1 ) as bal "
                    Else
                        strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code  " & _
                                           " and trantype = 0 and " & AddonCondition & " group by mastercode1 ) as bal "
                    End If
                End If
                ' Quotes in the filter value are doubled so that a group name containing an
                ' apostrophe still forms a valid string literal.
                strSQL = strSQL & " from master1 where mastertype=2 and parentgrp in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' ))"
                ' With CreditBalUnderCrGrp on, accounts whose parentgrp is 117 are left out unless
                ' item 6 is "Y". The DebitBalUnderDrGrp test below does the same for 116 with item
                ' 7. The "Y" branches only append a space.
                If AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters.Item(6) = "Y" Then
                        strSQL = strSQL + " "
                    Else
                        strSQL = strSQL + " and parentgrp not in(117)"
                    End If
                End If
                If AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters.Item(7) = "Y" Then
                        strSQL = strSQL + " "
                    Else
                        strSQL = strSQL + " and parentgrp not in(116)"
                    End If
                End If
                MasterRs = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
                ' Counts rows from 1 so the bar reaches 100 on the last row.
                ProgressCounter = 1
                Do While Not MasterRs.EOF
                    If ReportState.reportAbort = True Then
                        Exit Sub
                    Else
                        ' For example, four rows give 25, 50, 75 and 100. The Double result is
                        ' converted to the bar's Integer Value.
                        PrgressBar.Value = (ProgressCounter / MasterRs.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                    End If
                    BrokenArray(0) = ""
                    BrokenArray(1) = ""
                    BrokenArray(2) = ""
                    BrokenArray(3) = ""
                    BrokenArray(4) = ""
                    If IsDBNull(MasterRs.Fields("bal").Value) = False Then
                        ' The sub-query sum is rounded to the currency's decimal places before it
                        ' is added to v12.
                        TempValueClose = (FormatAmount2(MasterRs.Fields("bal").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    Else
                        TempValueClose = (0)
                    End If
                    ' For example, v12 = 500 and bal = -800 give -300, shown as 300 under Debit
                    ' Balance. v12 = 500 with no postings gives 500 under Credit Balance. A total
                    ' of exactly 0 fills neither column.
                    TotalAmountClosing = MasterRs.Fields("v12").Value + TempValueClose
                    ' Item 5 "Y" lists every account, including zero totals with both amount
                    ' columns blank. Otherwise the branch below skips zero totals.
                    If ReportFilters.Item(5) = "Y" Then
                        BrokenArray(0) = (MasterRs.Fields("name").Value)
                        BrokenArray(1) = ("Acc")
                        If TotalAmountClosing < 0 Then
                            BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            ' A blank footer slot is seeded with 0 so that CDbl has a number to
                            ' convert. The running total is rounded to 2 places, independent of
                            ' the CurrencyDecimalPlace used for the row text.
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                        ElseIf TotalAmountClosing > 0 Then
                            BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                        End If
                        VoucherList = New ListViewItem(BrokenArray)
                        If ReportFilters.Item(1) = "as on Date" Then
                            ' This is the as-on-date drill-down tag: the key "Rep5026", the
                            ' account code, Comp_BooksFrom_Roman, the chosen date, a run of fixed
                            ' option fields, and items 6 and 7 passed through.
                            VoucherList.Tag = "Rep5026;" & MasterRs.Fields("code").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & "N" & ";"
                        Else
                            ' The month-start tag identifies the account by name rather than by
                            ' code and carries the month name from item 2.
                            VoucherList.Tag = "monthlyAccOpeal;" & MasterRs.Fields("name").Value & ";" & ReportFilters.Item(2) & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(VoucherList)
                    Else
                        ' Builds rows the same way as above, but only for accounts whose total is
                        ' not zero.
                        If TotalAmountClosing <> 0 Then
                            BrokenArray(0) = (MasterRs.Fields("name").Value)
                            BrokenArray(1) = ("Acc")
                            If TotalAmountClosing < 0 Then
                                BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                            ElseIf TotalAmountClosing > 0 Then
                                BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                            End If
                            VoucherList = New ListViewItem(BrokenArray)
                            If ReportFilters.Item(1) = "as on Date" Then
                                VoucherList.Tag = "Rep5026;" & MasterRs.Fields("code").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & "N" & ";"
                            Else
                                VoucherList.Tag = "monthlyAccOpeal;" & MasterRs.Fields("name").Value & ";" & ReportFilters.Item(2) & ";" & "N" & ";"
                            End If
                            MastList.Items.Add(VoucherList)
                        End If
                    End If
                    MasterRs.MoveNext()
                Loop
            Else

                ' Single-group mode, first pass: this query lists the direct subgroups (mastertype
                ' 1) of the named group. Each subgroup later becomes one "Grp" row holding the
                ' combined balance of the accounts found through it.
                strSQL = "Select code,name"
                strSQL = strSQL & " from master1 where mastertype=1 and parentgrp in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' ))"
                MasterRs = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
                TotalAmountClosing = 0
                ProgressCounter = 1
                Do While Not MasterRs.EOF
                    If ReportState.reportAbort = True Then
                        Exit Sub
                    Else
                        PrgressBar.Value = (ProgressCounter / MasterRs.RecordCount) * 100
                        ProgressCounter = ProgressCounter + 1
                    End If
                    BrokenArray(0) = ""
                    BrokenArray(1) = ""
                    BrokenArray(2) = ""
                    BrokenArray(3) = ""
                    BrokenArray(4) = ""
                    ' The total is reset for each subgroup so that one subgroup's sum does not
                    ' carry into the next row.
                    TotalAmountClosing = 0
                    ' The helper returns the text spliced into the IN list below, built from this
                    ' subgroup's name.
                    strConditionSQL = GetChildGrpQueryFromParents(MasterRs.Fields("name").Value, False)
                    '==================================
                    ' Master Report List
                    '====================================
                    ChildRS = New ADODB.Recordset
                    ' Uses the same balance columns and date rules as the account query, applied
                    ' here to every account under the subgroup.
                    ChildsSQL = "Select code,name,v12 "

                    If ReportFilters.Item(1) = "as on Date" Then
                        ChildsSQL = ChildsSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code  " & _
                                                " and trantype = 0"
                        ChildsSQL = ChildsSQL & " and dated < " & FormatDate(CDate(ReportFilters.Item(3)), 0, False) & "   "
                        ChildsSQL = ChildsSQL & " group by mastercode1 ) as bal"
                    Else
                        If AddonCondition = "" Then
                            ChildsSQL = ChildsSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code " & _
                                                " and trantype = 0 group by mastercode1 ) as bal "
                        Else
                            ChildsSQL = ChildsSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code " & _
                                                " and trantype = 0 and " & AddonCondition & " group by mastercode1 ) as bal "
                        End If
                    End If

                    ' The -1 closes the IN list, so the helper's text has to be either empty or
                    ' end with a separator. An empty text leaves "in ( -1)", which is still valid
                    ' SQL.
                    ChildsSQL = ChildsSQL & " from master1 where mastertype=2 and parentgrp in (" & strConditionSQL & " -1)"

                    ' The same 117 and 116 exclusions apply here, so excluded accounts also drop
                    ' out of the group's total.
                    If AccountSettings.CreditBalUnderCrGrp = True Then
                        If ReportFilters.Item(6) = "Y" Then
                            ChildsSQL = ChildsSQL & " "
                        Else
                            ChildsSQL = ChildsSQL & " and parentgrp not in(117)"
                        End If
                    End If
                    If AccountSettings.DebitBalUnderDrGrp = True Then
                        If ReportFilters.Item(7) = "Y" Then
                            ChildsSQL = ChildsSQL & " "
                        Else
                            ChildsSQL = ChildsSQL & " and parentgrp not in(116)"
                        End If
                    End If


                    ChildRS = QueryExecutor.RunSqlQueryReturn(ChildsSQL, 1)
                    ' Adds v12 plus bal for every account found. Unlike the account rows, bal is
                    ' used here without rounding.
                    Do While Not ChildRS.EOF
                        If IsDBNull(ChildRS.Fields("bal").Value) = False Then
                            ChildBal = ChildRS.Fields("bal").Value
                        Else
                            ChildBal = 0
                        End If
                        ' For example, two accounts with (v12 100, bal -40) and (v12 0, bal NULL)
                        ' give 60, shown under Credit Balance on the group row.
                        TotalAmountClosing = TotalAmountClosing + ChildRS.Fields("v12").Value + ChildBal
                        ChildRS.MoveNext()
                    Loop
                    '==================================
                    ' Account Master Report List
                    '====================================
                    If ReportFilters.Item(5) = "Y" Then
                        BrokenArray(0) = (MasterRs.Fields("name").Value)
                        BrokenArray(1) = ("Grp")
                        If TotalAmountClosing < 0 Then
                            BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                        ElseIf TotalAmountClosing > 0 Then
                            BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                        End If
                        VoucherList = New ListViewItem(BrokenArray)
                        ' The group tag uses the key "GrpOpenGrpBal", the same key passed to
                        ' Fill_TrialBalList, with the subgroup name in place of item 0. Items 1
                        ' onward follow, each ending in ";", so the tag keeps ReportFilters' order
                        ' with only the group swapped.
                        VoucherList.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"
                        For I = 1 To ReportFilters.Count - 1
                            VoucherList.Tag = VoucherList.Tag & ReportFilters.Item(I) & ";"
                        Next

                        MastList.Items.Add(VoucherList)

                    Else
                        ' Subgroups whose combined total is zero are listed only when item 5 is
                        ' "Y".
                        If TotalAmountClosing <> 0 Then

                            BrokenArray(0) = (MasterRs.Fields("name").Value)
                            BrokenArray(1) = ("Grp")
                            If TotalAmountClosing < 0 Then
                                BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                            ElseIf TotalAmountClosing > 0 Then
                                BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                            End If
                            VoucherList = New ListViewItem(BrokenArray)
                            VoucherList.Tag = "GrpOpenGrpBal;" & MasterRs.Fields("name").Value & ";"
                            For I = 1 To ReportFilters.Count - 1
                                VoucherList.Tag = VoucherList.Tag & ReportFilters.Item(I) & ";"
                            Next

                            MastList.Items.Add(VoucherList)

                        End If
                    End If
                    '-=============================================
                    MasterRs.MoveNext()

                Loop
                '--------------------------------
                MasterRs = New ADODB.Recordset
                ' Second pass: accounts posted directly under the named group are listed after the
                ' subgroup rows. They use the same balance query, exclusions and tags as the All
                ' Groups branch. Here the parentgrp match is appended after the exclusions, which
                ' gives the same filter.
                strSQL = "Select code,name,v12 "
                If ReportFilters.Item(1) = "as on Date" Then
                    strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code  " & _
                                        " and trantype = 0"
                    strSQL = strSQL & " and dated < " & FormatDate(CDate(ReportFilters.Item(3)), 0, False) & "   "
                    strSQL = strSQL & " group by mastercode1 ) as bal"
                Else
                    If AddonCondition = "" Then
                        strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code " & _
                                            " and trantype = 0 group by mastercode1 ) as bal "
                    Else
                        strSQL = strSQL & " ,(select sum(v3) from tran2 where tran2.mastercode1=master1.code " & _
                                           " and trantype = 0 and " & AddonCondition & " group by mastercode1 ) as bal "
                    End If
                End If
                strSQL = strSQL & " from master1 where mastertype=2"
                If AccountSettings.CreditBalUnderCrGrp = True Then
                    If ReportFilters.Item(6) = "Y" Then
                        strSQL = strSQL + " "
                    Else
                        strSQL = strSQL + " and parentgrp not in(117)"
                    End If
                End If
                If AccountSettings.DebitBalUnderDrGrp = True Then
                    If ReportFilters.Item(7) = "Y" Then
                        strSQL = strSQL + " "
                    Else
                        strSQL = strSQL + " and parentgrp not in(116)"
                    End If
                End If

                strSQL = strSQL & " and parentgrp in (select code from master1 where mastertype=1 and (name='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' or alias='" & Replace(CStr(ReportFilters.Item(0)), "'", "''") & "' ))"
                MasterRs = QueryExecutor.RunSqlQueryReturn(strSQL, 1)
                ' This pass neither checks reportAbort nor moves the progress bar.
                Do While Not MasterRs.EOF
                    BrokenArray(0) = ""
                    BrokenArray(1) = ""
                    BrokenArray(2) = ""
                    BrokenArray(3) = ""
                    BrokenArray(4) = ""
                    If IsDBNull(MasterRs.Fields("bal").Value) = False Then
                        ' Rounds the sub-query sum to the currency's decimal places, as in the All
                        ' Groups branch.
                        TempBalClose = (FormatAmount2(MasterRs.Fields("bal").Value, DefaultInfoSettings.CurrencyDecimalPlace))
                    Else
                        TempBalClose = (0)
                    End If
                    ' Applies the same sign rule as above: a negative total goes to Debit and a
                    ' positive one to Credit.
                    TotalAmountClosing = MasterRs.Fields("v12").Value + TempBalClose
                    '==================================
                    ' Account Master Report List
                    '====================================
                    If ReportFilters.Item(5) = "Y" Then
                        BrokenArray(0) = (MasterRs.Fields("name").Value)
                        BrokenArray(1) = ("Acc")
                        If TotalAmountClosing < 0 Then
                            BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                            Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                        ElseIf TotalAmountClosing > 0 Then
                            BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                            If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                            Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                        End If
                        VoucherList = New ListViewItem(BrokenArray)
                        If ReportFilters.Item(1) = "as on Date" Then
                            VoucherList.Tag = "Rep5026;" & MasterRs.Fields("code").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & "N" & ";"
                        Else
                            VoucherList.Tag = "monthlyAccOpeal;" & MasterRs.Fields("name").Value & ";" & ReportFilters.Item(2) & ";" & "N" & ";"
                        End If
                        MastList.Items.Add(VoucherList)
                    Else
                        If TotalAmountClosing <> 0 Then
                            BrokenArray(0) = (MasterRs.Fields("name").Value)
                            BrokenArray(1) = ("Acc")
                            If TotalAmountClosing < 0 Then
                                BrokenArray(2) = FormatAmount2(TotalAmountClosing * -1, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(2))) = 0 Then Throw_Total_Footer(2) = 0
                                Throw_Total_Footer(2) = FormatAmount2(CDbl(Throw_Total_Footer(2)) + CDbl(TotalAmountClosing * -1), 2)
                            ElseIf TotalAmountClosing > 0 Then
                                BrokenArray(3) = FormatAmount2(TotalAmountClosing, DefaultInfoSettings.CurrencyDecimalPlace)
                                If Len(Trim(Throw_Total_Footer(3))) = 0 Then Throw_Total_Footer(3) = 0
                                Throw_Total_Footer(3) = FormatAmount2(CDbl(Throw_Total_Footer(3)) + CDbl(TotalAmountClosing), 2)
                            End If
                            VoucherList = New ListViewItem(BrokenArray)
                            VoucherList = New ListViewItem(BrokenArray)
                            If ReportFilters.Item(1) = "as on Date" Then
                                VoucherList.Tag = "Rep5026;" & MasterRs.Fields("code").Value & ";" & ReportState.Comp_BooksFrom_Roman & ";" & ReportFilters.Item(3) & ";" & "Name" & ";" & "Single Account (Auto)" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & "N" & ";" & ReportFilters.Item(6) & ";" & ReportFilters.Item(7) & ";" & "N" & ";"
                            Else
                                VoucherList.Tag = "monthlyAccOpeal;" & MasterRs.Fields("name").Value & ";" & ReportFilters.Item(2) & ";" & "N" & ";"
                            End If
                            MastList.Items.Add(VoucherList)
                        End If
                    End If

                    MasterRs.MoveNext()
                Loop

            End If

            ' Calculate_Total receives the filled list and the running footer. Its returned array
            ' replaces Throw_Total_Footer, which the caller sees through ByRef.
            Throw_Total_Footer = Calculate_Total(MastList, Throw_Total_Footer)
            ' Leaves the same flag state as the refresh-skip path at the top of the method.
            ReportState.tmpentercnt = True
            ReportState.reportAbort = True
            PrgressBar.Visible = False
            ' Processes pending messages so the form can repaint the hidden bar and the filled
            ' list before control returns.
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub


End Class
